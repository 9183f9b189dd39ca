' Sends the drawing to a printer, to bitmaps, to SVG files, to Windows metafiles and to the
' clipboard. PrintToPrinter opens a printer DC, either directly with a patched DEVMODE or through
' a dialog. It then works out the drawing extent and its scale in millimetres, tiles the extent
' over as many pages as needed and draws each tile through PrintTohDC, which the metafile,
' clipboard and bitmap paths also use. A Chr(1)-separated command inside the printer name switches
' the run to page counting, bitmap output or a page range. Shared state lives in oDim(avIndex):
' IsPrinting is checked between pages so AbortPrinting can stop a running job, and
' PauseZoomEvents, WMFExport and WriteToSVG mark the export modes while drawing runs.
Option Strict Off
Option Explicit On

Imports Cyrazo.Win
Imports Cyrazo.LibApi
Imports Cyrazo.LibGen
Imports Cyrazo.LibString
Imports Cyrazo.LibMath
Imports Cyrazo.LibMetafile
Imports Cyrazo.LibColor
Imports Cyrazo.LibGuiElement
Imports Cyrazo.LibGuiElement_Cyrazo
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cCyrazoNav
	'local variable(s) to hold property value(s)
	
	
	Public Function PrintToPrinter(ByRef sPrinterName As String, ByRef avPaperSize As CyrazoPaperSize, ByVal UnitMM As Single, ByVal xCyrazoMin As Single, ByVal yCyrazoMin As Single, ByVal xCyrazoMax As Single, ByVal yCyrazoMax As Single, ByRef fSelected As Boolean, ByVal fLandScape As Boolean, ByVal fExtends As Boolean, _
		  ByVal fPrinterDialogOn As Boolean, Optional ByRef sBmpFiles As String() = Nothing) As Boolean
		On Error GoTo PROC_ERR
		
		Dim idx As Integer
		
		Dim PrintingX As Single
		Dim PrintingY As Single
		Dim PrintingXLast As Single
		Dim PrintingYLast As Single
		Dim Printing_CyrazoWidth As Single
		Dim Printing_CyrazoHeight As Single
		
		Dim BoundsPrinterLeft As Integer
		Dim BoundsPrinterRight As Integer
		Dim PrintFromPage As Integer
		Dim PrintToPage As Integer
		Dim PrinterPagesX As Integer
		Dim PrinterPagesY As Integer
		Dim PrinterMaxPages As Integer
		Dim PageNo As Integer
		
		Dim OffsetX As Integer
		Dim OffsetY As Integer
		
		Dim PrinterLogPixX As Integer
		Dim PrinterLogPixY As Integer
		Dim PrinterPixWidth As Integer
		Dim PrinterPixHeight As Integer
		Dim PrinterPageWidth As Single
		Dim PrinterPageHeight As Single
		Dim PrinterHorzRes_Dots_mm As Single
		Dim PrinterVertRes_Dots_mm As Single
		Dim PrinterHorzPos As Integer
		Dim PrinterVertPos As Integer
		Dim PrinterMarginPixX As Integer
		Dim PrinterMarginPixY As Integer
		
		Dim hrg As Integer
		
		Dim udtDocInfo As DOCINFO
		
		Dim SaveDCState As Integer
		
		Dim hPrinter As Integer
		
		Dim bits() As Byte
		Dim dmi() As Byte
		Dim lLen As Integer
		Dim sod As String
		Dim iii As Integer
		Dim iii2 As Short
		
		Dim iL() As Integer
		
		Dim bitPrinting As Boolean
		
		Dim bCountPagesOnly As Boolean
		Dim bPrintToBmp As Boolean
		Dim ss() As String
		Dim numparStr As Integer
		Dim ssFile As String
		
		Dim HBMP, Wbmp As Integer
		
		Dim pbSx() As modUpgradeFunctions.POINTAPI
		
		Dim gDC As Integer
		
		Dim yy As Single
		Dim xx As Single
		Dim UnitPrinterX_MM As Single
		Dim PaperMargin_MM As Single
		Dim LngSW_Frame_X_mm As Integer
		Dim LngSW_Frame_Y_mm As Integer
		
		Dim nPrinterPageMargin As Single
		
		Dim xMinGm As Single
		Dim yMinGm As Single
		Dim xMaxGm As Single
		Dim yMaxGm As Single
		
		Dim oldvalue0 As Boolean
		' Anti-aliasing is switched off for the whole print run. Every exit path, including the
		' early ones, passes PROC_EXIT_Not_PrinterOpen, where the saved value is put back.
		oldvalue0 = oProp(avIndex).AntiAliasingOn
		oProp(avIndex).AntiAliasingOn = False
		
		' With fSelected only the selection is printed, so nothing happens when nothing is
		' selected.
		If fSelected Then
			If isSelected() = False Then
				GoTo PROC_EXIT_Not_PrinterOpen
			End If
		End If
		
		' A printer name containing Chr(1) carries a command: the first token picks the mode and
		' the second is the real printer name. PRINTIMAGE: adds bitmap width, bitmap height and
		' one flag per page. COUNTPAGES: only counts the pages. PRINT: adds the first and last
		' page to print.
		If InStr(sPrinterName, Chr(1)) Then
			numparStr = GetToken(sPrinterName, ss, Chr(1))
			If ss(1) = "PRINTIMAGE:" Then
				bPrintToBmp = True
				sPrinterName = ss(2)
				Wbmp = Val(ss(3))
				HBMP = Val(ss(4))
				' Page flags are stored from iL(1) onward, so iL can be indexed by page number.
				' For example, the tokens PRINTIMAGE:, name, 800, 600, 1, 0, 1 render pages 1 and
				' 3 to 800x600 bitmaps and skip page 2.
				ReDim iL(numparStr - 4)
				For idx = 5 To numparStr
					iL(idx - 4) = Val(ss(idx))
				Next 
			ElseIf ss(1) = "COUNTPAGES:" Then 
				bCountPagesOnly = True
				sPrinterName = ss(2)
			ElseIf ss(1) = "PRINT:" Then 
				sPrinterName = ss(2)
				PrintFromPage = Val(ss(3))
				PrintToPage = Val(ss(4))
			End If
		End If
		
		idx = 0
		hDCPrinter = 0
		
		' A scale of zero or less cannot place the drawing, so fit-to-page is forced and
		' ExtendFactor supplies UnitMM later.
		If UnitMM <= 0 Then fExtends = True
		
		udtDocInfo.cbSize = Len(udtDocInfo)
		udtDocInfo.lpszDocName = My.Application.Info.AssemblyName
		udtDocInfo.lpszOutput = vbNullString
		
		PaperMargin_MM = 0
		
		If fPrinterDialogOn = False Then
			
			If OpenMyPrinter(sPrinterName, hPrinter) = False Then
				GoTo PROC_EXIT_Not_PrinterOpen
			End If
			
			' The first DocumentProperties call returns the DEVMODE buffer size, and the second
			' fills dmi with the printer's current settings.
			lLen = DocumentProperties(0, hPrinter, sPrinterName, 0, 0, 0)
			ReDim bits(lLen - 1)
			ReDim dmi(lLen - 1)
			DocumentProperties(0, hPrinter, sPrinterName, VarPtr(dmi, 0), VarPtr(bits, 0), DM_OUT_BUFFER)
			' The DEVMODE bytes are turned into a string so that Mid can read and overwrite fields
			' at fixed byte positions.
			sod = StrConv(dmi, modUpgradeFunctions.Vb6StrConv.vbUnicode)
			
			iii = cvlR(Mid(sod, 41, 4))
			iii2 = cvi(Mid(sod, 45, 2))
			
			If fLandScape Then
				iii2 = 2
				'DmOrientation
			Else
				iii2 = 1
			End If
			
			ssFile = Mid(sod, 47, 2)
			cvi(ssFile)
			ssFile = Mid(sod, 49, 2)
			cvi(ssFile)
			ssFile = Mid(sod, 51, 2)
			cvi(ssFile)
			
			
			' The fields mask is overwritten with the orientation and paper-size flags, and the
			' orientation is written as 1 for portrait or 2 for landscape.
			iii = DM_ORIENTATION + DM_PAPERSIZE
			Mid(sod, 41, 4) = MklR(iii)
			Mid(sod, 45, 2) = Mki(iii2)
			
			Mid(sod, 47, 2) = Mki(CShort(avPaperSize))
			' For a user paper size, the paper dimensions are written in tenths of a millimetre
			' and the page size in mm is taken from the properties, swapped for landscape. For
			' predefined sizes PrinterPageWidth and PrinterPageHeight stay 0 and are filled from
			' the device below.
			If avPaperSize = CyrazoPaperSize.epsUser Then
				
				Mid(sod, 49, 2) = Mki(oProp(avIndex).PrintPaperX_MM * 10)
				Mid(sod, 51, 2) = Mki(oProp(avIndex).PrintPaperY_MM * 10)
				
				If fLandScape Then
					PrinterPageWidth = oProp(avIndex).PrintPaperY_MM
					PrinterPageHeight = oProp(avIndex).PrintPaperX_MM
				Else
					PrinterPageWidth = oProp(avIndex).PrintPaperX_MM
					PrinterPageHeight = oProp(avIndex).PrintPaperY_MM
				End If
			End If
			
			
			
			dmi = StrConv(sod, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
			' The patched bytes are converted back and passed to CreateDC, so the new DC uses this
			' orientation and paper.
			Me.hDCPrinter = CreateDCBynum("WINSPOOL", sPrinterName, vbNullString, VarPtr(dmi, 0))
			
		Else
			Me.hDCPrinter = GetPrinterDC(Me.hwnd)
		End If
		
		' Both branches can fail and leave a zero DC. The handle from OpenMyPrinter is closed
		' before leaving.
		If Me.hDCPrinter = 0 Then
			If hPrinter Then ClosePrinter(hPrinter)
			GoTo PROC_EXIT_Not_PrinterOpen
		End If
		
		SetMapMode(Me.hDCPrinter, MM_TEXT)
		
		PrinterMaxPages = 0
		oDim(avIndex).PrintingMaxPage = PrinterMaxPages
		
		PageNo = 0
		oDim(avIndex).PrintingNowPage = PageNo
		
		oDim(avIndex).IsPrinting = True
		
		PrinterLogPixX = GetDeviceCaps(Me.hDCPrinter, LOGPIXELSX) '	pix/inch
		PrinterLogPixY = GetDeviceCaps(Me.hDCPrinter, LOGPIXELSY)
		
		' Dots per millimetre, for example 600 dpi gives 600 / 25.4 = 23.62.
		PrinterHorzRes_Dots_mm = PrinterLogPixX / 25.4!
		PrinterVertRes_Dots_mm = PrinterLogPixY / 25.4!
		
		' BoundsPrinterLeft and BoundsPrinterRight hold the physical page width and height in
		' device pixels. For a user paper size, the ratio PHYSICALWIDTH / HORZSIZE is multiplied
		' by the paper size in mm instead.
		If PrinterPageWidth = 0 Then
			BoundsPrinterLeft = GetDeviceCaps(Me.hDCPrinter, PHYSICALWIDTH) 
		Else
			BoundsPrinterLeft = (GetDeviceCaps(Me.hDCPrinter, PHYSICALWIDTH) / GetDeviceCaps(Me.hDCPrinter, HORZSIZE)) * PrinterPageWidth
		End If
		
		If PrinterPageHeight = 0 Then
			BoundsPrinterRight = GetDeviceCaps(Me.hDCPrinter, PHYSICALHEIGHT)
		Else
			BoundsPrinterRight = (GetDeviceCaps(Me.hDCPrinter, PHYSICALHEIGHT) / GetDeviceCaps(Me.hDCPrinter, VERTSIZE)) * PrinterPageHeight
		End If
		
		'Leftmargin
		If PaperMargin_MM <> 0 Then
			
			OffsetX = -(PaperMargin_MM / 10 / 2.54) * PrinterLogPixX
			If Math.Abs(OffsetX) < GetDeviceCaps(Me.hDCPrinter, PHYSICALOFFSETX) Then OffsetX = -GetDeviceCaps(Me.hDCPrinter, PHYSICALOFFSETX)
			
			'Topmargin
			OffsetY = -(PaperMargin_MM / 10 / 2.54) * PrinterLogPixY
			If Math.Abs(OffsetY) < GetDeviceCaps(Me.hDCPrinter, PHYSICALOFFSETY) Then OffsetY = -GetDeviceCaps(Me.hDCPrinter, PHYSICALOFFSETY)
		Else
			
			' PaperMargin_MM is still 0 at this point, so this branch runs: the offsets become the
			' negated physical offsets of the printable area, in device pixels.
			OffsetX = 0 - GetDeviceCaps(Me.hDCPrinter, PHYSICALOFFSETX)
			OffsetY = 0 - GetDeviceCaps(Me.hDCPrinter, PHYSICALOFFSETY)
			
		End If
		
		' One millimetre of dots plus one pixel, used to pad the clip polygon outside the page on
		' each side; 23.62 dots/mm gives 24.
		PrinterHorzPos = Int(PrinterHorzRes_Dots_mm) + 1
		PrinterVertPos = Int(PrinterVertRes_Dots_mm) + 1
		
		
		'Margin pixel
		nPrinterPageMargin = PaperMargin_MM
		' With the margin still 0 these pixel margins are 0.
		PrinterMarginPixX = nPrinterPageMargin * 10
		PrinterMarginPixY = nPrinterPageMargin * 10
		
		'Size printer in pixel
		PrinterPixWidth = PrinterPageWidth * PrinterHorzRes_Dots_mm
		PrinterPixHeight = PrinterPageHeight * PrinterVertRes_Dots_mm
		
		' The page size in pixels is capped at the physical size less the unprintable offset. When
		' the size was unknown (0) or too big, the page size in mm falls back to the device's
		' HORZSIZE or VERTSIZE.
		If PrinterPixWidth > (BoundsPrinterLeft + 1 * OffsetX) Or PrinterPixWidth = 0 Then
			PrinterPixWidth = (BoundsPrinterLeft + 1 * OffsetX)
			PrinterPageWidth = GetDeviceCaps(Me.hDCPrinter, HORZSIZE)
		End If
		
		If PrinterPixHeight > (BoundsPrinterRight + 1 * OffsetY) Or PrinterPixHeight = 0 Then
			PrinterPixHeight = (BoundsPrinterRight + 1 * OffsetY)
			PrinterPageHeight = GetDeviceCaps(Me.hDCPrinter, VERTSIZE)
		End If
		
		LngSW_Frame_X_mm = 0
		LngSW_Frame_Y_mm = 0
		
		' A zero page size leaves nothing to tile onto, so the DC and the printer are released and
		' nothing prints.
		If PrinterPageWidth = 0 Or PrinterPageHeight = 0 Then
			oDim(avIndex).IsPrinting = False
			DeleteDC(Me.hDCPrinter)
			Me.hDCPrinter = 0
			If hPrinter Then ClosePrinter(hPrinter)
			GoTo PROC_EXIT_Not_PrinterOpen
		End If
		
		UnitPrinterX_MM = 1
		
		SwapSingle(xCyrazoMin, yCyrazoMin, xCyrazoMax, yCyrazoMax)
		
		' The current view bounds are saved in xMinGm..yMaxGm and written back at PROC_EXIT2, so
		' the view is unchanged after printing.
		GetDrawingCyrazoBounds()
		GetDrawingZoomBounds()
		
		xMinGm = m_xMinAvx
		yMinGm = m_yMinAvx
		xMaxGm = m_xMaxAvx
		yMaxGm = m_yMaxAvx
		
		' All-zero bounds mean the whole drawing, and all -1 means the zoomed visible area. Any
		' other values are used as given.
		If xCyrazoMin = 0 And xCyrazoMax = 0 And yCyrazoMin = 0 And yCyrazoMax = 0 Then
			
			BoundsDrawing_Calc()
			GetDrawingBounds()
			
			xCyrazoMin = m_xMin
			xCyrazoMax = m_xMax
			yCyrazoMin = m_yMin
			yCyrazoMax = m_yMax
			
		ElseIf xCyrazoMin = -1 And xCyrazoMax = -1 And yCyrazoMin = -1 And yCyrazoMax = -1 Then 
			
			'Es wird der gezoomte Inhalt gedruckt
			GetDrawingZoomBounds()
			xCyrazoMin = m_xMinZoom
			xCyrazoMax = m_xMaxZoom
			yCyrazoMin = m_yMinZoom
			yCyrazoMax = m_yMaxZoom
			
		End If
		
		' An empty extent in either direction leaves nothing to print.
		If xCyrazoMin = xCyrazoMax Or yCyrazoMin = yCyrazoMax Then
			oDim(avIndex).IsPrinting = False
			GoTo PROC_EXIT
		End If
		
		oModSxd(avIndex).SetPrintBounds(xCyrazoMin, xCyrazoMax, yCyrazoMin, yCyrazoMax)
		
		Printing_CyrazoWidth = xCyrazoMax - xCyrazoMin 'cyrazo
		Printing_CyrazoHeight = yCyrazoMax - yCyrazoMin 'cyrazo
		
		If Printing_CyrazoWidth = 0 Then Printing_CyrazoWidth = 1
		If Printing_CyrazoHeight = 0 Then Printing_CyrazoHeight = 1
		
		' In fit-to-page mode, UnitMM (mm per drawing unit) comes from ExtendFactor for the page
		' size and the extent.
		If fExtends Then
			' Unitfaktor minimieren
			UnitMM = prgSxd4.ExtendFactor(PrinterPageWidth, PrinterPageHeight, Printing_CyrazoWidth, Printing_CyrazoHeight)
			
		End If
		
		PaperMargin_MM = oProp(avIndex).PrintPaperMarginXY_MM
		' The margin is added in drawing units on all four sides; for example, a 10 mm margin at
		' UnitMM 2 widens each side by 5 units. The fit-to-page scale is then computed again for
		' the larger extent.
		If PaperMargin_MM <> 0 Then
			xCyrazoMin = xCyrazoMin - PaperMargin_MM / UnitMM
			xCyrazoMax = xCyrazoMax + PaperMargin_MM / UnitMM
			yCyrazoMin = yCyrazoMin - PaperMargin_MM / UnitMM
			yCyrazoMax = yCyrazoMax + PaperMargin_MM / UnitMM
			
			Printing_CyrazoWidth = xCyrazoMax - xCyrazoMin 'cyrazo
			Printing_CyrazoHeight = yCyrazoMax - yCyrazoMin 'cyrazo
			If Printing_CyrazoWidth = 0 Then Printing_CyrazoWidth = 1
			If Printing_CyrazoHeight = 0 Then Printing_CyrazoHeight = 1
			
			If fExtends Then
				' Unitfaktor minimieren
				UnitMM = prgSxd4.ExtendFactor(PrinterPageWidth, PrinterPageHeight, Printing_CyrazoWidth, Printing_CyrazoHeight)
			End If
		End If
		
		
		
		Dim wPrintingWidth As Single 'mm
		Dim hPrintingHeight As Single 'mm
		' This is the total print size in mm. The page grid is its ratio to the page size passed
		' through StrogUpS; for example, 500 mm over a 200 mm page gives 2.5 for the x count.
		wPrintingWidth = Printing_CyrazoWidth * UnitMM 'mm
		hPrintingHeight = Printing_CyrazoHeight * UnitMM 'mm
		
		Dim PagesX As Single
		PagesX = wPrintingWidth / PrinterPageWidth
		PrinterPagesX = StrogUpS(PagesX)
		Dim PagesY As Single
		PagesY = hPrintingHeight / PrinterPageHeight
		PrinterPagesY = StrogUpS(PagesY)
		PrinterMaxPages = PrinterPagesX * PrinterPagesY
		
		
		
		' A zero page count or more than 1000 pages ends the run without printing.
		If PrinterMaxPages = 0 Or PrinterMaxPages > 1000 Then
			oDim(avIndex).IsPrinting = False
			GoTo PROC_EXIT
		End If
		oDim(avIndex).PrintingMaxPage = PrinterMaxPages
		
		' From here on, Printing_CyrazoWidth and Printing_CyrazoHeight mean one page's size in
		' drawing units, which is the step between tiles.
		Printing_CyrazoWidth = PrinterPageWidth / UnitMM 'Cyrazo
		Printing_CyrazoHeight = PrinterPageHeight / UnitMM 'cyrazo
		
		' Counting pages and bitmap output never open a print job on the DC.
		If Not bPrintToBmp And Not bCountPagesOnly Then
			StartDoc(Me.hDCPrinter, udtDocInfo)
		End If
		
		DeleteObject(SelectObject(Me.hDCPrinter, CreatePen(Me.DrawStyle, Me.pWidth, System.Drawing.ColorTranslator.ToOle(Me.ForeColor))))
		
		oDim(avIndex).IsPrinting = True
		
		ReDim pbSx(3)
		
		' Bitmaps from any earlier run are removed from the ~PRINTFILES folder before new pages
		' are written.
		DeleteFiles(oDim(avIndex).sWorkDir & "~PRINTFILES\", "*.bmp")
		
		PageNo = 0
		' Rows run from the highest index down and columns run left to right, so page numbers grow
		' row by row, starting with the row farthest from yCyrazoMin.
		For yy = PrinterPagesY To 1 Step -1
			
			For xx = 1 To PrinterPagesX
				
				If oDim(avIndex).IsPrinting = True Then
					
					PageNo = PageNo + 1
					If bCountPagesOnly Then sPrinterName = VB6.Format(PageNo)
					oDim(avIndex).PrintingNowPage = PageNo
					' The PrintingPage event lets the caller react, including by calling
					' AbortPrinting. IsPrinting is checked straight afterwards, so an abort stops
					' the run before the page is drawn.
					If bCountPagesOnly = False Then oModEvents(avIndex).RaiseEventPrintingPage(PageNo, PrinterMaxPages)
					If oDim(avIndex).IsPrinting = False Then GoTo PROC_EXIT
					' The page range applies only when both ends were given. Skipped pages still
					' advance PageNo.
					If PrintFromPage <> 0 And PrintToPage <> 0 Then
						If PageNo < PrintFromPage Or PageNo > PrintToPage Then GoTo Next_PrinterPagesX
					End If
					
					' This is the tile's window in drawing units: column xx starts (xx-1) page
					' widths past xCyrazoMin, and row yy likewise past yCyrazoMin.
					PrintingX = (xx - 1) * Printing_CyrazoWidth + xCyrazoMin
					PrintingXLast = PrintingX + Printing_CyrazoWidth
					
					PrintingY = (yy - 1) * Printing_CyrazoHeight + yCyrazoMin
					PrintingYLast = PrintingY + Printing_CyrazoHeight
					
					
					Dim yoDm As Boolean
					
					yoDm = False
					
					
					' These are the clip polygon corners in device pixels, padded by
					' PrinterHorzPos and PrinterVertPos outside the page so a full tile is not
					' cut.
					pbSx(0).X = PrinterMarginPixX + OffsetX - PrinterHorzPos
					pbSx(0).Y = PrinterMarginPixY + OffsetY - PrinterVertPos
					
					pbSx(1).X = PrinterMarginPixX + OffsetX - PrinterHorzPos
					pbSx(1).Y = PrinterMarginPixY + PrinterPixHeight + OffsetY + PrinterVertPos
					
					pbSx(2).X = PrinterMarginPixX + PrinterPixWidth + OffsetX + PrinterHorzPos
					pbSx(2).Y = PrinterMarginPixY + PrinterPixHeight + OffsetY + PrinterVertPos
					
					pbSx(3).X = PrinterMarginPixX + PrinterPixWidth + OffsetX + PrinterHorzPos
					pbSx(3).Y = PrinterMarginPixY + OffsetY - PrinterVertPos
					
					' On the last column the tile overruns the print area, so the right edge is
					' pulled in by the overrun converted from units to mm to dots. For example, 10
					' units at UnitMM 1 and 23.62 dots/mm move the edge 236 pixels left. Clipping
					' is then enabled.
					If PrintingXLast > xCyrazoMax Then
						
						pbSx(2).X = PrinterMarginPixX + PrinterPixWidth - (PrintingXLast - xCyrazoMax) * UnitMM * PrinterHorzRes_Dots_mm + OffsetX + PrinterHorzPos
						pbSx(3).X = PrinterMarginPixX + PrinterPixWidth - (PrintingXLast - xCyrazoMax) * UnitMM * PrinterHorzRes_Dots_mm + OffsetX + PrinterHorzPos
						
						yoDm = True
					End If
					
					' Likewise, an overrun beyond yCyrazoMax moves the top corners of the polygon
					' so the unused strip stays outside the clip.
					If PrintingYLast > yCyrazoMax Then
						
						pbSx(0).Y = PrinterMarginPixY + (PrintingYLast - yCyrazoMax) * UnitMM * PrinterVertRes_Dots_mm + OffsetY - PrinterVertPos
						pbSx(3).Y = PrinterMarginPixY + (PrintingYLast - yCyrazoMax) * UnitMM * PrinterVertRes_Dots_mm + OffsetY - PrinterVertPos
						
						
						yoDm = True
					End If
					
					hrg = CreatePolygonRgn(pbSx(0), 4, WINDING)
					
					' The clip region is only selected for trimmed tiles. It is set inside
					' SaveDC/RestoreDC so the next page starts unclipped.
					If yoDm Then
						SaveDCState = SaveDC(Me.hDCPrinter)
						SelectClipRgn(Me.hDCPrinter, hrg)
					End If
					
					' Counting only marks the page as done, without drawing anything.
					If bCountPagesOnly Then
						bitPrinting = True
					Else
						If bPrintToBmp = False Then System.Windows.Forms.Application.DoEvents()
						
						If bPrintToBmp Then
							
							Dim bi As System.Drawing.Bitmap
							' Only pages flagged in iL are rendered. Each one goes to a white Wbmp
							' by HBMP bitmap through the GDI device context of its Graphics, which
							' is released and disposed before the bitmap is saved as PageNo.bmp.
							If iL(PageNo) Then
								
								bi = New System.Drawing.Bitmap(Wbmp, HBMP)
								Dim gBmp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bi)
								gBmp.Clear(System.Drawing.Color.White)
								
								gDC = gBmp.GetHdc.ToInt32
								bitPrinting = PrintTohDC(gDC, Wbmp, HBMP, fSelected, LngSW_Frame_X_mm, LngSW_Frame_Y_mm, PrintingX, PrintingY, PrintingXLast, PrintingYLast, UnitPrinterX_MM)
								
								ssFile = (oDim(avIndex).sWorkDir & "~PRINTFILES\" & CStr(PageNo) & ".bmp").Replace("\"c, IO.Path.DirectorySeparatorChar)
								
								gBmp.ReleaseHdc()
								gBmp.Dispose()
								
								bi.Save(ssFile)
								bi.Dispose()
								
								' sBmpFiles grows to PageNo so each file sits at its page number.
								' Unflagged pages leave empty slots.
								If sBmpFiles Is Nothing Then
									ReDim sBmpFiles(PageNo)
								Else
									ReDim Preserve sBmpFiles(PageNo)
								End If
								
								sBmpFiles(PageNo) = ssFile
							Else
								bitPrinting = True
							End If
							
						Else
							
							StartPage(Me.hDCPrinter)
							
							' The drawable size passed here is the physical size less twice the
							' unprintable offset and a further 10 pixels.
							bitPrinting = PrintTohDC(Me.hDCPrinter, BoundsPrinterLeft + 2 * OffsetX - 10, BoundsPrinterRight + 2 * OffsetY - 10, fSelected, 0, 0, PrintingX, PrintingY, PrintingXLast, PrintingYLast, UnitPrinterX_MM)
							
							
							EndPage(Me.hDCPrinter)
							
						End If
					End If
					
					DeleteObject(hrg)
					hrg = 0
					
					If yoDm Then
						RestoreDC(Me.hDCPrinter, SaveDCState)
					End If
					
					' A failed page or an abort ends the run without setting the True result.
					If bitPrinting = False Or oDim(avIndex).IsPrinting = False Then GoTo PROC_EXIT
					
Next_PrinterPagesX:
				Else
					GoTo PROC_EXIT
				End If
			Next 
			
		Next 
		' This is reached only after every page of the grid has been walked.
		PrintToPrinter = True
		
PROC_EXIT: 
		
		' EndDoc is sent only for a real print job that is still marked as printing; an aborted
		' job skips it. The DC is deleted in both cases.
		If Not (Me.hDCPrinter = 0) Then
			If hrg Then
				DeleteObject(hrg)
			End If
			
			If oDim(avIndex).IsPrinting Then
				If bPrintToBmp = False And bCountPagesOnly = False Then
					EndDocAPI(Me.hDCPrinter)
				End If
			End If
			DeleteDC(Me.hDCPrinter)
		End If
		
		Me.hDCPrinter = 0
		
		If hPrinter Then
			
			ClosePrinter(hPrinter)
		End If
		
		
PROC_EXIT2: 
		' Every path that passes here restores the saved view bounds, drops the print bounds and
		' resets the pixel resolution to the screen DC. It also asks for a redraw when a pixel
		' width is set or a non-printable layer exists.
		oDim(avIndex).IsPrinting = False
		
		m_xMinAvx = xMinGm
		m_yMinAvx = yMinGm
		m_xMaxAvx = xMaxGm
		m_yMaxAvx = yMaxGm
		SetDrawingCyrazoBounds()
		
		oModSxd(avIndex).ErasePrintBounds()
		
		SetPixelRes(Me.hDC)
		
		If oProp(avIndex).PixelWidth_MM <> 0 Or oProp(avIndex).HasNonPrintableLayer() Then
			Me.Command = CyrazoCommand.Redraw_c
		End If
    
PROC_EXIT_Not_PrinterOpen: 
		
		oProp(avIndex).AntiAliasingOn = oldvalue0
		Return PrintToPrinter
		
' Any runtime error continues with the next statement, so the cleanup labels are still reached.
PROC_ERR: 
		Resume Next
	End Function
	
	''' <summary>
	''' Returns True only when a print job was running. Clearing IsPrinting is what stops the page
	''' loop in PrintToPrinter at its next check.
	''' </summary>
	Public Function AbortPrinting() As Boolean
		On Error GoTo AbortPrinting_Err
		
		Dim StartDocReturn As Integer
		
		If Not (Me.hDCPrinter = 0) And oDim(avIndex).IsPrinting Then
			
			SetAbortProc(Me.hDCPrinter, StartDocReturn)
			
			oDim(avIndex).IsPrinting = False
			
			AbortPrinting = True
			
			oDim(avIndex).PauseZoomEvents = False
		End If
		Return AbortPrinting
		
AbortPrinting_Err: 
		Resume Next
	End Function
	
	
	
	''' <summary>
	''' When exactly one of width and height is 0, it is filled from the drawing's aspect ratio;
	''' both set or both zero are left alone. For bounds of 200 by 100, Scale is 2, so a height of
	''' 50 gives a width of 100. A flat extent is widened to 1 so the division cannot hit zero.
	''' </summary>
	Public Sub CheckWidthAndHeight(ByRef lWidth As Integer, ByRef lHeight As Integer)
		Dim xMin As Single
		Dim xMax As Single
		Dim yMin As Single
		Dim yMax As Single
		Dim xRad As Single
		Dim yRad As Single
		Dim Scale As Single
		
		If Not ((lWidth <> 0 And lHeight <> 0) Or (lWidth = 0 And lHeight = 0)) Then
			BoundsDrawing_Calc()
			oModSxd(avIndex).GetBounds(xMin, xMax, yMin, yMax, xRad, yRad)
			If xMax - xMin = 0 Then xMax = xMin + 1
			If yMax - yMin = 0 Then yMax = yMin + 1
			Scale = (xMax - xMin) / (yMax - yMin)
			If lWidth = 0 Then lWidth = lHeight * Scale
			If lHeight = 0 And Not Scale = 0 Then lHeight = lWidth / Scale
		End If
		
	End Sub
	''' <summary>
	''' Writes the drawing or the selection to an SVG file of the given size in cm, where one of the
	''' two sizes may be 0 and is then derived from the aspect ratio. Returns the CloseSVG result;
	''' any early exit returns False.
	''' </summary>
	Public Function PrintToSVG(ByRef sSVGFile As String, WidthCm As Single, HeightCm As Single, ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean
		
		'=================================================================================================
		'Ausgabe Zeichnung SVG
		'=================================================================================================
		If Len(sSVGFile) <> 0 Then
			
			If WidthCm = 0 And HeightCm = 0 Then GoTo PROC_Exit
			
			If fSelected Then
				If isSelected() = False Then
					GoTo PROC_Exit
				End If
			Else
				SmallCancel()
			End If
			
			Dim oldvalue0 As Boolean
			Dim sxMin As Single
			Dim sxMax As Single
			Dim syMin As Single
			Dim syMax As Single
			Dim xRad As Single
			Dim yRad As Single
			
			BoundsDrawing_Calc()
			
			' All-zero bounds take the drawing's bounds, widened to 1 when flat; otherwise the
			' caller's bounds go through Equal4Single.
			If xMin = 0 And xMax = 0 And yMin = 0 And yMax = 0 Then
				
				oModSxd(avIndex).GetBounds(sxMin, sxMax, syMin, syMax, xRad, yRad)
				
				If sxMax - sxMin = 0 Then sxMax = sxMin + 1
				If syMax - syMin = 0 Then syMax = syMin + 1
				
			Else
				
				Equal4Single(sxMin, syMin, sxMax, syMax, xMin, yMin, xMax, yMax)
				
			End If
			
			Dim Scale As Single
			
			' With one size at 0, the other follows the aspect ratio; for example, bounds of 300
			' by 150 and HeightCm 10 give WidthCm 20.
			If WidthCm = 0 And Not HeightCm = 0 Or Not WidthCm = 0 And HeightCm = 0 Then
				Scale = (sxMax - sxMin) / (syMax - syMin)
				If WidthCm = 0 Then
					WidthCm = HeightCm * Scale
				ElseIf HeightCm = 0 And Not Scale = 0 Then 
					HeightCm = WidthCm / Scale
				End If
			End If
			
			If WidthCm = 0 Or HeightCm = 0 Then GoTo PROC_Exit
			
			
			' Any previous SVG writer is replaced by a new one.
			If Not (oSVG Is Nothing) Then
				oSVG = Nothing
			End If
			oSVG = New cSVG
			oSVG.OriginTopLeft = oProp(avIndex).OriginTopLeft
			If oSVG.OpenSVG(sSVGFile, WidthCm, HeightCm, sxMin, syMin, sxMax, syMax) = False Then GoTo PROC_Exit
			' WriteToSVG and IsPrinting are raised only for the duration of the redraw, and
			' IsPrinting gets its old value back afterwards.
			oDim(avIndex).WriteToSVG = True
			
			oldvalue0 = oDim(avIndex).IsPrinting
			oDim(avIndex).IsPrinting = True
			
			' For whole-drawing output, everything is marked selected, redrawn, and the selection
			' string is cleared again, so the same redraw-selected call serves both cases.
			If fSelected = False Then
				oModSxd(avIndex).SetAllSelectStr()
				prgSxd4.ReDrawSelectedItems(avIndex)
				oModSxd(avIndex).EraseSelStr()
			Else
				prgSxd4.ReDrawSelectedItems(avIndex)
			End If
			
			oDim(avIndex).WriteToSVG = False
			
			
			
			oDim(avIndex).IsPrinting = oldvalue0
			
			PrintToSVG = oSVG.CloseSVG()
			
			oSVG = Nothing
			
		End If
PROC_Exit: 
	End Function
	
	''' <summary>
	''' Renders into an in-memory Windows metafile in anisotropic mode, with a window 10 units
	''' larger than lWidth by lHeight. The result is saved through SaveTheMetafile only if
	''' PrintTohDC succeeded, and the handle is deleted either way. An empty file name or a size of
	''' zero or less returns False without doing any work.
	''' </summary>
	Public Function PrintToWMF(ByRef sMetaFile As String, lWidth As Integer, lHeight As Integer, ByRef fSelected As Boolean, ByRef xMin1 As Single, ByRef yMin1 As Single, ByRef xMax1 As Single, ByRef yMax1 As Single, ByRef sScale As Single) As Boolean
		Dim hMF As Integer
		Dim hEMF As Integer
		Dim OffsetX As Integer
		Dim OffsetY As Integer
		Dim sizeWin As Win.Size
		Dim mode As Integer
		
		If Len(sMetaFile) = 0 Then Exit Function
		
		If sScale <= 0 Then sScale = 1
		
		mode = 8 ' MM_ANISOTROPIC 8
		
		
		If fSelected Then
			If isSelected() = False Then
				Exit Function
			End If
		End If
		
		If lWidth <= 0 Or lHeight <= 0 Then Exit Function
		oDim(avIndex).WMFExport = True
		OffsetX = 0
		OffsetY = 0
		
		hMF = CreateMetaFile(vbNullString)
		SetMapMode(hMF, mode)
		
		SetWindowExtEx(hMF, lWidth + 10, lHeight + 10, sizeWin)
		' Zoom events are paused while the metafile is drawn, and they and WMFExport are cleared
		' at the end.
		oDim(avIndex).PauseZoomEvents = True
		
		oModSxd(avIndex).SetPrintBounds(xMin1, xMax1, yMin1, yMax1)
		
		Dim ps As Boolean
		
		ps = PrintTohDC(hMF, lWidth, lHeight, fSelected, OffsetX, OffsetY, xMin1, yMin1, xMax1, yMax1, sScale)
		
		hEMF = CloseMetaFile(hMF)
		
		If ps Then
			PrintToWMF = SaveTheMetafile(sMetaFile, hEMF, lWidth, lHeight, mode)
		End If
		
		DeleteMetaFile(hEMF)
		
		oDim(avIndex).PauseZoomEvents = False
		oDim(avIndex).WMFExport = False
		
	End Function
	''' <summary>
	''' Builds the same kind of in-memory metafile and hands it to MetafileCopy with the window
	''' handle. Zero sizes become 1, then both are multiplied by 2.54 (for example, 100 becomes
	''' 254), and the window extent adds 25.4 more.
	''' </summary>
	Public Function CopyToClipboard(lWidth As Integer, lHeight As Integer, Optional ByRef fSelected As Boolean = False, Optional ByRef xMin1 As Single = 0, Optional ByRef yMin1 As Single = 0, Optional ByRef xMax1 As Single = 0, Optional ByRef yMax1 As Single = 0, Optional ByRef sScale As Single = 1) As Boolean
		
		Dim hMeta As Integer
		Dim hEMeta As Integer
		Dim OffsetX As Integer
		Dim OffsetY As Integer
		Dim mode As Integer
		
		
		If fSelected Then
			If isSelected() = False Then
				Exit Function
			End If
		End If
		
		mode = MM_ANISOTROPIC
		
		If sScale <= 0 Then
			sScale = 1
		End If
		
		If lWidth = 0 Then lWidth = 1
		If lHeight = 0 Then lHeight = 1
		
		If lWidth <= 0 Or lHeight <= 0 Then Exit Function
		
		lWidth = lWidth * 2.54# 'MM
		lHeight = lHeight * 2.54# 'MM
		
		OffsetX = 0
		OffsetY = 0
		
		Dim sizeWin As Win.Size
		oDim(avIndex).PauseZoomEvents = True
		
		
		hMeta = CreateMetaFile(vbNullString)
		SetMapMode(hMeta, mode)
		SetWindowExtEx(hMeta, lWidth + 25.4!, lHeight + 25.4!, sizeWin)
		
		Dim ooo As Boolean
		
		ooo = PrintTohDC(hMeta, lWidth, lHeight, fSelected, OffsetX, OffsetY, xMin1, yMin1, xMax1, yMax1, sScale)
		
		hEMeta = CloseMetaFile(hMeta)
		
		If ooo Then
			CopyToClipboard = MetafileCopy(hEMeta, lWidth, lHeight, mode, Me.hwnd)
		End If
		
		DeleteMetaFile(hEMeta)
		
		oDim(avIndex).PauseZoomEvents = False
		
	End Function
	
End Class

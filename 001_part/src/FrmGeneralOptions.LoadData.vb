' LoadData fills the general options form from the global g_ settings and from the cCyrazo1
' control. It first reloads line styles, the palette and fonts into cCyrazo1, then copies each
' global into its text box, check box or colour swatch. Snap and grid state are read back from
' cCyrazo1 instead of from globals. Along the way it calls LoadDataSet and LoadSnapData, and it
' ends with pRedrawCyrazo2. SelectDrawingLanguage turns the stored language value into a combo
' index by comparing numbers.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Cyrazo

Partial Friend Class FrmGeneralOptions
	Inherits System.Windows.Forms.Form

	' set default drawing options
	Public Sub LoadData(ByVal bSetDefault As Boolean)
		Dim lDirs As Integer
		Dim sFileList() As String
		' set varaibles from file
		Dim bOk As Boolean
		' The AutoCAD-style loader is tried first. The plain LoadLineStyles runs on the same file
		' only when that returns False, and bOk is not read after this.
		bOk = cCyrazo1.LoadACADLineStyles(g_sLineStyles)
		If Not bOk Then bOk = cCyrazo1.LoadLineStyles(g_sLineStyles)
		
		cCyrazo1.LoadPalette(g_sPaletteFile)
		
		cCyrazo1.LoadFonts(g_sFontsFile)
		
		' Sets Screen & Printer width
		TXT_ScreenPixelWidth.Text = g_ScreenPixelWidth
		TXT_PrinterPixelWidth.Text = g_PrinterPixelWidth
		' A flag counts as on only when it compares equal to "1". Any other value unchecks the
		' box, and the same rule holds for every display flag below.
		If g_DisplayScreenPixelWidth = "1" Then
			Check_DisplayScreenPixelWidth.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayScreenPixelWidth.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If g_PrintPrinterPixelWidth = "1" Then
			Check_PrintPrinterPixelWidth.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_PrintPrinterPixelWidth.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		
		' Loads User prefences
		If (g_DisplayScrollBars = "1") Then
			Check_DisplayScrollBars.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayScrollBars.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayRulers = "1") Then
			Check_DisplayRulers.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayRulers.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayStatusBar = "1") Then
			Check_DisplayStatusBar.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayStatusBar.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayCommandLine = "1") Then
			Check_Displaycommandline.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_Displaycommandline.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayObjectToolbox = "1") Then
			Check_DisplayObjectToolbox.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayObjectToolbox.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayProperties = "1") Then
			Check_DisplayProperties.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayProperties.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayIconToolbar = "1") Then
			Check_DisplayIconToolbar.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayIconToolbar.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayAxes = "1") Then
			Check_DisplayAxes.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayAxes.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_DisplayPaper = "1") Then
			Check_DisplayPaper.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_DisplayPaper.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If (g_PicturesAllwaysAtBottom = "1") Then
			Check_PicturesAllwaysAtBottom.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_PicturesAllwaysAtBottom.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		
		' Val reads the leading number of each stored colour string, so text that is not a number
		' becomes 0 and shows as black.
		cCyrazo1_BackColor = Val(g_CYRAZOBackColor)
		m_RulerBackColor = Val(g_RulerBackColor)
		m_RulerForeColor = Val(g_RulerForeColor)
		m_PromptBackColor = Val(g_PromptBackColor)
		m_PromptForeColor = Val(g_PromptForeColor)
		m_BMPBackColor = Val(g_BMPBackColor)
		' FromOle reads the integer as an OLE colour with red in the low byte. For example, 255
		' gives pure red and 16711680 gives pure blue.
		Picture_BackColor.BackColor = System.Drawing.ColorTranslator.FromOle(cCyrazo1_BackColor)
		Picture_RulerBackColor.BackColor = System.Drawing.ColorTranslator.FromOle(m_RulerBackColor)
		Picture_RulerForeColor.BackColor = System.Drawing.ColorTranslator.FromOle(m_RulerForeColor)
		Picture_PromptBackColor.BackColor = System.Drawing.ColorTranslator.FromOle(m_PromptBackColor)
		Picture_PromptForeColor.BackColor = System.Drawing.ColorTranslator.FromOle(m_PromptForeColor)
		Picture_BMPBackColor.BackColor = System.Drawing.ColorTranslator.FromOle(m_BMPBackColor)
		
		If (g_AutomaticSave = "1") Then
			Check_AutomaticSave.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_AutomaticSave.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		
		' When the saved blocks path is not an existing directory, the global itself is
		' overwritten with the Blocks folder under g_sOptDir. The fallback path is not tested.
		If Not IsDirectory(g_BlocksDir) Then
			g_BlocksDir = g_sOptDir & "Blocks\"
		End If
		
		TXT_BlocksDir.Text = g_BlocksDir
		TXT_AVXDir.Text = g_AVXDir
		
		' This must follow the fallback above, so the control receives the same blocks path the
		' text box shows.
		cCyrazo1.DirsSet("", "", g_BlocksDir, "")
		
		UDMinutes.Value = Val(g_SaveTime)
		TXT_XMLBackupDir.Text = g_AutomaticSaveDir
		
		TXT_ExportPicturePixWidth.Text = g_ExportPicturePixWidth
		TXT_ExportPicturePixHeight.Text = g_ExportPicturePixHeight
		
		' The tool tips show each path's full text, so they are set only after the text boxes are
		' filled.
		ToolTip1.SetToolTip(TXT_AVXDir, TXT_AVXDir.Text)
		ToolTip1.SetToolTip(TXT_BlocksDir, TXT_BlocksDir.Text)
		ToolTip1.SetToolTip(TXT_XMLBackupDir, TXT_XMLBackupDir.Text)
		
		' The same default flag is passed on, so LoadDataSet runs under the same bSetDefault
		' value.
		LoadDataSet(bSetDefault)
		
		' The form's own copy of the osnap status is set before LoadSnapData runs.
		m_AutoOsnapStatus = g_AutoOsnapStatus
		LoadSnapData()
		
		' Unlike the string tests above, this uses Val, so "1" and "1.0" both check the box.
		If Val(g_AutoOsnapOn) = 1 Then
			Check_AutoOsnapOn.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_AutoOsnapOn.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		
		If cCyrazo1.GetCyrazoProperty(CyrazoProp.AC_SnapOn) = True Then
			Check_SnapOn.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_SnapOn.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If cCyrazo1.GetCyrazoProperty(CyrazoProp.AC_GridOn) = True Then
			Check_GridOn.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_GridOn.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		' Str puts a leading space before non-negative numbers, which Trim removes, and it always
		' writes "." as the decimal point. For example, 2.5 becomes " 2.5" and then "2.5". Index 0
		' holds the step size and index 1 the grid size.
		TXT_DX(0).Text = Trim(Str(cCyrazo1.GetCyrazoProperty(CyrazoProp.AC_Spacing_StepSize_X)))
		TXT_DY(0).Text = Trim(Str(cCyrazo1.GetCyrazoProperty(CyrazoProp.AC_Spacing_StepSize_Y)))
		TXT_DX(1).Text = Trim(Str(cCyrazo1.GetCyrazoProperty(CyrazoProp.AC_Spacing_GridSize_X)))
		TXT_DY(1).Text = Trim(Str(cCyrazo1.GetCyrazoProperty(CyrazoProp.AC_Spacing_GridSize_Y)))
		
		If (g_GridLines = "1") Then
			Check_GridLinesOn.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_GridLinesOn.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		' Unlike snap and grid, which are read back from cCyrazo1, the grid-lines flag is pushed
		' from the global into the control.
		cCyrazo1.SetCyrazoProperty(CyrazoProp.AC_GridsLineOn, (g_GridLines = "1"))
		
		' Only the count of autosave backups matching the pattern matters here. The delete button
		' is enabled only when at least one such file exists.
		lDirs = GetFiles(sFileList, g_AutomaticSaveDir, "@AV*.XML")
		CMD_DeleteBackupFiles.Enabled = (lDirs <> 0)
		
		If Val(g_Associate) = 1 Then
			Check_FileAssociate.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			Check_FileAssociate.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		
		' The stored language is matched against the combo items by number. If nothing matches,
		' the first item is selected.
		Combo_DrawingLanguage.SelectedIndex = SelectDrawingLanguage(g_DrawingLanguage)
		
		txtArrowSize.Text = Trim(Str(g_DimArrowSize))
		' The arrow type is set only when loading defaults. Otherwise the combo keeps its current
		' selection.
		If bSetDefault Then cmbArrowType.SelectedIndex = g_DimArrowType
		' CStr formats with the current culture, unlike the Str calls around it, so the decimal
		' count may be written differently.
		txtDecimals.Text = CStr(g_DimDecimal)
		txtDefText.Text = g_DimDefText
		txtDist.Text = Trim(Str(g_DimDist))
		txtFactor.Text = Trim(Str(g_DimFactor))
		txtInExtLines.Text = Trim(Str(g_DimInExtLines))
		txtOutExtLines.Text = Trim(Str(g_DimOutExtLines))
		txtScale.Text = Trim(Str(g_DimScale))
		' IIf maps True to 1 (Checked) and False to 0 (Unchecked). The same pattern is used for
		' each Boolean global below.
		chkTextAbove.CheckState = CType(IIf(g_DimTextAbove, 1, 0), System.Windows.Forms.CheckState)
		' Runs only when both the default flag is set and the list is non-empty. g_DimTextFont
		' is a font slot and selects the item showing that number; a slot not listed clears the
		' selection.
		If bSetDefault Then If CMB_Font1.Items.Count > 0 Then CMB_Font1.SelectedIndex = CMB_Font1.FindString(Trim(Str(g_DimTextFont)) & " (")
		chkTextHorizontal.CheckState = CType(IIf(g_DimTextHorizontal, 1, 0), System.Windows.Forms.CheckState)
		txtTextScale.Text = Trim(Str(g_DimTextScale))
		chkTextVerticalToLine.CheckState = CType(IIf(g_DimTextVerticalToLine, 1, 0), System.Windows.Forms.CheckState)
		txtTickSize.Text = Trim(Str(g_DimTickSize))
		
		'print
		chkPrintAllBlackOn.CheckState = CType(IIf(g_PrintAllBlackOn, 1, 0), System.Windows.Forms.CheckState)
		chkPrintAllOn.CheckState = CType(IIf(g_PrintAllOn, 1, 0), System.Windows.Forms.CheckState)
		chkPrintExtendsOn.CheckState = CType(IIf(g_PrintExtendsOn, 1, 0), System.Windows.Forms.CheckState)
		chkPrintLandScapeOn.CheckState = CType(IIf(g_PrintLandScapeOn, 1, 0), System.Windows.Forms.CheckState)
		txtPrintFactorX.Text = Trim(Str(g_PrintFactorX))
		txtPrintFactorY.Text = Trim(Str(g_PrintFactorY))
		' The margin is copied as stored, without the Str and Trim step used for the other print
		' numbers.
		txtPrintPaperMarginXY_MM.Text = g_PrintPaperMarginXY_MM
		' The paper colour goes to FromOle directly, without the Val parse used for the display
		' colours.
		Picture_PrintPaperRGBColor.BackColor = System.Drawing.ColorTranslator.FromOle(g_PrintPaperRGBColor)
		txtPrintUnit_MM.Text = Trim(Str(g_PrintUnit_MM))
		
		'Hatch
		txtHatchAngle.Text = Trim(Str(g_HatchAngle))
		txtHatchDistance.Text = Trim(Str(g_HatchDistance))
		txtHatchMask.Text = g_HatchMask
		chkHatchBorder.CheckState = CType(IIf(g_HatchBorder, 1, 0), System.Windows.Forms.CheckState)
		chkHatchInside.CheckState = CType(IIf(g_HatchInside, 1, 0), System.Windows.Forms.CheckState)
		
		' These sizes and the sector count use CStr, so they follow the current culture's number
		' format.
		txtSelectCursorSize.Text = CStr(g_SelectCursorSize)
		txtCrossCircleSize.Text = CStr(g_CrossCircleSize)
		txtCircleSectors.Text = CStr(g_CircleSectors)
		
		' The Stay flags for mirror, scale and rotate, and the touch screen flag, use the same IIf
		' mapping as the dimension check boxes.
		chkMirrorStay.CheckState = CType(IIf(g_MirrorStay, 1, 0), System.Windows.Forms.CheckState)
		chkScaleStay.CheckState = CType(IIf(g_ScaleStay, 1, 0), System.Windows.Forms.CheckState)
		chkRotateStay.CheckState = CType(IIf(g_RotateStay, 1, 0), System.Windows.Forms.CheckState)
		chkTouchScreenOn.CheckState = CType(IIf(g_TouchScreenOn, 1, 0), System.Windows.Forms.CheckState)
		
		' The redraw comes last so it sees every property set above.
		pRedrawCyrazo2()
	End Sub
	
	' Searches index in Language combobox that matches the sDrawingLang string
	Private Function SelectDrawingLanguage(ByRef sDrawingLang As String) As Integer
		' fFound starts at 0, so when no item matches, index 0 is returned.
		Dim fFound As Integer
		Dim i As Integer
		For i = 0 To Combo_DrawingLanguage.Items.Count - 1
			' Both sides go through Val, so only the leading number of an item's text is compared.
			' For example, an item "2 xyz" matches a stored "2". When items share a number, the
			' first one wins because of Exit For.
			If Val(VB6.GetItemString(Combo_DrawingLanguage, i)) = Val(sDrawingLang) Then
				fFound = i
				Exit For
			End If
		Next 
		' The returned index goes straight into Combo_DrawingLanguage.SelectedIndex in LoadData.
		SelectDrawingLanguage = fFound
	End Function
End Class

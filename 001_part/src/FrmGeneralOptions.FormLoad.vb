' Sets up the general options dialog as it loads. It starts two drawing canvases and syncs them
' with the XML options file. It copies cCyrazo1's dimension, print, hatch and environment
' properties into global variables, and fills every caption and list from the translator. Captions
' follow two patterns: one uses an English fallback when no translation exists, the other keeps
' the designer text. The options file must be loaded into cCyrazo1 before its properties are read
' into the globals. The paper-size globals are saved before pAddPaperSizes runs and written back
' afterwards.
Option Strict Off
Option Explicit On

Imports CYRAZO
Imports System.Xml
Imports System
Imports VB = Microsoft.VisualBasic
Imports System.Math


Partial Friend Class FrmGeneralOptions
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Runs once when the form loads. It uses the wait cursor throughout and only returns the
	''' cursor to the default as its last step.
	''' </summary>
	Private Sub FrmGeneralOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim sText As String
		Dim i, j, iL As Integer
		' i walks the tab pages, iL walks the CheckSnap array and j builds the fractional tick
		' list. sngPaperSizeX/Y hold the paper size across the pAddPaperSizes call, and their
		' values are then written back to both the text boxes and the globals.
		Dim sngPaperSizeX, sngPaperSizeY As Single
		
		Cursor.Current = Cursors.WaitCursor
		
		' Applied to the whole form before any caption text is assigned below.
		ChangeControlsFont(Me)
		
		'Cyrazo 2D
		cCyrazo1.Visible = False
		' cCyrazo1 stays hidden but is still started. Its properties are the ones saved to the
		' options file and read back into the globals below.
		cCyrazo1.StartCyrazo()
		' Each canvas gets the same three steps in this order: StartCyrazo, the language setup,
		' then AVX_FirstCreate. cCyrazo2 repeats them below.
		InitCyrazoLanguage(cCyrazo1)
		cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_FirstCreate, True)
		
		' The wait cursor is set again after each canvas starts, at this point and below.
		Cursor.Current = Cursors.WaitCursor
		
		'Cyrazo 2D
		cCyrazo2.StartCyrazo()
		InitCyrazoLanguage(cCyrazo2)
		' Unlike cCyrazo1, cCyrazo2 is not hidden here.
		cCyrazo2.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_FirstCreate, True)
		
		Cursor.Current = Cursors.WaitCursor
		
		'LockEdit
		cCyrazo2.LockEdit = True
		' cCyrazo2 is locked both through its LockEdit member and through the AVX_LockEdit
		' property.
		cCyrazo2.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_LockEdit, True)
		
		' A missing options file is created from cCyrazo1's current properties, and cCyrazo2
		' then keeps its own start-up values. An existing file is loaded into both canvases. A
		' malformed file makes XmlDocument.Load throw, and nothing in this method catches that.
		If Not IsFile(g_sCyrazoXMLOptions) Then 
			' oXMLDocument is not declared in this method, so the document saved or loaded here
			' stays reachable after the handler returns.
			oXMLDocument = cCyrazo1.SaveCyrazoPropertiesToXML
			oXMLDocument.Save(g_sCyrazoXMLOptions)
		Else
			oXMLDocument = New XmlDocument
			oXMLDocument.Load(g_sCyrazoXMLOptions)
			' The same document is applied to both canvases, so both take the properties stored in
			' the file.
			cCyrazo1.LoadCyrazoPropertiesFromXML(oXMLDocument)
			cCyrazo2.LoadCyrazoPropertiesFromXML(oXMLDocument)
		End If 
		
		' Val turns the stored string into a number, and FromOle reads it as an OLE colour. For
		' example "255" gives 255, which is red. Text that does not start with a number gives 0,
		' which is black.
		cCyrazo1.BackColor = System.Drawing.ColorTranslator.FromOle(Val(g_CYRAZOBackColor))
		' Grid lines are on only when g_GridLines is exactly the string "1". Any other text,
		' including an empty string, turns them off.
		cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_GridLines, (g_GridLines = CStr(1)))
		
		' The grid colour depends on the background. A black background (OLE 0) takes the fixed
		' value 8289918 when grid lines are on, and white when they are off. A white background
		' (OLE 16777215) takes a black grid. Any other background leaves the grid colour as the
		' canvas has it.
		If Val(g_CYRAZOBackColor) = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) Then 
			If g_GridLines = CStr(1) Then 
				cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_Gridcolor, 8289918)
			Else 
				cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_Gridcolor, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
			End If 
		ElseIf Val(g_CYRAZOBackColor) = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) Then 
			cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.AVX_Gridcolor, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black))
		End If 
		
		'Fonts And Palette
		cCyrazo1.LoadPalette(g_sPaletteFile)
		' Both canvases load the same palette and font files, after the XML properties have been
		' applied.
		cCyrazo1.LoadFonts(g_sFontsFile)
		
		cCyrazo2.LoadPalette(g_sPaletteFile)
		cCyrazo2.LoadFonts(g_sFontsFile)
		
		' Set the KeyPreview property of the Form to True. Otherwise, a characher key
		' is usually send to the control which has the focus and the KeyPress event of
		' the form will not get executed.
		KeyPreview = True
		
		'Form
		sText = g_oTranslator.GetText(Tag)
		' Under Option Strict Off the length converts to a Boolean, so any non-empty translation
		' replaces the caption. An empty one keeps the designer text.
		If VB.Len(sText) Then Text = sText
		
		'CMD_Cancel
		sText = g_oTranslator.GetText(CStr(CMD_Cancel.Tag))
		' In this pattern an empty translation falls back to a fixed English caption, so the
		' control never shows the designer text.
		If sText = "" Then
			sText = "Cancel"
		End If
		
		CMD_Cancel.Text = sText
		
		'CMD_APPLY
		sText = g_oTranslator.GetText(CStr(CMD_APPLY.Tag))
		If sText = "" Then
			sText = "Apply"
		End If
		
		CMD_APPLY.Text = sText
		
		'CMD_DEFAULT
		sText = g_oTranslator.GetText(CStr(CMD_DEFAULT.Tag))
		If sText = "" Then
			sText = "Default"
		End If
		
		CMD_DEFAULT.Text = sText
		
		'Check_DisplayScrollBars
		sText = g_oTranslator.GetText(CStr(Check_DisplayScrollBars.Tag))
		If sText = "" Then
			sText = "Display ScrollBars"
		End If
		
		Check_DisplayScrollBars.Text = sText
		
		'Check_DisplayRulers
		sText = g_oTranslator.GetText(CStr(Check_DisplayRulers.Tag))
		If sText = "" Then
			sText = "Display Rulers"
		End If
		
		Check_DisplayRulers.Text = sText
		
		'Check_DisplayStatusBar
		sText = g_oTranslator.GetText(CStr(Check_DisplayStatusBar.Tag))
		If sText = "" Then
			sText = "Display Status Bar"
		End If
		
		Check_DisplayStatusBar.Text = sText
		
		'Check_Displaycommandline
		sText = g_oTranslator.GetText(CStr(Check_Displaycommandline.Tag))
		If sText = "" Then
			sText = "Display command line"
		End If
		
		Check_Displaycommandline.Text = sText
		
		'Check_DisplayObjectToolbox
		sText = g_oTranslator.GetText(CStr(Check_DisplayObjectToolbox.Tag))
		If sText = "" Then
			sText = "Display Object Toolbox"
		End If
		
		Check_DisplayObjectToolbox.Text = sText
		
		'Check_DisplayProperties
		sText = g_oTranslator.GetText(CStr(Check_DisplayProperties.Tag))
		If sText = "" Then
			sText = "Display Properties"
		End If
		
		Check_DisplayProperties.Text = sText
		
		'Check_DisplayIconToolbar
		sText = g_oTranslator.GetText(CStr(Check_DisplayIconToolbar.Tag))
		If sText = "" Then
			sText = "Display Icon Toolbar"
		End If
		
		Check_DisplayIconToolbar.Text = sText
		
		'Check_DisplayAxes
		sText = g_oTranslator.GetText(CStr(Check_DisplayAxes.Tag))
		' These two checkboxes keep their designer caption when no translation exists, unlike the
		' fallback pattern above.
		If sText <> "" Then Check_DisplayAxes.Text = sText
		
		'Check_DisplayPaper
		sText = g_oTranslator.GetText(CStr(Check_DisplayPaper.Tag))
		If sText <> "" Then Check_DisplayPaper.Text = sText
		
		' Working copies of the colours are parsed from the global strings with Val. The colour
		' labels below show these values, and they are kept separately from the globals.
		cCyrazo1_BackColor = Val(g_CYRAZOBackColor)
		m_RulerBackColor = Val(g_RulerBackColor)
		m_RulerForeColor = Val(g_RulerForeColor)
		m_PromptBackColor = Val(g_PromptBackColor)
		m_PromptForeColor = Val(g_PromptForeColor)
		m_BMPBackColor = Val(g_BMPBackColor)
		
		'Label_CYRAZOBackColor
		sText = g_oTranslator.GetText(CStr(Label_CYRAZOBackColor.Tag))
		If sText = "" Then
			sText = "CYRAZO BackColor"
		End If
		' The translated caption is kept in its own field so the label can be rebuilt later as
		' caption, line break and RGB text without calling the translator again.
		m_ColorCaption1 = sText
		' The label shows two lines: the caption on the first and GetRGBString of the current
		' colour on the second.
		Label_CYRAZOBackColor.Text = m_ColorCaption1 & vbCrLf & GetRGBString(cCyrazo1_BackColor)
		
		'Label_RulerBackColor
		sText = g_oTranslator.GetText(CStr(Label_RulerBackColor.Tag))
		If sText = "" Then
			sText = "Ruler BackColor"
		End If
		m_ColorCaption2 = sText
		Label_RulerBackColor.Text = m_ColorCaption2 & vbCrLf & GetRGBString(m_RulerBackColor)
		
		'Label_RulerForeColor
		sText = g_oTranslator.GetText(CStr(Label_RulerForeColor.Tag))
		If sText = "" Then
			sText = "Ruler ForeColor"
		End If
		m_ColorCaption3 = sText
		Label_RulerForeColor.Text = m_ColorCaption3 & vbCrLf & GetRGBString(m_RulerForeColor)
		
		'Label_PromptBackColor
		sText = g_oTranslator.GetText(CStr(Label_PromptBackColor.Tag))
		If sText = "" Then
			sText = "Prompt BackColor"
		End If
		m_ColorCaption4 = sText
		Label_PromptBackColor.Text = m_ColorCaption4 & vbCrLf & GetRGBString(m_PromptBackColor)
		
		'Label_PromptForeColor
		sText = g_oTranslator.GetText(CStr(Label_PromptForeColor.Tag))
		If sText = "" Then
			sText = "Prompt ForeColor"
		End If
		m_ColorCaption5 = sText
		Label_PromptForeColor.Text = m_ColorCaption5 & vbCrLf & GetRGBString(m_PromptForeColor)
		
		'Check_PicturesAllwaysAtBottom
		sText = g_oTranslator.GetText(CStr(Check_PicturesAllwaysAtBottom.Tag))
		' No English fallback here. An empty translation keeps the designer caption.
		If VB.Len(sText) Then Check_PicturesAllwaysAtBottom.Text = sText
		
		'Label_ExportPictureBackColor
		sText = g_oTranslator.GetText(CStr(Label_ExportPictureBackColor.Tag))
		If sText = "" Then
			sText = "Exported picture BackColor"
		End If
		m_ColorCaption6 = sText
		Label_ExportPictureBackColor.Text = m_ColorCaption6 & vbCrLf & GetRGBString(m_BMPBackColor)
		
		'Check_AutomaticSave
		sText = g_oTranslator.GetText(CStr(Check_AutomaticSave.Tag))
		If sText = "" Then
			sText = "Automatic save every"
		End If
		Check_AutomaticSave.Text = sText
		
		'Lab_Minutes
		sText = g_oTranslator.GetText(CStr(Lab_Minutes.Tag))
		If sText = "" Then
			sText = "minutes"
		End If
		Lab_Minutes.Text = sText
		
		'Lab_XMLBackupDir
		sText = g_oTranslator.GetText(CStr(Lab_XMLBackupDir.Tag))
		If sText = "" Then
			sText = "XML backup folder"
		End If
		Lab_XMLBackupDir.Text = sText
		
		'TabControl1
		With TabControl1
			' The translator is looked up by each tab page's Tag. A TabCount of zero skips the
			' loop.
			For i = 0 To .TabCount - 1
				' GetControl(i) returns the tab page at index i in display order.
				sText = g_oTranslator.GetText(CStr(.GetControl(i).Tag))
				If VB.Len(sText) Then .GetControl(i).Text = sText
			Next i
		End With
		
		'Label_layer
		sText = g_oTranslator.GetText(CStr(Label_layer.Tag))
		If VB.Len(sText) Then Label_layer.Text = sText
		
		'Label_color
		sText = g_oTranslator.GetText(CStr(Label_color.Tag))
		If VB.Len(sText) Then Label_color.Text = sText
		
		'Label_linetype
		sText = g_oTranslator.GetText(CStr(Label_linetype.Tag))
		If VB.Len(sText) Then Label_linetype.Text = sText
		
		'Label_pointtype
		sText = g_oTranslator.GetText(CStr(Label_pointtype.Tag))
		If VB.Len(sText) Then Label_pointtype.Text = sText
		
		'Label_penwidth
		sText = g_oTranslator.GetText(CStr(Label_penwidth.Tag))
		If VB.Len(sText) Then Label_penwidth.Text = sText
		
		'Label_3delevation
		sText = g_oTranslator.GetText(CStr(Label_3delevation.Tag))
		If VB.Len(sText) Then Label_3delevation.Text = sText
		
		'Label_3dheight
		sText = g_oTranslator.GetText(CStr(Label_3dheight.Tag))
		If VB.Len(sText) Then Label_3dheight.Text = sText
		
		'Label_Font
		sText = g_oTranslator.GetText(CStr(Label_Font.Tag))
		If VB.Len(sText) Then Label_Font.Text = sText
		
		'Label_fontheight
		sText = g_oTranslator.GetText(CStr(Label_fontheight.Tag))
		If VB.Len(sText) Then Label_fontheight.Text = sText
		
		'Label_Linestylescale
		sText = g_oTranslator.GetText(CStr(Label_Linestylescale.Tag))
		If VB.Len(sText) Then Label_Linestylescale.Text = sText
		
		'Label_Pointradius
		sText = g_oTranslator.GetText(CStr(Label_Pointradius.Tag))
		If VB.Len(sText) Then Label_Pointradius.Text = sText
		
		'Lb_Colorindex
		sText = g_oTranslator.GetText(CStr(Lb_Colorindex.Tag))
		' Only the caption field is updated from the translator. When no translation exists,
		' m_ColorindexCaption keeps its earlier value. The label itself is blanked, whatever the
		' translation.
		If VB.Len(sText) Then m_ColorindexCaption = sText
		Lb_Colorindex.Text = ""
		
		'CheckSnap
		For iL = 0 To CheckSnap.Count() - 1
			sText = g_oTranslator.GetText(CheckSnap(iL).Tag)
			If VB.Len(sText) Then CheckSnap(iL).Text = sText
		Next iL
		
		'Check_AutoOsnapOn
		sText = g_oTranslator.GetText(CStr(Check_AutoOsnapOn.Tag))
		If VB.Len(sText) Then Check_AutoOsnapOn.Text = sText
		
		'Check_SnapOn
		sText = g_oTranslator.GetText(CStr(Check_SnapOn.Tag))
		If VB.Len(sText) Then Check_SnapOn.Text = sText
		
		'Check_GridOn
		sText = g_oTranslator.GetText(CStr(Check_GridOn.Tag))
		If VB.Len(sText) Then Check_GridOn.Text = sText
		
		'Check_GridLinesOn
		sText = g_oTranslator.GetText(CStr(Check_GridLinesOn.Tag))
		If VB.Len(sText) Then Check_GridLinesOn.Text = sText
		
		'Label_DX
		sText = g_oTranslator.GetText(CStr(Label_DX.Tag))
		If VB.Len(sText) Then Label_DX.Text = sText
		
		'Label_DY
		sText = g_oTranslator.GetText(CStr(Label_DY.Tag))
		If VB.Len(sText) Then Label_DY.Text = sText
		
		'Label_ExportPicturePixWidth
		sText = g_oTranslator.GetText(CStr(Label_ExportPicturePixWidth.Tag))
		If VB.Len(sText) Then Label_ExportPicturePixWidth.Text = sText
		
		'Label_ExportPicturePixHeight
		sText = g_oTranslator.GetText(CStr(Label_ExportPicturePixHeight.Tag))
		If VB.Len(sText) Then Label_ExportPicturePixHeight.Text = sText
		
		'CMD_DeleteBackupFiles
		sText = g_oTranslator.GetText(CStr(CMD_DeleteBackupFiles.Tag))
		If VB.Len(sText) Then CMD_DeleteBackupFiles.Text = sText
		
		'Label_BlocksDir
		sText = g_oTranslator.GetText(CStr(Label_BlocksDir.Tag))
		If VB.Len(sText) Then Label_BlocksDir.Text = sText
		
		'Check_FileAssociate
		sText = g_oTranslator.GetText(CStr(Check_FileAssociate.Tag))
		If VB.Len(sText) Then Check_FileAssociate.Text = sText
		
		'Label_ProgramLanguage
		sText = g_oTranslator.GetText(CStr(Label_ProgramLanguage.Tag))
		If VB.Len(sText) Then Label_ProgramLanguage.Text = sText
		
		'Label_DrawingLanguage
		sText = g_oTranslator.GetText(CStr(Label_DrawingLanguage.Tag))
		If VB.Len(sText) Then Label_DrawingLanguage.Text = sText
		
		'Lab_AVXDir
		sText = g_oTranslator.GetText(CStr(Lab_AVXDir.Tag))
		If VB.Len(sText) Then Lab_AVXDir.Text = sText
		
		'Arrow Text
		sText = g_oTranslator.GetText(CStr(lblArrowSize.Tag))
		If VB.Len(sText) Then lblArrowSize.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblArrowType.Tag))
		If VB.Len(sText) Then lblArrowType.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblDecimals.Tag))
		If VB.Len(sText) Then lblDecimals.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblDefText.Tag))
		If VB.Len(sText) Then lblDefText.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblDist.Tag))
		If VB.Len(sText) Then lblDist.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblFactor.Tag))
		If VB.Len(sText) Then lblFactor.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblInExtLines.Tag))
		If VB.Len(sText) Then lblInExtLines.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblOutExtLines.Tag))
		If VB.Len(sText) Then lblOutExtLines.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkTextAbove.Tag))
		If VB.Len(sText) Then chkTextAbove.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkTextHorizontal.Tag))
		If VB.Len(sText) Then chkTextHorizontal.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkTextVerticalToLine.Tag))
		If VB.Len(sText) Then chkTextVerticalToLine.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblTextScale.Tag))
		If VB.Len(sText) Then lblTextScale.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblTextFont.Tag))
		If VB.Len(sText) Then lblTextFont.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblTickSize.Tag))
		If VB.Len(sText) Then lblTickSize.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblTickSize.Tag))
		If VB.Len(sText) Then lblTickSize.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblScale.Tag))
		If VB.Len(sText) Then lblScale.Text = sText
		
		'Print
		sText = g_oTranslator.GetText(CStr(chkPrintAllBlackOn.Tag))
		If VB.Len(sText) Then chkPrintAllBlackOn.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkPrintAllOn.Tag))
		If VB.Len(sText) Then chkPrintAllOn.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkPrintExtendsOn.Tag))
		If VB.Len(sText) Then chkPrintExtendsOn.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintFactorX.Tag))
		If VB.Len(sText) Then lblPrintFactorX.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintFactorY.Tag))
		If VB.Len(sText) Then lblPrintFactorY.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkPrintLandScapeOn.Tag))
		If VB.Len(sText) Then chkPrintLandScapeOn.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintPaperMarginXY_MM.Tag))
		If VB.Len(sText) Then lblPrintPaperMarginXY_MM.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintPaperRGBColor.Tag))
		If VB.Len(sText) Then lblPrintPaperRGBColor.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintPaperX_MM.Tag))
		If VB.Len(sText) Then lblPrintPaperX_MM.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintPaperY_MM.Tag))
		If VB.Len(sText) Then lblPrintPaperY_MM.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintUnit_MM.Tag))
		If VB.Len(sText) Then lblPrintUnit_MM.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPrintUnit_MM.Tag))
		If VB.Len(sText) Then lblPrintUnit_MM.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblPaperSize.Tag))
		If VB.Len(sText) Then lblPaperSize.Text = sText
		
		'HATCH
		sText = g_oTranslator.GetText(Frame4.Tag)
		' The frame's Tag is passed without CStr, the same late conversion as for CheckSnap.
		If VB.Len(sText) Then Frame4.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblHatchMask.Tag))
		If VB.Len(sText) Then lblHatchMask.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkHatchInside.Tag))
		If VB.Len(sText) Then chkHatchInside.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblHatchDistance.Tag))
		If VB.Len(sText) Then lblHatchDistance.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkHatchBorder.Tag))
		If VB.Len(sText) Then chkHatchBorder.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblHatchAngle.Tag))
		If VB.Len(sText) Then lblHatchAngle.Text = sText
		
		'ENVIRON (CAD)
		sText = g_oTranslator.GetText(Frame5.Tag)
		If VB.Len(sText) Then Frame5.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblSelectCursorSize.Tag))
		If VB.Len(sText) Then lblSelectCursorSize.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblCrossCircleSize.Tag))
		If VB.Len(sText) Then lblCrossCircleSize.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkMirrorStay.Tag))
		If VB.Len(sText) Then chkMirrorStay.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkScaleStay.Tag))
		If VB.Len(sText) Then chkScaleStay.Text = sText
		
		sText = g_oTranslator.GetText(CStr(chkRotateStay.Tag))
		If VB.Len(sText) Then chkRotateStay.Text = sText
		
		sText = g_oTranslator.GetText(CStr(lblCircleSectors.Tag))
		If VB.Len(sText) Then lblCircleSectors.Text = sText
		
		'SCREEN
		sText = g_oTranslator.GetText(CStr(Label_ScreenPixelWidth.Tag))
		If VB.Len(sText) Then Label_ScreenPixelWidth.Text = sText
		
		sText = g_oTranslator.GetText(CStr(Check_DisplayScreenPixelWidth.Tag))
		If VB.Len(sText) Then Check_DisplayScreenPixelWidth.Text = sText
		
		sText = g_oTranslator.GetText(CStr(Check_PrintPrinterPixelWidth.Tag))
		If VB.Len(sText) Then Check_PrintPrinterPixelWidth.Text = sText
		
		sText = g_oTranslator.GetText(CStr(Label_PrinterPixelWidth.Tag))
		If VB.Len(sText) Then Label_PrinterPixelWidth.Text = sText
		
		'TOUCH SCREEN
		sText = g_oTranslator.GetText(CStr(chkTouchScreenOn.Tag))
		If VB.Len(sText) Then chkTouchScreenOn.Text = sText
		
		'Language
		Combo_Language.Items.Clear()
		' The list order must match the Select Case below: index 0 is English, 1 Greek and 2
		' German.
		Combo_Language.Items.Add("English")
		Combo_Language.Items.Add("Greek")
		Combo_Language.Items.Add("German")
		
		' Any code other than "ENG", "GRE" or "GER", including an empty string, selects English.
		' For example, "GRE" selects index 1.
		Select Case g_Language
			Case "ENG"
				Combo_Language.SelectedIndex = 0
			Case "GRE"
				Combo_Language.SelectedIndex = 1
			Case "GER"
				Combo_Language.SelectedIndex = 2
			Case Else
				Combo_Language.SelectedIndex = 0
		End Select
		
		'Language
		Combo_DrawingLanguage.Items.Clear()
		' Each entry starts with its number, followed by a description. Nothing is selected in
		' this list here.
		Combo_DrawingLanguage.Items.Add("0 Western (Latin 1)")
		Combo_DrawingLanguage.Items.Add("1 Default")
		Combo_DrawingLanguage.Items.Add("2 Symbol")
		Combo_DrawingLanguage.Items.Add("77 Mac")
		Combo_DrawingLanguage.Items.Add("128 Japanese")
		Combo_DrawingLanguage.Items.Add("129 Hangeul")
		Combo_DrawingLanguage.Items.Add("130 Hangeul (Johab)")
		Combo_DrawingLanguage.Items.Add("134 Chinese_GB2312")
		Combo_DrawingLanguage.Items.Add("136 Chinese_BIG5")
		Combo_DrawingLanguage.Items.Add("161 Greek CP1253 Greek")
		Combo_DrawingLanguage.Items.Add("162 Turkish (Latin 5) CP1254 Tur")
		Combo_DrawingLanguage.Items.Add("163 Vietnamese CP1258 Viet")
		Combo_DrawingLanguage.Items.Add("177 Hebrew CP1255 (Hebrew)")
		Combo_DrawingLanguage.Items.Add("178 Arabic CP1256 (Arabic)")
		Combo_DrawingLanguage.Items.Add("186 Baltic CP1257 Baltic")
		Combo_DrawingLanguage.Items.Add("204 Cyrillic CP1251 Cyr")
		Combo_DrawingLanguage.Items.Add("222 Thai CP874 Thai")
		Combo_DrawingLanguage.Items.Add("238 Central (Eastern) European (Latin 2) CP1250 CE")
		Combo_DrawingLanguage.Items.Add("255 OEM/DOS ")
		
		'CMD_DeleteBackupFiles
		CMD_DeleteBackupFiles.Enabled = False
		
		' The arrow type choices are added as the strings "0" to "2". Unlike the other lists, this
		' one is not cleared first.
		cmbArrowType.Items.Add("0")
		cmbArrowType.Items.Add("1")
		cmbArrowType.Items.Add("2")
		
		' Set Properties (cCyrazo1)
		g_DimArrowSize = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMASZ)
		g_DimArrowType = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMBLK)
		g_DimDecimal = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMDEC)
		g_DimDist = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMDLI)
		g_DimFactor = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMLFAC)
		g_DimInExtLines = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMEXE)
		g_DimOutExtLines = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMEXO)
		g_DimScale = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMSCALE)
		g_DimTextAbove = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMTAD)
		g_DimTextFont = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMTXTSTY)
		g_DimTextHorizontal = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMTIH)
		g_DimTextScale = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMTXT)
		g_DimTextVerticalToLine = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMTIX)
		g_DimTickSize = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMTSZ)
		g_DimDefText = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.DIMPOST)
		g_PrintAllBlackOn = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintAllBlack)
		g_PrintAllOn = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintAll)
		g_PrintExtendsOn = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintExtends)
		g_PrintLandScapeOn = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintLandScape)
		g_PrintFactorX = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintFactorX)
		g_PrintFactorY = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintFactorY)
		g_PrintPaperMarginXY_MM = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintPaperMarginXY_MM)
		' The paper colour is read from the canvas property AVX_BackColor.
		g_PrintPaperRGBColor = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_BackColor)
		g_PrintPaperX_MM = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintPaperX_MM)
		g_PrintPaperY_MM = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintPaperY_MM)
		g_PrintUnit_MM = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PrintUnit_MM)
		g_HatchAngle = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PatDefAngle)
		g_HatchBorder = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PatBorder)
		g_HatchDistance = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PatDefDiatance)
		g_HatchInside = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PatInsideHatch)
		g_HatchMask = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_PatMask)
		g_SelectCursorSize = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_SelectLineSize)
		g_CrossCircleSize = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_CircleCursor)
		g_CircleSectors = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_CircleSectors)
		g_MirrorStay = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_MirrorStay)
		g_ScaleStay = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_ScaleStay)
		g_RotateStay = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_RotateStay)
		g_TouchScreenOn = cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.AVX_TouchScreen)
		
		' Initial values
		If g_PrintPaperX_MM = 0 And g_PrintPaperY_MM = 0 Then
			g_PrintPaperX_MM = 210
			g_PrintPaperY_MM = 297
		End If
		' These locals keep the size through pAddPaperSizes and are then written to the text boxes
		' and back to the globals.
		sngPaperSizeX = g_PrintPaperX_MM
		sngPaperSizeY = g_PrintPaperY_MM
		
		'Paper Sizes
		pAddPaperSizes()
		
		' Str adds a leading space for non-negative numbers, which Trim removes, so 210 becomes
		' "210". Str always uses "." as the decimal separator, so 210.5 becomes "210.5".
		txtPrintPaperX_MM.Text = Trim(Str(sngPaperSizeX))
		txtPrintPaperY_MM.Text = Trim(Str(sngPaperSizeY))
		
		' Writing the saved values back puts the globals at the same size as the text boxes,
		' whatever pAddPaperSizes did to them.
		g_PrintPaperX_MM = sngPaperSizeX
		g_PrintPaperY_MM = sngPaperSizeY
		
		'CMB_DimUnitFormat
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimUnitFormat")
		If sText = "" Then
			sText = "Dimension unit format"
		End If
		Label_UnitFormat.Text = sText
		
		' Clearing first keeps the entries from piling up. Items are added by index in order: 0
		' Decimal, 1 Engineering, 2 Architectural, 3 Scientific and 4 Fractional.
		CMB_DimUnitFormat.Items.Clear()
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimUnitFormat_Decimal")
		If sText = "" Then
			sText = "Decimal"
		End If
		CMB_DimUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimUnitFormat_Engineering")
		If sText = "" Then
			sText = "Engineering"
		End If
		CMB_DimUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimUnitFormat_Architectural")
		If sText = "" Then
			sText = "Architectural"
		End If
		CMB_DimUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimUnitFormat_Scientific")
		If sText = "" Then
			sText = "Scientific"
		End If
		CMB_DimUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimUnitFormat_Fractional")
		If sText = "" Then
			sText = "Fractional"
		End If
		CMB_DimUnitFormat.Items.Add(sText)
		
		'Label_DimFractionalTick
		sText = g_oTranslator.GetText("FrmGeneralOptions_DimFractionalTick")
		If sText = "" Then
			sText = "Fractional tick"
		End If
		Label_DimFractionalTick.Text = sText
		
		'Label_AngularFormat
		sText = g_oTranslator.GetText("FrmGeneralOptions_AngularFormat")
		If sText = "" Then
			sText = "Angular format"
		End If
		Label_AngularFormat.Text = sText
		
		' Cleared before filling. The index order is 0 Decimal Degrees, 1 Decimal Minutes Seconds,
		' 2 Gradians, 3 Gradians Minutes Seconds and 4 Radians.
		CMB_AngularUnitFormat.Items.Clear()
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_AngularUnitFormat_DecimalDegrees")
		If sText = "" Then
			sText = "Decimal Degrees"
		End If
		CMB_AngularUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_AngularUnitFormat_DecimalMinutesSeconds")
		If sText = "" Then
			sText = "Decimal Minutes Seconds"
		End If
		CMB_AngularUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_AngularUnitFormat_Gradians")
		If sText = "" Then
			sText = "Gradians"
		End If
		CMB_AngularUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_AngularUnitFormat_GradiansMinutesSeconds")
		If sText = "" Then
			sText = "Gradians Minutes Seconds"
		End If
		CMB_AngularUnitFormat.Items.Add(sText)
		
		sText = g_oTranslator.GetText("FrmGeneralOptions_AngularUnitFormat_Radians")
		If sText = "" Then
			sText = "Radians"
		End If
		CMB_AngularUnitFormat.Items.Add(sText)
		
		'CMB_DimFractionalTick
		CMB_DimFractionalTick.Items.Clear()
		' Nine entries, one for each power of two from 2^0 to 2^8. So the list runs "1/1", "1/2",
		' "1/4" up to "1/256".
		For j = 0 To 8
			' 2 ^ j is a Double, and Format renders a whole-number Double such as 8 as "8" without
			' a decimal part.
			CMB_DimFractionalTick.Items.Add("1/" & Microsoft.VisualBasic.Compatibility.VB6.Support.Format(2 ^ j))
		Next j
		
		' This runs only after every list is filled and the global settings are read from
		' cCyrazo1.
		Call LoadData(False)
		
		'CMD_APPLY
		CMD_APPLY.Enabled = False
		
		'Error
		On Error Resume Next
		'Cursor
		Cursor.Current = Cursors.Default
	End Sub
End Class

' Event handlers for the general options dialog: colour swatches, per-tab set-up, font, width,
' layer and style lists, the palette popup, and the dimension and print settings. LoadDataSet
' fills the lists from cCyrazo1. When the selected tab changes, the Pen, Local or Dimension tab
' copies its current values into its controls once, guarded by the m_bInitTab* flags, and keeps
' the Apply button's state as it was. User edits set CMD_APPLY.Enabled. Dimension edits also go to
' cCyrazo2 and the matching g_Dim* global, then pRedrawCyrazo2 refreshes the preview. Closing the
' form ends both Cyrazo objects and disposes the palette form.
#Region "Imports"

Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic.Compatibility.VB6
Imports System.ComponentModel
Imports Cyrazo

#End Region

Partial Friend Class FrmGeneralOptions
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Opens cColorPicker1 with the swatch's current colour, then reads the picker's Color back
	''' after ShowDialog returns. The swatch keeps the Color, while m_PromptForeColor keeps its
	''' integer OLE form from ColorTranslator.ToOle.
	''' </summary>
	Private Sub Picture_PromptForeColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_PromptForeColor.Click
		With cColorPicker1
			.Color = Picture_PromptForeColor.BackColor
			.ShowDialog()
		End With
		Picture_PromptForeColor.BackColor = cColorPicker1.Color
		' The label shows the caption and, on a new line, GetRGBString of the same OLE value that
		' is stored in m_PromptForeColor.
		Label_PromptForeColor.Text = m_ColorCaption5 & vbNewLine & GetRGBString(System.Drawing.ColorTranslator.ToOle(cColorPicker1.Color))
		m_PromptForeColor = System.Drawing.ColorTranslator.ToOle(cColorPicker1.Color)
		
		CMD_APPLY.Enabled = True
	End Sub
	
	''' <summary>
	''' Same picker round trip as the prompt colour, storing the ruler background in
	''' m_RulerBackColor with m_ColorCaption2.
	''' </summary>
	Private Sub Picture_RulerBackColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_RulerBackColor.Click
		With cColorPicker1
			.Color = Picture_RulerBackColor.BackColor
			.ShowDialog()
		End With
		Picture_RulerBackColor.BackColor = cColorPicker1.Color
		Label_RulerBackColor.Text = m_ColorCaption2 & vbNewLine & GetRGBString(System.Drawing.ColorTranslator.ToOle(cColorPicker1.Color))
		m_RulerBackColor = System.Drawing.ColorTranslator.ToOle(cColorPicker1.Color)
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	''' <summary>
	''' Same picker round trip again, for the ruler foreground, using m_RulerForeColor and
	''' m_ColorCaption3.
	''' </summary>
	Private Sub Picture_RulerForeColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_RulerForeColor.Click
		With cColorPicker1
			.Color = Picture_RulerForeColor.BackColor
			.ShowDialog()
		End With
		Picture_RulerForeColor.BackColor = cColorPicker1.Color
		Label_RulerForeColor.Text = m_ColorCaption3 & vbNewLine & GetRGBString(System.Drawing.ColorTranslator.ToOle(cColorPicker1.Color))
		m_RulerForeColor = System.Drawing.ColorTranslator.ToOle(cColorPicker1.Color)
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	''' <summary>
	''' Runs on SelectedIndexChanged, whatever its name says. It finds the first visible tab page
	''' and acts on that page's Tag string. Only the Pen, Local and Dimension tags call an init
	''' routine, so at most one init runs for each tab change.
	''' </summary>
	Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
		Dim I As Integer
		
		With TabControl1
			'Check, what tab is visible
			For I = 0 To .TabCount - 1
				' Only the first visible page is looked at: every branch, and the Exit Sub after
				' the Select, leaves the loop, even when the tag is not one of those listed.
				If .GetControl(I).Visible Then
					Select Case .GetControl(I).Tag
						Case "FrmGeneralOptions_Display" 'Nothing to init
							Exit Sub
						Case "FrmGeneralOptions_Save" 'Nothing to init
							Exit Sub
						Case "FrmGeneralOptions_Pen"
							InitTabPen()
							Exit Sub
						Case "FrmGeneralOptions_Snap"
							Exit Sub
						Case "FrmGeneralOptions_Local"
							InitTabLocal()
							Exit Sub
						Case "FrmGeneralOptions_Dimension"
							InitTabDimension()
							Exit Sub
						Case "FrmGeneralOptions_Print"
							'Nothing to init
							Exit Sub
						Case "FrmGeneralOptions_More" 'Nothing to init
							Exit Sub
					End Select
					Exit Sub
				End If
			Next 
		End With
		
	End Sub
	
	''' <summary>
	''' Copies cCyrazo1's pen settings into the Pen tab once for each form instance. Setting
	''' SelectedIndex fires the combos' SelectedIndexChanged handlers, which enable CMD_APPLY.
	''' Saving bApplyState and restoring it at the end means that opening the tab does not by itself
	''' mark the dialog as changed.
	''' </summary>
	Private Sub InitTabPen()
		If m_bInitTabPen Then Exit Sub
		m_bInitTabPen = True
		
		Dim bApplyState As Boolean
		bApplyState = CMD_APPLY.Enabled
		
		CMB_Layers.SelectedIndex = cCyrazo1.PenLayer
		LineStylesCombo.SelectedIndex = cCyrazo1.PenLineStyle
		PointStylesCombo.SelectedIndex = cCyrazo1.PenPointStyle
		
		' PenWidth starts at 1, but CMB_Width holds "1".."255" at indexes 0..254, so width 3
		' selects index 2. LoadDataSet must have filled the list before this runs.
		CMB_Width.SelectedIndex = cCyrazo1.PenWidth - 1
		' Font numbers are slots. A number not listed falls back to the first font, and an empty
		' list leaves the selection alone.
		CMB_Font.SelectedIndex = CMB_Font.FindString(Trim(Str(cCyrazo1.PenFontNumber)) & " (")
		If CMB_Font.SelectedIndex < 0 And CMB_Font.Items.Count > 0 Then CMB_Font.SelectedIndex = 0
		
		CMD_APPLY.Enabled = bApplyState
	End Sub
	
	''' <summary>
	''' Selects the drawing language once, mapping g_DrawingLanguage to a list index through
	''' SelectDrawingLanguage. The Apply button is left as it was.
	''' </summary>
	Private Sub InitTabLocal()
		Dim bApplyState As Boolean
		
		If m_bInitTabLocal Then Exit Sub
		m_bInitTabLocal = True
		
		'Save Apply state
		bApplyState = CMD_APPLY.Enabled
		
		Combo_DrawingLanguage.SelectedIndex = SelectDrawingLanguage(g_DrawingLanguage)
		
		CMD_APPLY.Enabled = bApplyState
	End Sub
	
	''' <summary>
	''' Copies the dimension settings into the Dimension tab once. The font is found by the same "N
	''' (" prefix search used for the pen font. The arrow type comes from the global g_DimArrowType
	''' rather than from cCyrazo1.
	''' </summary>
	Private Sub InitTabDimension()
		If m_bInitTabDimension Then Exit Sub
		m_bInitTabDimension = True
		
		Dim I As Short
		Dim bApplyState As Boolean
		
		'Save Apply state
		bApplyState = CMD_APPLY.Enabled
		
		CMB_Font1.SelectedIndex = CMB_Font1.FindString(Trim(Str(cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoDimFont))) & " (")
		If CMB_Font1.SelectedIndex < 0 And CMB_Font1.Items.Count > 0 Then CMB_Font1.SelectedIndex = 0
		
		' This assignment fires cmbArrowType_SelectedIndexChanged, which writes to cCyrazo2 and
		' redraws the preview. The CMB_Font1 assignment above has a similar effect. The Apply
		' state saved earlier undoes the enable these handlers cause.
		cmbArrowType.SelectedIndex = g_DimArrowType
		
		CMB_DimUnitFormat.SelectedIndex = cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoDimUnitFormat)
		' The fraction tick is stored as a power of two, and the index is its exponent: 16 = 2^4
		' selects index 4. A value that is not one of 1, 2, 4 … 256 leaves the current selection
		' unchanged.
		For I = 0 To 8
			If cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoDimFractionTick) = 2 ^ I Then
				CMB_DimFractionalTick.SelectedIndex = I
			End If
		Next I
		
		CMB_AngularUnitFormat.SelectedIndex = cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoDimAngUnitFormat)
		
		CMD_APPLY.Enabled = bApplyState
	End Sub
	''' <summary>
	''' Escape closes the form. Its key code is zeroed and marked Handled so nothing else acts on
	''' it. Any other key is converted back to its own character and passed on.
	''' </summary>
	Private Sub FrmGeneralOptions_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Escape
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Besides enabling Apply, the tooltip is set to the box's full text, so a path too long for
	''' the box can still be read.
	''' </summary>
	Private Sub TXT_AVXDir_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_AVXDir.TextChanged
		
		CMD_APPLY.Enabled = True
		ToolTip1.SetToolTip(TXT_AVXDir, TXT_AVXDir.Text)
		
	End Sub
	
	Private Sub TXT_BlocksDir_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_BlocksDir.TextChanged
		
		CMD_APPLY.Enabled = True
		ToolTip1.SetToolTip(TXT_BlocksDir, TXT_BlocksDir.Text)
		
	End Sub
	
	''' <summary>
	''' Edits in any member of the TXT_DX or TXT_DY control arrays enable Apply. The member index
	''' plays no further part.
	''' </summary>
	Private Sub TXT_DX_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_DX.TextChanged
		Dim Index As Short = TXT_DX.GetIndex(eventSender)

		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub TXT_DY_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_DY.TextChanged
		Dim Index As Short = TXT_DY.GetIndex(eventSender)

		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub TXT_ExportPicturePixHeight_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_ExportPicturePixHeight.TextChanged
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub TXT_ExportPicturePixWidth_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_ExportPicturePixWidth.TextChanged
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub TXT_PrinterPixelWidth_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_PrinterPixelWidth.TextChanged
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub TXT_ScreenPixelWidth_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_ScreenPixelWidth.TextChanged
		CMD_APPLY.Enabled = True
	End Sub
	
	''' <summary>
	''' Editing the backup folder also disables CMD_DeleteBackupFiles, as well as enabling Apply and
	''' updating the tooltip.
	''' </summary>
	Private Sub TXT_XMLBackupDir_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_XMLBackupDir.TextChanged
		
		CMD_APPLY.Enabled = True
		CMD_DeleteBackupFiles.Enabled = False
		ToolTip1.SetToolTip(TXT_XMLBackupDir, TXT_XMLBackupDir.Text)
		
	End Sub
	
	Private Sub UDMinutes_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDMinutes.Change
		' Keeps the minute count at 1 or more. Writing Value here can raise Change again, and that
		' second pass sees 1 and leaves it alone.
		If UDMinutes.Value <= 0 Then UDMinutes.Value = 1
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub CMB_Font_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Font.SelectedIndexChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub CMB_Font1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Font1.SelectedIndexChanged
		
		CMD_APPLY.Enabled = True
		
		' The item text starts with the font's slot number, e.g. "3 (Arial)" means font 3.
		g_DimTextFont = Val(CStr(CMB_Font1.SelectedItem))
		' Dimension settings are written to cCyrazo2 and redrawn at once to update the preview.
		' Print options further down go to cCyrazo1 instead.
		cCyrazo2.SetCyrazoProperty(CyrazoProp.CyrazoDimFont, g_DimTextFont)
		pRedrawCyrazo2()
		
	End Sub
	
	Private Sub CMB_Layers_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Layers.SelectedIndexChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub CMB_Objects_Click()
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub CMB_Width_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Width.SelectedIndexChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub PointStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PointStylesCombo.SelectedIndexChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	''' <summary>
	''' Fills the width, font, layer, line-style and point-style lists and the colour swatch from
	''' cCyrazo1. With bSetDefault True it also selects the current pen values. InitTabPen and
	''' InitTabDimension look up positions in these lists, so this must run first.
	''' </summary>
	Public Sub LoadDataSet(ByVal bSetDefault As Boolean)
		Dim I As Short
		
		Dim lCount As Integer
		Dim Items() As String = Nothing
		Dim Modes() As Integer = Nothing
		
		' GetFonts fills Items and Modes through ByRef and returns the count. The loop below reads
		' Items(1..lCount), so font slots start at 1.
		lCount = cCyrazo1.GetFonts(Items, Modes)
		
		CMB_Width.Items.Clear()
		For I = 1 To 255
			CMB_Width.Items.Add(Trim(Str(I)))
		Next I
		If bSetDefault = True Then
			CMB_Width.SelectedIndex = cCyrazo1.PenWidth - 1
		End If
		
		CMB_Font.Items.Clear()
		CMB_Font1.Items.Clear()
		
		Dim nFont As Integer
		For I = 1 To lCount
			' A blank first slot takes cCyrazo1.Font.Name, so slot 1 is listed with the control's
			' font instead of being skipped.
			If Trim(Items(I)) = vbNullString And I = 1 Then
				Items(I) = cCyrazo1.Font.Name
			End If
			' Blank entries are skipped; each listed font shows its slot number I.
			If Trim(Items(I)) <> vbNullString Then
				nFont = nFont + 1
				CMB_Font.Items.Add(Trim(Str(I)) & " (" & Items(I) & ")")
				CMB_Font1.Items.Add(Trim(Str(I)) & " (" & Items(I) & ")")
				
			End If
		Next I
		' If no slot had a name, each list gets one bare font name with no "N (" prefix.
		' FindString then fails and the fallback selects index 0.
		If nFont = 0 Then
			CMB_Font.Items.Add(cCyrazo1.Font.Name)
			CMB_Font1.Items.Add(cCyrazo1.Font.Name)
		End If
		
		If bSetDefault = True Then
			CMB_Font.SelectedIndex = CMB_Font.FindString(Trim(Str(cCyrazo1.PenFontNumber)) & " (")
			If CMB_Font.SelectedIndex < 0 And CMB_Font.Items.Count > 0 Then CMB_Font.SelectedIndex = 0
			CMB_Font1.SelectedIndex = CMB_Font1.FindString(Trim(Str(cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoDimFont))) & " (")
			If CMB_Font1.SelectedIndex < 0 And CMB_Font1.Items.Count > 0 Then CMB_Font1.SelectedIndex = 0
		End If
		'Init color
		PColor.Tag = Trim(Str(cCyrazo1.PenColor))
		'Get color from palette
		PColor.BackColor = cCyrazo1.GetPalColor(cCyrazo1.PenColor)
        m_BackColor = PColor.BackColor
		Lb_Colorindex.Text = m_ColorindexCaption & " " & PColor.Tag & " - " & GetRGBString(m_BackColor)
		
		' The layer list holds indexes "0".."N-1", so PenLayer is used directly as an index.
		FillLayersCombo()
		
		If bSetDefault Then CMB_Layers.SelectedIndex = cCyrazo1.PenLayer
		
		' The style image lists are built first, then loaded into the combos. The DrawItem
		' handlers below draw g_picLineStyles and g_picPointStyles by item index.
		PrepareLineStyles(cCyrazo1, False)
		
		FillPictureCombo(Me.LineStylesCombo, g_picLineStyles)
		Me.LineStylesCombo.MaxDropDownItems = 8
		
		If bSetDefault Then Me.LineStylesCombo.SelectedIndex = cCyrazo1.PenLineStyle
		
		PreparePointStyles()
		
		FillPictureCombo(Me.PointStylesCombo, g_picPointStyles)
		Me.PointStylesCombo.MaxDropDownItems = 8
		
		If bSetDefault Then Me.PointStylesCombo.SelectedIndex = cCyrazo1.PenPointStyle
		
		' These boxes are filled whatever bSetDefault is, and each assignment fires its
		' TextChanged handler, which enables Apply.
		TXT_3dElevation.Text = Trim(Str(cCyrazo1.Pen3DElevetion))
		TXT_3dHeight.Text = Trim(Str(cCyrazo1.Pen3DHeight))
		TXT_fontheight.Text = Trim(Str(cCyrazo1.PenFontScale))
		TXT_Linestylescale.Text = Trim(Str(cCyrazo1.PenLineStyleScale))
		TXT_Pointradius.Text = Trim(Str(cCyrazo1.PenPointRadius))
		
	End Sub
	
	''' <summary>
	''' Owner-drawn item: index -1 means there is no item to draw. Indexes past the image count are
	''' skipped, so extra items never index outside the image list. Only the image is drawn, with no
	''' background or focus box.
	''' </summary>
	Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
		'Be sure that drawed item is an image
		If e.Index = -1 Then
			Exit Sub
		ElseIf e.Index > g_picLineStyles.Images.Count - 1 Then 
			Exit Sub
		End If
		
		e.Graphics.DrawImage(g_picLineStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
		
	End Sub
	
	Private Sub PointStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles PointStylesCombo.DrawItem
		'Be sure that drawed item is an image
		If e.Index = -1 Then
			Exit Sub
		ElseIf e.Index > g_picPointStyles.Images.Count - 1 Then 
			Exit Sub
		End If
		
		e.Graphics.DrawImage(g_picPointStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
		
	End Sub
	
	''' <summary>
	''' Ends both Cyrazo objects used by the dialog, and disposes the palette form if one was
	''' created.
	''' </summary>
	Private Sub FrmGeneralOptions_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		
		cCyrazo1.EndCyrazo()
		cCyrazo2.EndCyrazo()
		
		If Not m_frmPal Is Nothing Then m_frmPal.Dispose()
		
	End Sub
	
	''' <summary>
	''' Lists layers by number, not by the names returned in ItemStr. A count of 0 or -1 leaves the
	''' list empty after Clear. If cCyrazo1 is Nothing, the list is left untouched.
	''' </summary>
	Private Sub FillLayersCombo()
		Dim NumLayers As Short
		Dim I As Short
		Dim ItemStr() As String = Nothing
		Dim Items() As Short = Nothing
		If (Not cCyrazo1 Is Nothing) Then
			NumLayers = cCyrazo1.GetLayers(ItemStr, Items)
			CMB_Layers.Items.Clear()
			If (NumLayers > -1) Then
				For I = 0 To NumLayers - 1
					CMB_Layers.Items.Add(CStr(I))
				Next I
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Hover preview from the palette: the swatch shows the colour under the pointer and the
	''' caption is cleared. Errors in the assignment are ignored.
	''' </summary>
	Private Sub m_frmPal_ColorOver(ByRef lClr As Integer) Handles m_frmPal.ColorOver
		On Error Resume Next
		
		PColor.BackColor = lClr
		Lb_Colorindex.Text = ""
		
	End Sub
	
	''' <summary>
	''' Records a pick: m_BackColor and the Tag index change, and the swatch already shows the
	''' colour from the hover.
	''' </summary>
	Private Sub m_frmPal_ColorPicked(ByRef lClr As Integer, ByRef iIndex As Short) Handles m_frmPal.ColorPicked
		
		m_BackColor = lClr
		Lb_Colorindex.Text = m_ColorindexCaption & " " & iIndex & " - " & GetRGBString(lClr)
		PColor.Tag = Trim(Str(iIndex))
		
	End Sub
	''' <summary>
	''' When the palette goes away, the swatch and caption are rebuilt from m_BackColor and Tag. A
	''' colour that was only hovered, never picked, reverts.
	''' </summary>
	Private Sub m_frmPal_Terminate() Handles m_frmPal.Terminate
		'Button reset
		PColor.BackColor = m_BackColor
		Lb_Colorindex.Text = m_ColorindexCaption & " " & PColor.Tag & " - " & GetRGBString(m_BackColor)
	End Sub
	''' <summary>
	''' Places the palette with its right edge at PColor's right edge, one pixel below it. For a
	''' rectangle with right 500, bottom 200 and a palette width of 180, it lands at (320, 201).
	''' Only X and Y are set, so its size is unchanged. It is shown modally between BeforeLoadForm
	''' and AfterLoadForm, and Apply is enabled even if nothing was picked.
	''' </summary>
	Private Sub PColor_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PColor.Click
		Dim IRect As RECT
		
		GetWindowRect(PColor.hwnd, IRect)
		
		m_frmPal = New frmPalette2()
		PreparePalette2(m_frmPal, cCyrazo1)
		With m_frmPal
			.SetBounds(IRect.rRight - .Width, IRect.rBottom + 1, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
		End With
		
		BeforeLoadForm()
		
		VB.Support.ShowForm(m_frmPal, VB.FormShowConstants.Modal, Me)
		AfterLoadForm()
		
		CMD_APPLY.Enabled = True
		
        m_frmPal.Dispose()
    End Sub
	
	Private Sub TXT_3dElevation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_3dElevation.TextChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub TXT_3dHeight_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_3dHeight.TextChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub TXT_fontheight_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_fontheight.TextChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	Private Sub TXT_Linestylescale_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Linestylescale.TextChanged
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub TXT_Pointradius_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Pointradius.TextChanged
		
		CMD_APPLY.Enabled = True
		
	End Sub
	
	''' <summary>
	''' Each Validating handler hands the box, its Cyrazo property and the matching global to
	''' pSetSingle or pSetInteger. eventArgs.Cancel is read and written back unchanged, so these
	''' handlers never cancel validation.
	''' </summary>
	Private Sub txtArrowSize_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtArrowSize.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtArrowSize, CyrazoProp.CyrazoDimArrowSize, g_DimArrowSize)
		eventArgs.Cancel = Cancel
	End Sub
	
	''' <summary>
	''' The default text goes to cCyrazo2 and g_DimDefText as typed, with no numeric conversion, and
	''' the preview is redrawn.
	''' </summary>
	Private Sub txtDefText_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtDefText.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		
		cCyrazo2.SetCyrazoProperty(CyrazoProp.CyrazoDimDefText, (txtDefText.Text))
		g_DimDefText = txtDefText.Text
		pRedrawCyrazo2()
		CMD_APPLY.Enabled = True
		eventArgs.Cancel = Cancel
		
	End Sub
	Private Sub txtDecimals_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtDecimals.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetInteger(txtDecimals, CyrazoProp.CyrazoDimDecimal, g_DimDecimal)
		eventArgs.Cancel = Cancel
	End Sub
	Private Sub txtDist_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtDist.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtDist, CyrazoProp.CyrazoDimDist, g_DimDist)
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtFactor_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtFactor.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtFactor, CyrazoProp.CyrazoDimFactor, g_DimFactor)
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtInExtLines_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtInExtLines.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtInExtLines, CyrazoProp.CyrazoDimInExtLines, g_DimInExtLines)
		eventArgs.Cancel = Cancel
	End Sub
	Private Sub txtOutExtLines_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtOutExtLines.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtOutExtLines, CyrazoProp.CyrazoDimOutExtLines, g_DimOutExtLines)
		eventArgs.Cancel = Cancel
	End Sub
	Private Sub txtScale_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtScale.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtScale, CyrazoProp.CyrazoDimScale, g_DimScale)
		eventArgs.Cancel = Cancel
	End Sub
	Private Sub txtTextScale_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtTextScale.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtTextScale, CyrazoProp.CyrazoDimTextScale, g_DimTextScale)
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtTickSize_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtTickSize.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		pSetSingle(txtTickSize, CyrazoProp.CyrazoDimTickSize, g_DimTickSize)
		eventArgs.Cancel = Cancel
	End Sub
	
	''' <summary>
	''' The raw CheckState value goes to cCyrazo2. CBool turns Unchecked into False, and Checked or
	''' Indeterminate into True, for the global.
	''' </summary>
	Private Sub chkTextAbove_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTextAbove.CheckStateChanged
		cCyrazo2.SetCyrazoProperty(CyrazoProp.CyrazoDimTextAbove, (chkTextAbove.CheckState))
		g_DimTextAbove = CBool(chkTextAbove.CheckState)
		pRedrawCyrazo2()
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub chkTextHorizontal_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTextHorizontal.CheckStateChanged
		cCyrazo2.SetCyrazoProperty(CyrazoProp.CyrazoDimTextHorizontal, (chkTextHorizontal.CheckState))
		g_DimTextHorizontal = CBool(chkTextHorizontal.CheckState)
		pRedrawCyrazo2()
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub chkTextVerticalToLine_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTextVerticalToLine.CheckStateChanged
		cCyrazo2.SetCyrazoProperty(CyrazoProp.CyrazoDimTextVerticalToLine, (chkTextVerticalToLine.CheckState))
		g_DimTextVerticalToLine = CBool(chkTextVerticalToLine.CheckState)
		pRedrawCyrazo2()
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub cmbArrowType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbArrowType.SelectedIndexChanged
		
		' The arrow type is the list index itself, stored both in cCyrazo2 and in g_DimArrowType.
		cCyrazo2.SetCyrazoProperty(CyrazoProp.CyrazoDimArrowType, (cmbArrowType.SelectedIndex))
		g_DimArrowType = cmbArrowType.SelectedIndex
		pRedrawCyrazo2()
		CMD_APPLY.Enabled = True
	End Sub
	
	''' <summary>
	''' Looks up the paper size enum by the displayed text in m_PaperSizes and gets its millimetre
	''' sizes from GetCyrazoPaperSize. Only UserDefined lets the user type sizes. The looked-up
	''' sizes are then written into the boxes and passed through pSetSingle2 to the properties and
	''' globals.
	''' </summary>
	Private Sub cmbPaperSize_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbPaperSize.SelectedIndexChanged
		
		Dim PaperSize As Cyrazo.CyrazoPaperSize
		PaperSize = m_PaperSizes.Item(cmbPaperSize.Text)
        Dim PaperX, PaperY As Single
        Dim PaperKind As String = ""
        GetCyrazoPaperSize(PaperSize, PaperX, PaperY, PaperKind)

        If PaperSize = Cyrazo.CyrazoPaperSize.UserDefined Then
            txtPrintPaperX_MM.Enabled = True
            txtPrintPaperY_MM.Enabled = True
        Else
            txtPrintPaperX_MM.Enabled = False
            txtPrintPaperY_MM.Enabled = False
        End If

        txtPrintPaperX_MM.Text = PaperX
		pSetSingle2(txtPrintPaperX_MM, CyrazoProp.CyrazoPrintPaperX_MM, g_PrintPaperX_MM)
		txtPrintPaperY_MM.Text = PaperY
		pSetSingle2(txtPrintPaperY_MM, CyrazoProp.CyrazoPrintPaperY_MM, g_PrintPaperY_MM)
		
		CMD_APPLY.Enabled = True
	End Sub
	
	''' <summary>
	''' Unlike the dimension settings, the print toggles cause no preview redraw. Each one writes
	''' its CheckState and its global, then enables Apply.
	''' </summary>
	Private Sub chkPrintAllBlackOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPrintAllBlackOn.CheckStateChanged
		cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPrintAllBlackOn, (chkPrintAllBlackOn.CheckState))
		g_PrintAllBlackOn = CBool(chkPrintAllBlackOn.CheckState)
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub chkPrintAllOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPrintAllOn.CheckStateChanged
		cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPrintAllOn, (chkPrintAllOn.CheckState))
		g_PrintAllOn = CBool(chkPrintAllOn.CheckState)
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub chkPrintExtendsOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPrintExtendsOn.CheckStateChanged
		cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPrintExtendsOn, (chkPrintExtendsOn.CheckState))
		g_PrintExtendsOn = CBool(chkPrintExtendsOn.CheckState)
		CMD_APPLY.Enabled = True
	End Sub
	
	Private Sub chkPrintLandScapeOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPrintLandScapeOn.CheckStateChanged
		cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPrintLandScapeOn, (chkPrintLandScapeOn.CheckState))
		g_PrintLandScapeOn = CBool(chkPrintLandScapeOn.CheckState)
		CMD_APPLY.Enabled = True
	End Sub
End Class

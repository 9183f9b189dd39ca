' Lets the user choose search criteria for the drawing items held by m_Cyrazo, then selects the
' items that match. Each criterion is a checkbox paired with an input. Editing the input checks
' the box, and checking a box while its input is empty unchecks it again. Every change calls
' EnableCMDFind, so Find is enabled only while some criterion is checked. LoadData fills the lists
' and creates the palette form when m_Cyrazo was set before Load, and CMD_Find_Click tests every
' handle under the OR, AND or NOT operator from CMB_OP, then either replaces the selection or
' merges the matches into it before closing.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Search dialog that marks matching drawing items and either replaces the selection or adds to it.
''' The caller assigns m_Cyrazo before showing the form.
''' </summary>
Friend Class FRMFind
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Drawing whose items are listed, searched and selected; set to Nothing in FormClosed.
	''' </summary>
	Public m_Cyrazo As Cyrazo.cCyrazo
	''' <summary>
	''' Palette dialog created in LoadData; its ColorOver, ColorPicked and Terminate events drive
	''' PColor and Lb_Colorindex, and FormClosed disposes it.
	''' </summary>
	Private WithEvents m_frmPal As frmPalette2
	''' <summary>
	''' Last confirmed color value, starting as palette entry 0; Terminate puts it back into PColor
	''' after hover previews.
	''' </summary>
	Dim m_lForeColor As Integer
	''' <summary>
	''' Translated prefix for the palette index caption, set during Load before any palette event
	''' reads it; it stays empty when no translation exists.
	''' </summary>
	Private m_ColorindexCaption As String
	
	
	''' <summary>
	''' A criterion box will not stay checked while its input is empty. Setting CheckState here
	''' raises this event again, and that second pass finds the box already unchecked and changes
	''' nothing, so EnableCMDFind ends up reflecting the final state.
	''' </summary>
	Private Sub check_3delevation_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_3delevation.CheckStateChanged
		If TXT_3dElevation.Text = "" Then
			check_3delevation.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	Private Sub check_3dheight_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_3dheight.CheckStateChanged
		If TXT_3dHeight.Text = "" Then
			check_3dheight.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	''' <summary>
	''' PColor.Tag holds the picked palette index and starts as "0", so color cannot stay checked
	''' until ColorPicked stores a nonzero index; a pick of index 0 behaves like no pick at all.
	''' </summary>
	Private Sub check_Color_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_Color.CheckStateChanged
		If PColor.Tag = 0 Then
			check_Color.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	Private Sub check_Font_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_Font.CheckStateChanged
		If CMB_Font.Text = "" Then
			check_Font.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	Private Sub check_key_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_key.CheckStateChanged
		If TXT_key.Text = "" Then
			check_key.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	Private Sub check_layer_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_layer.CheckStateChanged
		If CMB_Layers.Text = "" Then
			check_layer.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	''' <summary>
	''' Line type has no empty-input guard; with nothing selected, CMD_Find_Click searches for
	''' SelectedIndex -1.
	''' </summary>
	Private Sub check_linetype_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_linetype.CheckStateChanged
		EnableCMDFind()
	End Sub
	
	Private Sub check_Object_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_Object.CheckStateChanged
		If CMB_Objects.Text = "" Then
			check_Object.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	Private Sub check_penwidth_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_penwidth.CheckStateChanged
		If CMB_Width.Text = "" Then
			check_penwidth.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	''' <summary>
	''' No empty-selection guard here either, the same as for line type.
	''' </summary>
	Private Sub check_pointtype_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_pointtype.CheckStateChanged
		EnableCMDFind()
	End Sub
	
	Private Sub check_text_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles check_text.CheckStateChanged
		If TXT_text.Text = "" Then
			check_text.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		EnableCMDFind()
	End Sub
	
	''' <summary>
	''' Choosing an entry checks the matching box, and that box's CheckStateChanged handler then
	''' updates the Find button.
	''' </summary>
	Private Sub CMB_Font_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Font.SelectedIndexChanged
		check_Font.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	Private Sub CMB_Layers_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Layers.SelectedIndexChanged
		check_layer.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	Private Sub CMB_Objects_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Objects.SelectedIndexChanged
		check_Object.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	Private Sub CMB_Width_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Width.SelectedIndexChanged
		check_penwidth.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	''' <summary>
	''' Escape closes the dialog, and zeroing KeyAscii marks the key as handled. Keys.Escape equals
	''' the character code of the Escape key, so the comparison works on KeyChar.
	''' </summary>
	Private Sub FRMFind_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Escape
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub FRMFind_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim stext As String
		
		'ucitaj prozor, strings i postavi font prozora
		Call ChangeControlsFont(Me)
		
		' Lets the form's KeyPress see Escape before the focused child control does.
		Me.KeyPreview = True
		
		' Each caption is looked up by the control's Tag; an empty result keeps the designer text.
		stext = g_oTranslator.GetText(Tag)
		If Len(stext) Then Me.Text = stext
		
		stext = g_oTranslator.GetText(check_Object.Tag)
		If Len(stext) Then check_Object.Text = stext
		
		stext = g_oTranslator.GetText(check_layer.Tag)
		If Len(stext) Then check_layer.Text = stext
		
		stext = g_oTranslator.GetText(check_Color.Tag)
		If Len(stext) Then check_Color.Text = stext
		
		stext = g_oTranslator.GetText(check_linetype.Tag)
		If Len(stext) Then check_linetype.Text = stext
		
		stext = g_oTranslator.GetText(check_pointtype.Tag)
		If Len(stext) Then check_pointtype.Text = stext
		
		stext = g_oTranslator.GetText(check_penwidth.Tag)
		If Len(stext) Then check_penwidth.Text = stext
		
		stext = g_oTranslator.GetText(check_3delevation.Tag)
		If Len(stext) Then check_3delevation.Text = stext
		
		stext = g_oTranslator.GetText(check_3dheight.Tag)
		If Len(stext) Then check_3dheight.Text = stext
		
		stext = g_oTranslator.GetText(check_text.Tag)
		If Len(stext) Then check_text.Text = stext
		
		stext = g_oTranslator.GetText(check_Font.Tag)
		If Len(stext) Then check_Font.Text = stext
		
		stext = g_oTranslator.GetText(check_key.Tag)
		If Len(stext) Then check_key.Text = stext
		
		stext = g_oTranslator.GetText(CMD_Find.Tag)
		If Len(stext) Then CMD_Find.Text = stext
		
		stext = g_oTranslator.GetText(CMD_Close.Tag)
		If Len(stext) Then CMD_Close.Text = stext
		
		stext = g_oTranslator.GetText(check_AddToSelected.Tag)
		If Len(stext) Then check_AddToSelected.Text = stext
		
		' This label's translation becomes the prefix for palette captions instead of its own
		' text, and the label itself starts blank.
		stext = g_oTranslator.GetText(Lb_Colorindex.Tag)
		If Len(stext) Then m_ColorindexCaption = stext
		
		Lb_Colorindex.Text = ""
		
		' No criterion is checked yet, so Find starts disabled; EnableCMDFind takes over from the
		' first checkbox change.
		CMD_Find.Enabled = False
		
		' The lists and the palette are filled only when m_Cyrazo was assigned before the form
		' is shown.
		If Not m_Cyrazo Is Nothing Then
			Call LoadData()
		End If
		
		On Error Resume Next
	End Sub
	
	''' <summary>
	''' Enables Find while at least one of the eleven criterion boxes is not Unchecked, since any
	''' nonzero CheckState counts as set. check_AddToSelected only changes how matches are applied,
	''' so it is not tested here.
	''' </summary>
	Private Sub EnableCMDFind()
		If check_Object.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_layer.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_Color.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_linetype.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_pointtype.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_penwidth.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_3delevation.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_3dheight.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_text.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_Font.CheckState Then
			CMD_Find.Enabled = True
		ElseIf check_key.CheckState Then
			CMD_Find.Enabled = True
		Else
			CMD_Find.Enabled = False
		End If
	End Sub
	
	''' <summary>
	''' Items are owner-drawn as images from g_picLineStyles at the item's index, so the combo's
	''' item order must match that image list. Index -1 means there is no item to draw.
	''' </summary>
	Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
		If e.Index <> -1 Then
			'draw the image if the itemindex is not -1
			e.Graphics.DrawImage(g_picLineStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
		End If
	End Sub

	''' <summary>
	''' Each item is sized to exactly one image of the list.
	''' </summary>
	Private Sub LineStylesCombo_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles LineStylesCombo.MeasureItem
		e.ItemHeight = g_picLineStyles.ImageSize.Height
		e.ItemWidth = g_picLineStyles.ImageSize.Width
	End Sub
	
	Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
		check_linetype.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	''' <summary>
	''' Uses the same drawing scheme as the line style combo, with g_picPointStyles.
	''' </summary>
	Private Sub PointStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles PointStylesCombo.DrawItem
		If e.Index <> -1 Then
			'draw the image if the itemindex is not -1
			e.Graphics.DrawImage(g_picPointStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
		End If
	End Sub

	Private Sub PointStylesCombo_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles PointStylesCombo.MeasureItem
		e.ItemHeight = g_picPointStyles.ImageSize.Height
		e.ItemWidth = g_picPointStyles.ImageSize.Width
	End Sub
	
	Private Sub PointStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PointStylesCombo.SelectedIndexChanged
		check_pointtype.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	''' <summary>
	''' Fills every list from m_Cyrazo and creates the palette form. Load calls it only when
	''' m_Cyrazo is set, so m_frmPal exists only after it runs.
	''' </summary>
	Sub LoadData()
		Dim i As Short
		Dim iCount As Integer
		Dim stext As String
		Dim oFIndex As Integer
		Dim ItemText() As String
		Dim ItemID() As Integer
		' Font names and IDs come back in arrays that are read from index 1 up to the returned
		' count.
		iCount = m_Cyrazo.GetFonts(ItemText, ItemID)
		m_frmPal = New frmPalette2()
		' Item order here fixes CMB_OP.SelectedIndex as 0 for OR, 1 for AND and 2 for NOT, and
		' CMD_Find_Click uses that index as FunctionCode. Missing translations fall back to the
		' English words.
		CMB_OP.Items.Clear()
		stext = g_oTranslator.GetText("FRMFind_OperantOr")
		If stext = "" Then stext = "OR"
		CMB_OP.Items.Add(stext)
		stext = g_oTranslator.GetText("FRMFind_OperantAnd")
		If stext = "" Then stext = "AND"
		CMB_OP.Items.Add(stext)
		stext = g_oTranslator.GetText("FRMFind_OperantNot")
		If stext = "" Then stext = "NOT"
		CMB_OP.Items.Add(stext)
		CMB_OP.SelectedIndex = 0
		CMB_Objects.Items.Clear()
		' Seven type entries whose positions 0 to 6 map to item types in the Select Case of
		' CMD_Find_Click, so both must stay in the same order. A missing translation shows the
		' bare number.
		For i = 1 To 7
			stext = g_oTranslator.GetText("FRMFind_CMD_Object" & VB.Trim(Str(i)))
			If stext = "" Then stext = VB.Trim(Str(i))
			CMB_Objects.Items.Add(stext)
		Next i
		CMB_Width.Items.Clear()
		' Each entry's text equals its position plus one, which CMD_Find_Click relies on when it
		' turns SelectedIndex into a pen width.
		For i = 1 To 255
			CMB_Width.Items.Add(VB.Trim(Str(i)))
		Next i
		CMB_Font.Items.Clear()
		For i = 1 To iCount
			' An empty first font name is shown as the drawing's current font name. Any other
			' empty slot is skipped and leaves a gap in the numbering.
			If ItemText(i) = "" And i = 1 Then ItemText(i) = m_Cyrazo.Font.Name
			If ItemText(i) <> "" Then
				' The shown number is the font's position in the arrays. With names at 1, 2 and 4,
				' the entries are numbered 1, 2 and 4.
				oFIndex = i
				CMB_Font.Items.Add(VB.Trim(Str(oFIndex)) & " (" & ItemText(i) & ")")
			End If
		Next i
		' Tag "0" marks that nothing was picked from the palette; meanwhile PColor shows palette
		' entry 0.
		PColor.Tag = "0"
		PColor.BackColor = m_Cyrazo.GetPalColor(0)
		m_lForeColor = m_Cyrazo.GetPalColor(0)
		PreparePalette2(m_frmPal, m_Cyrazo)
		FillLayersCombo()
		PrepareLineStyles(m_Cyrazo, False)
		FillPictureCombo(LineStylesCombo, g_picLineStyles)
		LineStylesCombo.MaxDropDownItems = 8
		PreparePointStyles()
		FillPictureCombo(PointStylesCombo, g_picPointStyles)
		PointStylesCombo.MaxDropDownItems = 8
	End Sub
	
	''' <summary>
	''' Entries read "index:name" with the index counting from 0, so an entry's position equals the
	''' layer number CMD_Find_Click takes from SelectedIndex. A count of 3 gives entries 0:, 1: and
	''' 2:, and a count of 0 or less leaves the list empty.
	''' </summary>
	Private Sub FillLayersCombo()
		Dim i, lLayersNumber As Short
		Dim LayerName() As String
		Dim LayerID() As Short
		
		If Not m_Cyrazo Is Nothing Then
			lLayersNumber = m_Cyrazo.GetLayers(LayerName, LayerID)
			
			CMB_Layers.Items.Clear()
			If lLayersNumber > -1 Then
				'popuni combo
				For i = 0 To lLayersNumber - 1
					CMB_Layers.Items.Add(CStr(i) & ":" & LayerName(i))
				Next 
			End If
		End If
	End Sub
	
	Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
		Me.Close()
	End Sub
	
	''' <summary>
	''' Reads the checked criteria into plain values, tests each handle under the chosen operator
	''' and flags the matches in UCaseShort, then passes the flagged handles to SelectItems and
	''' closes. When nothing matches it shows a message and leaves the dialog open.
	''' </summary>
	Private Sub CMD_Find_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Find.Click
		Dim sresult As String
		Dim AddToSelected As Boolean
		Dim lSelectListCount, lHandlesNumber, i, K As Integer
		Dim SelectList() As Integer
		Dim [Type] As Cyrazo.CyrazoItemType
		Dim lLayer, lColor, lPenwidth, iLinetype, iPointType As Short
		Dim x, y As Single
		Dim sText, sKey As String
		Dim iFontNumber, FunctionCode As Short
		Dim lhandles() As Integer
		Dim iTypes() As Cyrazo.CyrazoItemType
		Dim iLayers(), iColors(), iPenWidths(), iLineTypes() As Short
		Dim dElevations(), dThickness() As Single
		Dim vStyles(), vTexts() As Object
		Dim UCaseShort() As Short
		Dim iCount As Integer
		
		sresult = g_oTranslator.GetText("FRMFind_NotFoundMsg")
		If sresult = "" Then sresult = "Not found..."
		
		'operante za izmenu
		If check_AddToSelected.CheckState Then
			AddToSelected = True
		Else
			AddToSelected = False
		End If
		
		[Type] = 0
		' Criteria whose input became empty are unchecked again here before use, the same way the
		' checkbox handlers do it.
		If CMB_Objects.Text = "" Then check_Object.CheckState = System.Windows.Forms.CheckState.Unchecked
		If check_Object.CheckState Then
			Select Case CMB_Objects.SelectedIndex
				Case 0
					[Type] = Cyrazo.CyrazoItemType.eALine
					
				Case 1
					[Type] = Cyrazo.CyrazoItemType.ePoint
					
				Case 2
					[Type] = Cyrazo.CyrazoItemType.ePoly
					
				Case 3
					[Type] = Cyrazo.CyrazoItemType.eOval
					
				Case 4
					[Type] = Cyrazo.CyrazoItemType.eText
					
				Case 5
					[Type] = Cyrazo.CyrazoItemType.eSpline
					
				Case 6
					[Type] = Cyrazo.CyrazoItemType.eDimension
			End Select
		End If
		
		' Unused criteria are set to -1 or left at their defaults. Every test below also checks
		' the box, so these values matter only when their box is set.
		lLayer = -1
		If CMB_Layers.Text = "" Then
			check_layer.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If check_layer.CheckState Then
			' Works because a layer entry's position equals its layer number; the entry "2:name"
			' sits at position 2 and gives layer 2.
			lLayer = CMB_Layers.SelectedIndex
		End If
		lColor = -1
		If PColor.Tag = 0 Then
			check_Color.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If check_Color.CheckState Then
			lColor = Val(PColor.Tag)
		End If
		lPenwidth = -1
		If CMB_Width.Text = "" Then
			check_penwidth.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		If check_penwidth.CheckState Then
			' Entry "3" sits at position 2, so adding 1 gives pen width 3.
			lPenwidth = CMB_Width.SelectedIndex + 1
		End If
		iLinetype = -1
		If check_linetype.CheckState Then
			iLinetype = LineStylesCombo.SelectedIndex
		End If
		iPointType = -1
		If check_pointtype.CheckState Then
			iPointType = PointStylesCombo.SelectedIndex
		End If
		' x and y stay 0 when their boxes are off. Val turns unreadable text into 0, so an entry
		' such as "abc" searches for elevation 0.
		If check_3delevation.CheckState Then
			x = Val(TXT_3dElevation.Text)
		End If
		If check_3dheight.CheckState Then
			y = Val(TXT_3dHeight.Text)
		End If
		If check_text.CheckState Then
			' Trailing spaces are dropped. Text made only of spaces unchecks the criterion so that
			' it is not searched.
			sText = VB.RTrim(TXT_text.Text)
			If sText = "" Then
				check_text.CheckState = System.Windows.Forms.CheckState.Unchecked
			End If
		End If
		If check_Font.CheckState Then
			' Val reads only the leading number of an entry such as "3 (Arial)", giving 3. That is
			' the font number assigned in LoadData.
			iFontNumber = Val(CMB_Font.Text)
		End If
		If check_key.CheckState Then
			sKey = TXT_key.Text
		End If
		' 0 means OR, 1 AND and 2 NOT, following the order set in LoadData.
		FunctionCode = CMB_OP.SelectedIndex
		lHandlesNumber = m_Cyrazo.GetAllHandlesArr(lhandles)
		' A count of 0 skips all the tests, leaving iCount at 0 and leading to the not-found
		' message.
		If lHandlesNumber Then
			' Handles and attribute arrays are read from index 1 up to lHandlesNumber. UCaseShort
			' is sized to match and holds 1 for every handle picked.
			ReDim UCaseShort(lHandlesNumber)
			m_Cyrazo.GetAttributes(lhandles, iTypes, iColors, iPenWidths, iLineTypes, iLayers, dElevations, dThickness)
			m_Cyrazo.GetProperties(lhandles, iTypes, vStyles, vTexts)
			If FunctionCode = 0 Then
				' OR: the tests run in a fixed order and the first one that holds flags the item,
				' so an item is counted only once even when several criteria match. For example,
				' an item on the chosen layer that also has the chosen color is counted by the
				' layer test alone.
				For i = 1 To lHandlesNumber
					If check_Object.CheckState And iTypes(i) = [Type] Then
						'check only object
						iCount = iCount + 1
						UCaseShort(i) = 1
					Else
						If check_layer.CheckState And iLayers(i) = lLayer Then
							iCount = iCount + 1
							UCaseShort(i) = 1
							'check only layer
						ElseIf check_Color.CheckState And iColors(i) = lColor Then 
							'check color
							iCount = iCount + 1
							UCaseShort(i) = 1
						ElseIf check_penwidth.CheckState And iPenWidths(i) = lPenwidth Then 
							iCount = iCount + 1
							UCaseShort(i) = 1
						ElseIf check_linetype.CheckState And (iLineTypes(i) = iLinetype And (iTypes(i) = Cyrazo.CyrazoItemType.eALine Or iTypes(i) = Cyrazo.CyrazoItemType.ePoly Or iTypes(i) = Cyrazo.CyrazoItemType.eSpline Or iTypes(i) = Cyrazo.CyrazoItemType.eOval)) Then 
							iCount = iCount + 1
							UCaseShort(i) = 1
						ElseIf check_pointtype.CheckState And (iLineTypes(i) = iPointType And iTypes(i) = Cyrazo.CyrazoItemType.ePoint) Then 
							iCount = iCount + 1
							UCaseShort(i) = 1
						ElseIf (dElevations(i) = x And check_3delevation.CheckState) Then 
							iCount = iCount + 1
							UCaseShort(i) = 1
						ElseIf (dThickness(i) = y And check_3dheight.CheckState) Then 
							iCount = iCount + 1
							UCaseShort(i) = 1
						Else
							' Text, font and key each need one call to m_Cyrazo per item, so they
							' are tested last; Continue For stops after the first hit so the item
							' is not counted twice.
							If check_text.CheckState And iTypes(i) = Cyrazo.CyrazoItemType.eText Then
								If sText = m_Cyrazo.GetText(lhandles(i)) Then
									iCount = iCount + 1
									UCaseShort(i) = 1
									Continue For
								End If
							End If
							If check_Font.CheckState And iTypes(i) = Cyrazo.CyrazoItemType.eText Then
								If iFontNumber = m_Cyrazo.GetTextFontNumber(lhandles(i)) Then
									iCount = iCount + 1
									UCaseShort(i) = 1
									Continue For
								End If
							End If
							If check_key.CheckState Then
								If m_Cyrazo.GetHandleKey(lhandles(i)) = sKey Then
									iCount = iCount + 1
									UCaseShort(i) = 1
								End If
							End If
						End If
					End If
				Next i
			ElseIf FunctionCode = 1 Then 
				' AND: an item must pass every checked test, and any failure jumps past the flag.
				' The object test works as a gate, so when no type is checked every item goes on
				' to the other tests.
				For i = 1 To lHandlesNumber
					If check_Object.CheckState = System.Windows.Forms.CheckState.Unchecked Or iTypes(i) = [Type] Then
						'check only object
						If check_layer.CheckState Then
							'check only layer
							If iLayers(i) <> lLayer Then GoTo nextHandle
						End If
						If check_Color.CheckState Then
							'check color
							If iColors(i) <> lColor Then GoTo nextHandle
						End If
						If check_penwidth.CheckState Then
							If iPenWidths(i) <> lPenwidth Then GoTo nextHandle
						End If
						If check_linetype.CheckState Then
							If Not (iLineTypes(i) = iLinetype And (iTypes(i) = Cyrazo.CyrazoItemType.eALine Or iTypes(i) = Cyrazo.CyrazoItemType.ePoly Or iTypes(i) = Cyrazo.CyrazoItemType.eSpline Or iTypes(i) = Cyrazo.CyrazoItemType.eOval)) Then GoTo nextHandle
						End If
						If check_pointtype.CheckState Then
							If Not (iLineTypes(i) = iPointType And iTypes(i) = Cyrazo.CyrazoItemType.ePoint) Then GoTo nextHandle
						End If
						
						If check_3delevation.CheckState Then
							If dElevations(i) <> x Then GoTo nextHandle
						End If
						If check_3dheight.CheckState Then
							If dThickness(i) <> y Then GoTo nextHandle
						End If
						' Text and font tests are skipped for items that are not text. With only
						' the text criterion checked, every non-text item therefore passes.
						If check_text.CheckState And iTypes(i) = Cyrazo.CyrazoItemType.eText Then
							If sText <> m_Cyrazo.GetText(lhandles(i)) Then GoTo nextHandle
						End If
						If check_Font.CheckState And iTypes(i) = Cyrazo.CyrazoItemType.eText Then
							If iFontNumber <> m_Cyrazo.GetTextFontNumber(lhandles(i)) Then GoTo nextHandle
						End If
						If check_key.CheckState Then
							If m_Cyrazo.GetHandleKey(lhandles(i)) <> sKey Then GoTo nextHandle
						End If
						
						iCount = iCount + 1
						UCaseShort(i) = 1
					End If
nextHandle: 
				Next i
			ElseIf FunctionCode = 2 Then 
				' NOT: an item is picked only when none of the checked tests holds, and any match
				' jumps to the next handle. Because text and font tests match only text items, a
				' non-text item is never excluded by them.
				For i = 1 To lHandlesNumber
					If check_Object.CheckState And iTypes(i) = [Type] Then GoTo nexthandle2
					If check_layer.CheckState Then
						'check only layer
						If iLayers(i) = lLayer Then GoTo nexthandle2
					End If
					If check_Color.CheckState Then
						'check color
						If iColors(i) = lColor Then GoTo nexthandle2
					End If
					If check_penwidth.CheckState Then
						If iPenWidths(i) = lPenwidth Then GoTo nexthandle2
					End If
					If check_linetype.CheckState Then
						If iLineTypes(i) = iLinetype And (iTypes(i) = Cyrazo.CyrazoItemType.eALine Or iTypes(i) = Cyrazo.CyrazoItemType.ePoly Or iTypes(i) = Cyrazo.CyrazoItemType.eSpline Or iTypes(i) = Cyrazo.CyrazoItemType.eOval) Then GoTo nexthandle2
					End If
					If check_pointtype.CheckState Then
						If iLineTypes(i) = iPointType And iTypes(i) = Cyrazo.CyrazoItemType.ePoint Then GoTo nexthandle2
					End If
					If dElevations(i) = x And check_3delevation.CheckState Then GoTo nexthandle2
					If dThickness(i) = y And check_3dheight.CheckState Then GoTo nexthandle2
					If check_text.CheckState And iTypes(i) = Cyrazo.CyrazoItemType.eText Then
						If sText = m_Cyrazo.GetText(lhandles(i)) Then GoTo nexthandle2
					End If
					If check_Font.CheckState And iTypes(i) = Cyrazo.CyrazoItemType.eText Then
						If iFontNumber = m_Cyrazo.GetTextFontNumber(lhandles(i)) Then GoTo nexthandle2
					End If
					If check_key.CheckState Then
						If m_Cyrazo.GetHandleKey(lhandles(i)) = sKey Then GoTo nexthandle2
					End If
					iCount = iCount + 1
					UCaseShort(i) = 1
nexthandle2: 
				Next i
			End If
		End If
		
		' The dialog stays open here so the criteria can be changed and searched again.
		If iCount = 0 Then
			MsgBox(sresult, MsgBoxStyle.Information, Me.Text)
			Exit Sub
		End If
		
		' Merge mode keeps the current selection and appends each flagged handle that is not
		' already in it, with one ReDim Preserve per new handle. The duplicate scan starts at
		' index 1, so the list is treated as 1-based like the other arrays.
		If AddToSelected Then
			'dodaj u postojecu listu
			lSelectListCount = m_Cyrazo.GetSelectedHandlesArr(SelectList)
			For i = 1 To lHandlesNumber
				If UCaseShort(i) = 1 Then
					' Add to list
					For K = 1 To UBound(SelectList)
						If SelectList(K) = lhandles(i) Then GoTo nexthandle3
					Next K
					ReDim Preserve SelectList(UBound(SelectList) + 1)
					SelectList(UBound(SelectList)) = lhandles(i)
nexthandle3: 
				End If
			Next i
			
			m_Cyrazo.SelectItems(SelectList)
		Else
			' Replace mode builds a list of exactly iCount handles at indices 1 to iCount, in
			' drawing order, with index 0 left unused.
			ReDim SelectList(iCount)
			lSelectListCount = 0
			For i = 1 To lHandlesNumber
				If UCaseShort(i) = 1 Then
					' Add to list
					lSelectListCount = lSelectListCount + 1
					SelectList(lSelectListCount) = lhandles(i)
				End If
			Next i
			
			m_Cyrazo.SelectItems(SelectList)
		End If
		Me.Close()
	End Sub
	
	''' <summary>
	''' Drops the drawing reference and disposes the palette form when the dialog closes.
	''' </summary>
	Private Sub FRMFind_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		'remove the reference to the object variable
		If Not m_Cyrazo Is Nothing Then
			m_Cyrazo = Nothing
		End If
		If Not m_frmPal Is Nothing Then
			m_frmPal.Dispose()
		End If
	End Sub
	
	''' <summary>
	''' Hover preview: PColor shows the color under the pointer, and the index caption stays cleared
	''' until a pick or Terminate fills it again.
	''' </summary>
	Private Sub m_frmPal_ColorOver(ByRef lClr As Integer) Handles m_frmPal.ColorOver
		On Error Resume Next
		PColor.BackColor = lClr
		Lb_Colorindex.Text = ""
	End Sub
	
	''' <summary>
	''' A pick stores the color value for Terminate and the palette index in PColor.Tag, which the
	''' color criterion later reads with Val.
	''' </summary>
	Private Sub m_frmPal_ColorPicked(ByRef lClr As Integer, ByRef iIndex As Short) Handles m_frmPal.ColorPicked
		m_lForeColor = lClr
		Lb_Colorindex.Text = m_ColorindexCaption & " " & CStr(iIndex) & " - " & GetRGBString(lClr)
		PColor.Tag = iIndex
	End Sub
	
	''' <summary>
	''' Undoes any hover preview by restoring the last picked color, or palette entry 0 if nothing
	''' was picked.
	''' </summary>
	Private Sub m_frmPal_Terminate() Handles m_frmPal.Terminate
		PColor.BackColor = m_lForeColor
		Lb_Colorindex.Text = m_ColorindexCaption & " " & PColor.Tag & " - " & GetRGBString(m_lForeColor)
	End Sub
	
	''' <summary>
	''' Shows the palette modally at position 0,0 and then checks the color box. That box's own
	''' handler unchecks it again if no nonzero index was picked.
	''' </summary>
	Private Sub PColor_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PColor.Click
		m_frmPal.SetBounds(0, 0, m_frmPal.Width, m_frmPal.Height)
		BeforeLoadForm()
		m_frmPal.ShowDialog(Me)
		AfterLoadForm()
		check_Color.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	''' <summary>
	''' Typing checks the box. If the text is cleared while the box is already checked, its state
	''' does not change, so the box stays checked until Validating runs.
	''' </summary>
	Private Sub TXT_3dElevation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_3dElevation.TextChanged
		check_3delevation.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	''' <summary>
	''' Leaving the box empty unchecks the criterion. Cancel is passed back unchanged, so focus is
	''' never held here.
	''' </summary>
	Private Sub TXT_3dElevation_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_3dElevation.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		If TXT_3dElevation.Text = "" Then
			check_3delevation.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub TXT_3dHeight_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_3dHeight.TextChanged
		check_3dheight.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	Private Sub TXT_3dHeight_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_3dHeight.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		If TXT_3dHeight.Text = "" Then
			check_3dheight.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
	''' <summary>
	''' The key box has no Validating handler, so clearing it leaves the criterion checked and an
	''' empty key is searched.
	''' </summary>
	Private Sub TXT_key_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_key.TextChanged
		check_key.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	Private Sub TXT_text_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_text.TextChanged
		check_text.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
	
	''' <summary>
	''' Applies the same empty-text rule as the elevation box.
	''' </summary>
	Private Sub TXT_text_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_text.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		If TXT_text.Text = "" Then
			check_text.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
End Class

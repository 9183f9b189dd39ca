' Builds a dialog that edits the drawing pen settings of a Cyrazo object: layer, palette colour,
' line and point style, width, 3D elevation and height, font and scales. The caller sets m_Cyrazo,
' m_SetType and m_InData before showing it, and the Load handler reads them. With an empty
' m_SetType, every control is shown and OK writes every pen property back to m_Cyrazo. With a set
' type, only that row is shown, its value comes from m_InData, and OK leaves the result in
' m_OutData. LoadData snapshots the palette, fonts and line styles, and FormClosed restores them
' when the dialog closes without OK after a file was loaded.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class FrmSet
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Object whose pen properties are read by LoadData and written by OK in full mode.
	''' </summary>
	Public m_Cyrazo As Cyrazo.cCyrazo
    ''' <summary>
    ''' Set only by CMD_OK_Click just before closing; FormClosed treats False as a cancel.
    ''' </summary>
    Public m_fOk As Boolean
    ''' <summary>
    ''' Compared case-insensitively: "LAYER", "COLOR", "LINETYPE", "POINTTYPE", "PENWIDTH",
    ''' "3DELEVATION", "3DHEIGHT", "FONT" or "TEXTHEIGHT"; empty means full mode.
    ''' </summary>
    Public m_SetType As String
    ''' <summary>
    ''' Initial value for single-value mode, in that type's unit: layer or style index, palette
    ''' index, width 1-255, font slot or number.
    ''' </summary>
    Public m_InData As Object
    Public m_OutData As Object
    ''' <summary>
    ''' Set once a palette, font or line-style file has been loaded, so that a cancel restores the
    ''' snapshot taken by LoadData.
    ''' </summary>
    Public m_CanceledStyle As Boolean
    Private WithEvents m_frmPal As frmPalette2
    ''' <summary>
    ''' Colour of the last confirmed pick; m_frmPal_Terminate puts the swatch back to it after a
    ''' hover preview.
    ''' </summary>
    Private m_BackColor As Integer
	''' <summary>
	''' Translated prefix for the colour label, for example "Index 5 - " followed by the RGB string.
	''' </summary>
	Private m_ColorindexCaption As String
	''' <summary>
	''' Snapshot copies of the palette, fonts, charsets and line styles, taken in LoadData and given
	''' back to m_Cyrazo by FormClosed.
	''' </summary>
	Private k_BackRgbColors() As Integer
    Private k_sFonts() As String
    Private k_lCharset() As Integer
    Private k_LineStyles() As String
    ''' <summary>
    ''' IsChanged as it was on open; restored on cancel so that opening this dialog alone does not
    ''' mark the drawing as changed.
    ''' </summary>
    Private oldCh As Boolean

	''' <summary>
	''' Every edit handler below re-enables OK, which full mode disables once loading is done.
	''' </summary>
	Private Sub CMB_Font_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Font.SelectedIndexChanged
		CMD_OK.Enabled = True
	End Sub
	
	Private Sub CMB_Layers_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Layers.SelectedIndexChanged
		CMD_OK.Enabled = True
	End Sub
	
	Private Sub CMB_Objects_Click()
		CMD_OK.Enabled = True
	End Sub
	
	Private Sub CMB_Width_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Width.SelectedIndexChanged
		CMD_OK.Enabled = True
    End Sub

	Private Sub CMD_Layers_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Layers.Click
		pLoadFrmLayers()
	End Sub
	
	''' <summary>
	''' Opens the layer editor modally, then rebuilds the list because layers may have been added or
	''' removed. The old selection is kept only if that index still exists, e.g. index 4 is dropped
	''' when only 3 layers remain.
	''' </summary>
	Private Function pLoadFrmLayers() As Boolean
		Dim iSel As Integer = CMB_Layers.SelectedIndex
		Dim frmEl As New frmLayers
		frmEl.m_Cyrazo = m_Cyrazo
		BeforeLoadForm()
		frmEl.ShowDialog()
		AfterLoadForm()
		frmEl.Dispose()
		FillLayersCombo()
		If iSel < CMB_Layers.Items.Count Then CMB_Layers.SelectedIndex = iSel
	End Function
	
	''' <summary>
	''' KeyPreview is set in Load, so Escape closes the form from any control. This goes through
	''' FormClosed with m_fOk False, which counts as a cancel.
	''' </summary>
	Private Sub FrmSet_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Escape
				KeyAscii = 0
				Me.Close()
		End Select
		' Zeroing KeyAscii marks the key as handled so no control receives the Escape.
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub

	Private Sub FrmSet_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim l As Integer
        ' The form stays hidden while controls are translated, filled and rearranged, then is
        ' shown at the end.
        Me.Visible = False
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Call ChangeControlsFont(Me)

        KeyPreview = True
        Dim sCaption As String
        ' Each control's Tag holds a translation key; an empty translation keeps the designer
        ' text.
        sCaption = g_oTranslator.GetText(Tag)
        If Len(sCaption) Then Text = sCaption
        sCaption = g_oTranslator.GetText(Label_layer.Tag)
        If Len(sCaption) Then Label_layer.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_color.Tag)
        If Len(sCaption) Then Label_color.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_linetype.Tag)
        If Len(sCaption) Then Label_linetype.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_pointtype.Tag)
        If Len(sCaption) Then Label_pointtype.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_penwidth.Tag)
        If Len(sCaption) Then Label_penwidth.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_3delevation.Tag)
        If Len(sCaption) Then Label_3delevation.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_3dheight.Tag)
        If Len(sCaption) Then Label_3dheight.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_Font.Tag)
        If Len(sCaption) Then Label_Font.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_fontheight.Tag)
        If Len(sCaption) Then Label_fontheight.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_Linestylescale.Tag)
        If Len(sCaption) Then Label_Linestylescale.Text = sCaption
        sCaption = g_oTranslator.GetText(Label_Pointradius.Tag)
        If Len(sCaption) Then Label_Pointradius.Text = sCaption
        sCaption = g_oTranslator.GetText(CMD_OK.Tag)
        If Len(sCaption) Then CMD_OK.Text = sCaption
        sCaption = g_oTranslator.GetText(CMD_Close.Tag)
        If Len(sCaption) Then CMD_Close.Text = sCaption

        sCaption = g_oTranslator.GetText(Lb_Colorindex.Tag)
        ' The colour label's own text is built later from this prefix, so the label is cleared
        ' here.
        If Len(sCaption) Then m_ColorindexCaption = sCaption

        sCaption = g_oTranslator.GetText("FormLayers_Caption")
        If sCaption = "" Then sCaption = "Layers"
        ToolTip1.SetToolTip(CMD_Layers, sCaption)

        Lb_Colorindex.Text = ""
        ' Taken before LoadData, whose combo updates and palette setup could change the object's
        ' state.
        oldCh = m_Cyrazo.IsChanged
        If Not m_Cyrazo Is Nothing Then
            Call LoadData()
        End If
        ' Ako ima pozdaden tip definira interfejsot soodvetno
        If m_SetType <> "" Then
            ' Every row is hidden and the form shrunk; the one chosen row is then moved up to this
            ' top position, the old layer row.
            l = Label_layer.Top
            Label_layer.Visible = False
            CMB_Layers.Visible = False
            Label_color.Visible = False
            PColor.Visible = False
            Lb_Colorindex.Visible = False

            Label_linetype.Visible = False
            LineStylesCombo.Visible = False
            Label_pointtype.Visible = False
            PointStylesCombo.Visible = False
            Label_penwidth.Visible = False
            CMB_Width.Visible = False
            Label_3delevation.Visible = False
            TXT_3dElevation.Visible = False
            Label_3dheight.Visible = False
            TXT_3dHeight.Visible = False
            Label_Font.Visible = False
            CMB_Font.Visible = False
            CMD_Layers.Visible = False
            Label_fontheight.Visible = False
            TXT_fontheight.Visible = False
            Label_Linestylescale.Visible = False
            TXT_Linestylescale.Visible = False
            Label_Pointradius.Visible = False
            TXT_Pointradius.Visible = False
            CMD_LoadPal.Visible = False
            CMD_LoadLS.Visible = False
            CMD_LoadFnt.Visible = False
            CMD_OK.Anchor = Windows.Forms.AnchorStyles.Bottom
            CMD_Close.Anchor = Windows.Forms.AnchorStyles.Bottom
            Me.Height = 150
            Frame1.Height = 50
        Else
            ' Runs after LoadData because its SelectedIndex assignments fire the change handlers,
            ' which would otherwise leave OK enabled before any edit.
            CMD_OK.Enabled = False
        End If

        Select Case UCase(m_SetType)
            Case "LAYER"
                Label_layer.Visible = True
                CMB_Layers.Visible = True
                ' Layer items are added in order 0..n-1, so the list index equals the layer
                ' number.
                CMB_Layers.SelectedIndex = m_InData
                CMD_Layers.Visible = True
            Case "COLOR"
                Label_color.Visible = True
                PColor.Visible = True
                Lb_Colorindex.Visible = True
                Label_color.Top = l
                PColor.Top = l
                Lb_Colorindex.Top = l
                ' m_InData is a palette index; the swatch shows its colour and the Tag keeps the
                ' index that OK reads back.
                PColor.BackColor = m_Cyrazo.GetPalColor(m_InData)
                m_BackColor = PColor.BackColor
                Lb_Colorindex.Text = m_ColorindexCaption & " " & m_InData & " - " & GetRGBString(m_BackColor)
                m_OutData = m_InData
                PColor.Tag = Compatibility.VB6.Format(m_InData)
            Case "LINETYPE"
                Label_linetype.Visible = True
                Label_linetype.Top = l
                LineStylesCombo.Visible = True
                LineStylesCombo.Top = l
                LineStylesCombo.SelectedIndex = m_InData
            Case "POINTTYPE"
                Label_pointtype.Visible = True
                Label_pointtype.Top = l
                PointStylesCombo.Visible = True
                PointStylesCombo.Top = l
                PointStylesCombo.SelectedIndex = m_InData
            Case "PENWIDTH"
                Label_penwidth.Visible = True
                Label_penwidth.Top = l
                CMB_Width.Visible = True
                CMB_Width.Top = l
                ' Width items are "1".."255", so width 3 is index 2; OK adds 1 back.
                CMB_Width.SelectedIndex = m_InData - 1
            Case "3DELEVATION"
                Label_3delevation.Visible = True
                Label_3delevation.Top = l
                TXT_3dElevation.Visible = True
                TXT_3dElevation.Top = l
                ' Str puts a leading space before positive numbers, e.g. Str(5) gives " 5", and
                ' Trim removes it.
                TXT_3dElevation.Text = Trim(Str(m_InData))
            Case "3DHEIGHT"
                Label_3dheight.Visible = True
                Label_3dheight.Top = l
                TXT_3dHeight.Visible = True
                TXT_3dHeight.Top = l
                TXT_3dHeight.Text = Trim(Str(m_InData))
            Case "FONT"
                Label_Font.Visible = True
                Label_Font.Top = l
                CMB_Font.Visible = True
                CMB_Font.Top = l
                ' Font items read "slot (name)", so slot 3 is found by the prefix "3 ("; with no
                ' match the selection becomes -1.
                CMB_Font.SelectedIndex = CMB_Font.FindString(Trim(Str(m_InData)) & " (")
            Case "TEXTHEIGHT"
                Label_fontheight.Visible = True
                Label_fontheight.Top = l
                TXT_fontheight.Visible = True
                TXT_fontheight.Top = l
                TXT_fontheight.Text = Trim(Str(m_InData))
        End Select

        ' From here, errors while showing the form are ignored.
        On Error Resume Next
        Me.Visible = True
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

	''' <summary>
	''' The combo is owner-drawn: item n shows image n of the shared line-style image list, and
	''' items beyond the image count draw nothing.
	''' </summary>
	Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
        If e.Index = -1 Then Exit Sub
        If e.Index > g_picLineStyles.Images.Count - 1 Then Exit Sub
        e.Graphics.DrawImage(g_picLineStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
    End Sub

    ''' <summary>
    ''' Every item is sized to the image list's image size, so images are not clipped.
    ''' </summary>
    Private Sub LineStylesCombo_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles LineStylesCombo.MeasureItem
        e.ItemHeight = g_picLineStyles.ImageSize.Height
        e.ItemWidth = g_picLineStyles.ImageSize.Width
    End Sub

    Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
        CMD_OK.Enabled = True
    End Sub

    ''' <summary>
    ''' Same drawing as the line-style combo, using the point-style image list.
    ''' </summary>
    Private Sub PointStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles PointStylesCombo.DrawItem
        If e.Index = -1 Then Exit Sub
        If e.Index > g_picPointStyles.Images.Count - 1 Then Exit Sub
        e.Graphics.DrawImage(g_picPointStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
    End Sub

    Private Sub PointStylesCombo_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles PointStylesCombo.MeasureItem
        e.ItemHeight = g_picPointStyles.ImageSize.Height
        e.ItemWidth = g_picPointStyles.ImageSize.Width
    End Sub

    Private Sub PointStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PointStylesCombo.SelectedIndexChanged
        CMD_OK.Enabled = True
    End Sub

    ''' <summary>
    ''' Fills every control from m_Cyrazo's current pen and keeps copies of the palette, fonts and
    ''' line styles so that a cancel after loading a file can restore them.
    ''' </summary>
    Sub LoadData()
        Dim i As Short
        Dim k As Integer
        Dim sFonts() As String
        Dim lCharset() As Integer
        m_Cyrazo.GetPalette(k_BackRgbColors)
        ' k is the number of font slots; the loop below reads them from index 1 to k.
        k = m_Cyrazo.GetFonts(sFonts, lCharset)
        k_sFonts = Compatibility.VB6.CopyArray(sFonts)
        k_lCharset = Compatibility.VB6.CopyArray(lCharset)

        m_Cyrazo.GetLineStyles(k_LineStyles)

        ' The palette form is created once per dialog, reused by each colour click and disposed in
        ' FormClosed.
        m_frmPal = New frmPalette2
        CMB_Width.Items.Clear()
        For i = 1 To 255
            CMB_Width.Items.Add(Trim(Str(i)))
        Next i

        ' The width list must be filled first, because the pen width maps to index width - 1.
        CMB_Width.SelectedIndex = m_Cyrazo.PenWidth - 1

        CMB_Font.Items.Clear()
        Dim c As Integer
        ' Only non-blank fonts are listed, numbered with their slot i and counted with c. An empty
        ' first slot shows the current Font.Name instead. If nothing is listed, a single bare-name
        ' item keeps the combo from being empty.
        For i = 1 To k
            If Trim(sFonts(i)) = "" And i = 1 Then sFonts(i) = m_Cyrazo.Font.Name
            If Trim(sFonts(i)) <> "" Then
                c = c + 1
                CMB_Font.Items.Add(Trim(Str(i)) & " (" & sFonts(i) & ")")
            End If
        Next
        If c = 0 Then
            CMB_Font.Items.Add((m_Cyrazo.Font.Name))
        End If
        ' PenFontNumber is the font's slot. If no item shows that number, the first item is selected.
        CMB_Font.SelectedIndex = CMB_Font.FindString(Trim(Str(m_Cyrazo.PenFontNumber)) & " (")
        If CMB_Font.SelectedIndex < 0 And CMB_Font.Items.Count > 0 Then CMB_Font.SelectedIndex = 0

        ' The Tag stores the palette index as text; OK reads it back with Val.
        PColor.Tag = Trim(Str(m_Cyrazo.PenColor))
        PColor.BackColor = m_Cyrazo.GetPalColor(m_Cyrazo.PenColor)
        m_BackColor = PColor.BackColor
        Lb_Colorindex.Text = m_ColorindexCaption & " " & m_Cyrazo.PenColor & " - " & GetRGBString(m_BackColor)
        PreparePalette2(m_frmPal, m_Cyrazo)
        FillLayersCombo()

        ' Layer list indices equal layer numbers, so the pen layer selects its own row.
        CMB_Layers.SelectedIndex = m_Cyrazo.PenLayer

        ' The style images are rebuilt before each picture combo is filled, since that combo draws
        ' its items from them.
        PrepareLineStyles(m_Cyrazo, False)
        FillPictureCombo(LineStylesCombo, g_picLineStyles)
        LineStylesCombo.MaxDropDownItems = 8
        LineStylesCombo.SelectedIndex = m_Cyrazo.PenLineStyle

        PreparePointStyles()
        FillPictureCombo(PointStylesCombo, g_picPointStyles)
        PointStylesCombo.MaxDropDownItems = 8
        PointStylesCombo.SelectedIndex = m_Cyrazo.PenPointStyle

        TXT_3dElevation.Text = Trim(Str(m_Cyrazo.Pen3DElevetion))
        TXT_3dHeight.Text = Trim(Str(m_Cyrazo.Pen3DHeight))
        TXT_fontheight.Text = Trim(Str(m_Cyrazo.PenFontScale))
        TXT_Linestylescale.Text = Trim(Str(m_Cyrazo.PenLineStyleScale))
        TXT_Pointradius.Text = Trim(Str(m_Cyrazo.PenPointRadius))

    End Sub

    ''' <summary>
    ''' In single-value mode only m_OutData is set. In full mode every pen property is written back
    ''' and the Properties command is issued.
    ''' </summary>
    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        Select Case UCase(m_SetType)
            Case "LAYER"
                m_OutData = CMB_Layers.SelectedIndex
            Case "COLOR"
                m_OutData = Val(PColor.Tag)
            Case "LINETYPE"
                m_OutData = LineStylesCombo.SelectedIndex
            Case "POINTTYPE"
                m_OutData = PointStylesCombo.SelectedIndex
            Case "PENWIDTH"
                m_OutData = CMB_Width.SelectedIndex + 1
            Case "3DELEVATION"
                m_OutData = Val(TXT_3dElevation.Text)
            Case "3DHEIGHT"
                m_OutData = Val(TXT_3dHeight.Text)
            Case "FONT"
                ' Val reads the leading slot number of "3 (name)" as 3. The bare-name item used
                ' when no font is listed gives 0.
                m_OutData = Val(CMB_Font.Text)
            Case "TEXTHEIGHT"
                m_OutData = Val(TXT_fontheight.Text)
            Case Else
                ' Combo indices map straight to layer, line-style and point-style numbers; width
                ' adds 1 because its list starts at 1.
                m_Cyrazo.PenLayer = CShort(CMB_Layers.SelectedIndex)
                m_Cyrazo.PenColor = Val(PColor.Tag)
                m_Cyrazo.PenWidth = CMB_Width.SelectedIndex + 1
                m_Cyrazo.PenLineStyle = LineStylesCombo.SelectedIndex
                m_Cyrazo.PenPointStyle = PointStylesCombo.SelectedIndex
                m_Cyrazo.Pen3DElevetion = Val(TXT_3dElevation.Text)
                m_Cyrazo.Pen3DHeight = Val(TXT_3dHeight.Text)
                m_Cyrazo.PenFontNumber = Val(CMB_Font.Text)
                m_Cyrazo.PenFontScale = Val(TXT_fontheight.Text)
                m_Cyrazo.PenLineStyleScale = Val(TXT_Linestylescale.Text)
                m_Cyrazo.PenPointRadius = Val(TXT_Pointradius.Text)
                m_Cyrazo.Command = Cyrazo.CyrazoCommand.avCmdProperties
        End Select
        m_fOk = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' GetLayers returns the layer count, and each item is "number:name". A count of -1 or 0 leaves
    ''' the list empty.
    ''' </summary>
    Private Sub FillLayersCombo()
        Dim i As Short
        Dim pname() As String
        Dim pVisibility() As Short
        Dim iCount As Short
        If Not m_Cyrazo Is Nothing Then
            iCount = m_Cyrazo.GetLayers(pname, pVisibility)
            CMB_Layers.Items.Clear()
            If iCount > -1 Then
                For i = 0 To iCount - 1
                    CMB_Layers.Items.Add(CStr(i) & ":" & pname(i))
                Next i
            End If
        End If
    End Sub

    Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
        Me.Close()
    End Sub

	''' <summary>
	''' Only a cancel undoes anything. Files loaded during the dialog are rolled back to the
	''' LoadData snapshot, and the change flag is restored.
	''' </summary>
	Private Sub FrmSet_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		If Not m_fOk And m_CanceledStyle Then
            m_Cyrazo.SetPalette(k_BackRgbColors)
            m_Cyrazo.SetFonts(k_sFonts, k_lCharset)
            m_Cyrazo.SetLineStyles(k_LineStyles)
		End If
        If Not m_fOk Then m_Cyrazo.IsChanged = oldCh
        If Not m_frmPal Is Nothing Then
            m_frmPal.Dispose()
        End If
    End Sub
	''' <summary>
	''' Hovering in the palette previews the colour on the swatch and blanks the label; nothing is
	''' stored until a pick.
	''' </summary>
	Private Sub m_frmPal_ColorOver(ByRef lClr As Integer) Handles m_frmPal.ColorOver
		On Error Resume Next
		PColor.BackColor = lClr
		Lb_Colorindex.Text = ""
	End Sub
	
	''' <summary>
	''' A pick updates the stored colour, the index in Tag that OK reads, and m_OutData directly, so
	''' single COLOR mode holds the result even before OK.
	''' </summary>
	Private Sub m_frmPal_ColorPicked(ByRef lClr As Integer, ByRef iIndex As Short) Handles m_frmPal.ColorPicked
		m_BackColor = lClr
		Lb_Colorindex.Text = m_ColorindexCaption & " " & iIndex & " - " & GetRGBString(lClr)
        PColor.Tag = iIndex
        m_OutData = iIndex
	End Sub
	
	''' <summary>
	''' When the palette closes, the swatch returns to m_BackColor and the label to it and the index
	''' in Tag. Only ColorPicked changes those values, so a hover that ends without a pick is undone.
	''' </summary>
	Private Sub m_frmPal_Terminate() Handles m_frmPal.Terminate
		PColor.BackColor = m_BackColor
		Lb_Colorindex.Text = m_ColorindexCaption & " " & PColor.Tag & " - " & GetRGBString(m_BackColor)
    End Sub
	
	''' <summary>
	''' Moves the palette form to the screen origin at its current size and shows it modally.
	''' Afterwards OK is enabled whether or not a colour was picked.
	''' </summary>
	Private Sub PColor_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PColor.Click
		m_frmPal.SetBounds(0, 0, m_frmPal.Width, m_frmPal.Height)
        BeforeLoadForm()
		Compatibility.VB6.ShowForm(m_frmPal, 1, Me)
        AfterLoadForm()
		CMD_OK.Enabled = True
	End Sub

	Private Sub TXT_3dElevation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_3dElevation.TextChanged
        CMD_OK.Enabled = True
    End Sub

	Private Sub TXT_3dHeight_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_3dHeight.TextChanged
        CMD_OK.Enabled = True
    End Sub

	Private Sub TXT_fontheight_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_fontheight.TextChanged
        CMD_OK.Enabled = True
    End Sub

    Private Sub TXT_Linestylescale_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Linestylescale.TextChanged
        CMD_OK.Enabled = True
    End Sub

    Private Sub TXT_Pointradius_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Pointradius.TextChanged
        CMD_OK.Enabled = True
    End Sub

    ''' <summary>
    ''' Accepts a font file only if its first line reads "CYRAZO-FONTS", ignoring case. The combo is
    ''' then rebuilt the same way as in LoadData, but its first item is selected.
    ''' </summary>
    Private Sub CMD_LoadFnt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_LoadFnt.Click
        Dim pinFileName, sStr As String
        Dim iFreeFile, i As Short
        Dim sFonts() As String
        Dim lCharset() As Integer
        Dim pout, k As Integer

        pinFileName = pOpenFile("FNT")
        ' Errors from here on are skipped. A failed read leaves sStr empty, so the header check
        ' ends the handler.
        On Error Resume Next
        If Not IsFile(pinFileName) Then Exit Sub

        iFreeFile = FreeFile()
        FileOpen(iFreeFile, pinFileName, OpenMode.Input)
        sStr = LineInput(iFreeFile)
        FileClose(iFreeFile)
        If UCase(sStr) <> "CYRAZO-FONTS" Then
            Exit Sub
        End If
        If m_Cyrazo.LoadFonts(pinFileName) Then
            CMD_OK.Enabled = True

            k = 0
            pout = m_Cyrazo.GetFonts(sFonts, lCharset)
            CMB_Font.Items.Clear()
            For i = 1 To pout
                If Trim(sFonts(i)) = "" And i = 1 Then sFonts(i) = m_Cyrazo.Font.Name
                If Trim(sFonts(i)) <> "" Then
                    k = k + 1
                    CMB_Font.Items.Add(Trim(Str(i)) & " (" & sFonts(i) & ")")
                End If
            Next
            If k = 0 Then
                CMB_Font.Items.Add((m_Cyrazo.Font.Name))
            End If
            If CMB_Font.Items.Count > 0 Then CMB_Font.SelectedIndex = 0

            ' The loaded fonts have replaced the object's fonts, so a cancel must put the snapshot
            ' back.
            m_CanceledStyle = True

        End If

    End Sub

	''' <summary>
	''' Tries the AutoCAD line-type format first and falls back to the native format; only a
	''' successful load refreshes the combo and marks the change for rollback.
	''' </summary>
	Private Sub CMD_LoadLS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_LoadLS.Click
		Dim pinFileName As String
		Dim fACADLineStyles As Boolean
        pinFileName = pOpenFile("LTP")
        On Error Resume Next
        If Not IsFile(pinFileName) Then Exit Sub

		fACADLineStyles = m_Cyrazo.LoadACADLineStyles(pinFileName)
		If Not fACADLineStyles Then
			fACADLineStyles = m_Cyrazo.LoadLineStyles(pinFileName)
		End If
		
		If fACADLineStyles Then
			' The images are rebuilt from the newly loaded styles before the combo is refilled, so
			' the owner-draw handlers show the new set.
			Call PrepareLineStyles(m_Cyrazo, True)
			FillPictureCombo(LineStylesCombo, g_picLineStyles)
			LineStylesCombo.MaxDropDownItems = 8
			If LineStylesCombo.Items.Count Then LineStylesCombo.SelectedIndex = 0
			CMD_OK.Enabled = True
			m_CanceledStyle = True
		End If

    End Sub

    ''' <summary>
    ''' Accepts a palette file only if its first line reads "CYRAZO-PAL", ignoring case. After
    ''' loading, the pen colour becomes index 0 of the new palette and the swatch, label and palette
    ''' form are refreshed.
    ''' </summary>
    Private Sub CMD_LoadPal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_LoadPal.Click
        Dim pinFileName, sStr As String
        Dim iFreeFile As Short
        On Error Resume Next
        pinFileName = pOpenFile("PAL")
        If Not IsFile(pinFileName) Then Exit Sub
        iFreeFile = FreeFile()
        FileOpen(iFreeFile, pinFileName, OpenMode.Input)
        sStr = LineInput(iFreeFile)
        FileClose(iFreeFile)
        If UCase(sStr) <> "CYRAZO-PAL" Then
            Exit Sub
        End If
        If m_Cyrazo.LoadPalette(pinFileName) Then
            ' The old index may not fit the new palette, so the pen moves to index 0.
            m_Cyrazo.PenColor = 0
            PreparePalette2(m_frmPal, m_Cyrazo)
            PColor.Tag = Trim(Str(m_Cyrazo.PenColor))
            PColor.BackColor = m_Cyrazo.GetPalColor(m_Cyrazo.PenColor)
            m_BackColor = PColor.BackColor
            Lb_Colorindex.Text = m_ColorindexCaption & " " & PColor.Tag & " - " & GetRGBString(m_BackColor)
            CMD_OK.Enabled = True
            m_CanceledStyle = True
        End If
    End Sub


    ''' <summary>
    ''' Shows the open dialog filtered to one extension, e.g. "PAL" gives the filter "PAL Files
    ''' (*.PAL)|*.PAL". The name is cleared first so no earlier choice is returned, and the callers
    ''' check the result with IsFile.
    ''' </summary>
    Private Function pOpenFile(ByRef sExt As String) As String
        ' On an error the function falls through to the label and returns no name, which the
        ' callers' IsFile check rejects.
        On Error GoTo Err_Renamed
        With CommonDialog1Open
            .FileName = ""
            .InitialDirectory = g_sOptDir
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            Dim cap As String
            cap = g_oTranslator.GetText("OPEN_FILE")
            If cap = "" Then cap = "Open File"
            .Title = cap & " " & sExt
            cap = g_oTranslator.GetText("FILES")
            If cap = "" Then cap = "Files"
            .Filter = sExt & " " & cap & " (*." & sExt & ")|*." & sExt
            .ShowDialog()
        End With
        Return CommonDialog1Open.FileName
Err_Renamed:
    End Function
End Class

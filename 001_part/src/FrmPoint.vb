''' <summary>
''' Dialog that collects a point's X, Y and Z coordinates and a point style, and hands them back
''' through public fields once it closes. The caller sets m_Cyrazo before showing it. On load the
''' captions are translated, the picture combo is filled from g_picPointStyles, and the current pen
''' point style is preselected. OK stays disabled until the user edits a coordinate or picks a
''' style. OK copies the values and sets m_fOk, while Cancel or Escape leave it False.
''' </summary>
Friend Class FrmPoint
	Inherits System.Windows.Forms.Form

	Public m_Cyrazo As Cyrazo.cCyrazo
	Public m_fOk As Boolean
	Public m_x As Single
	Public m_y As Single
	Public m_z As Single
	Public m_pStyle As Short
	Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
		'executed when user click cancel button
		m_fOk = False
		Me.Close()
	End Sub

	Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
		'Executed when user click ok button
		m_fOk = True
		' Val reads only the leading numeric text, so "12abc" gives 12 and text with no leading
		' number gives 0.
		m_x = Val(txtX1.Text)
		m_y = Val(txtY1.Text)
		m_z = Val(txtZ1.Text)
		' With an empty combo, m_pStyle keeps whatever value the caller put there.
		If PointStylesCombo.Items.Count > 0 Then
			m_pStyle = PointStylesCombo.SelectedIndex
        End If
		Me.Close()
	End Sub


	Private Sub PointStylesCombo_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles PointStylesCombo.DrawItem
        ' Index is -1 when there is no item to draw, such as an empty selection box.
        If e.Index = -1 Then Exit Sub

        ' Items beyond the image list's count are left blank instead of failing to index the
        ' images.
        If e.Index > g_picPointStyles.Images.Count - 1 Then
            Exit Sub
        End If
        e.Graphics.DrawImage(g_picPointStyles.Images.Item(e.Index), e.Bounds.Left, e.Bounds.Top)
    End Sub

	Private Sub PointStylesCombo_MeasureItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles PointStylesCombo.MeasureItem
		' Each row is sized to exactly one style image.
		e.ItemHeight = g_picPointStyles.ImageSize.Height
        e.ItemWidth = g_picPointStyles.ImageSize.Width
    End Sub

    Private Sub PointStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PointStylesCombo.SelectedIndexChanged
        CMD_OK.Enabled = True
    End Sub

	Private Sub FrmPoint_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		' The Escape character code equals Keys.Escape (27). Setting KeyAscii to 0 marks the key
		' handled so it is not passed on.
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Escape
				KeyAscii = 0
				m_fOk = False
				Me.Close()
		End Select
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub

    Private Sub FrmPoint_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any error during translation or loading is skipped, so the form still opens, possibly
        ' only partly filled.
        On Error Resume Next

        Dim buff As String
        Dim i As Integer
        Dim idx As String

        ChangeControlsFont(Me)

        ' Lets the form's KeyPress see Escape even when a text box or the combo has focus.
        Me.KeyPreview = True

        ' Tags hold translation keys; an empty translation keeps the designer text.
        buff = g_oTranslator.GetText(Me.Tag)
        If Len(buff) Then Me.Text = buff
        For i = 0 To Me.Controls.Count - 1
            idx = Me.Controls.Item(i).Tag
            If idx <> "" Then
                buff = g_oTranslator.GetText(idx)
                If Len(buff) Then Me.Controls.Item(i).Text = buff
            End If
        Next
        ' Without m_Cyrazo the style combo stays empty.
        If Not m_Cyrazo Is Nothing Then
            LoadData()
        End If
        ' Setting SelectedIndex in LoadData fires SelectedIndexChanged, which enables OK.
        ' Disabling it here afterwards makes OK wait for a real user change.
        CMD_OK.Enabled = False
    End Sub
    Private Sub LoadData()
        PreparePointStyles()

        FillPictureCombo(PointStylesCombo, g_picPointStyles)
        PointStylesCombo.MaxDropDownItems = 8

        ' The style number is used directly as the combo index, so the image order must match the
        ' style numbering.
        PointStylesCombo.SelectedIndex = m_Cyrazo.PenPointStyle
    End Sub

    Private Sub FrmPoint_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not m_Cyrazo Is Nothing Then
            m_Cyrazo = Nothing
        End If
    End Sub

    Private Sub txtX1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX1.TextChanged
        ' Any coordinate edit, even one restoring the original text, enables OK.
        CMD_OK.Enabled = True
    End Sub
    Private Sub txtX1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX1.Enter
        ' Selects the existing text on entry, so typing replaces it.
        Me.txtX1.SelectionLength = Len(txtX1.Text)
    End Sub

    Private Sub txtY1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY1.Enter
        Me.txtY1.SelectionLength = Len(txtY1.Text)
    End Sub

    Private Sub txtZ1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ1.Enter
        Me.txtZ1.SelectionLength = Len(txtZ1.Text)
    End Sub
    Private Sub txtY1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY1.TextChanged
        CMD_OK.Enabled = True
    End Sub
    Private Sub txtZ1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ1.TextChanged
        CMD_OK.Enabled = True
    End Sub
End Class

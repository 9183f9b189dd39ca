' Property panel for one ellipse. It shows a centre, a and b values, an angle, line width, style,
' colour, layer, 3D elevation and height, and a key, and it reports accepted edits as a SetEllipse
' event that carries all of those values at once. A host calls Initialize to translate captions
' and set up controls, SetHandle to tag the ellipse, then SetProps to load values and the Cyrazo
' object. Edits to text boxes, combos, up-downs, the palette dialog or a picked point update the
' matching field and end in pSetAttributes. The m_bPauseEvents flag is raised while code fills
' controls, so their change handlers do not echo those values back. The control also follows the
' width of a host panel and resets that panel's cursor when the mouse moves over its labels, text
' boxes, combos and pick button.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math

Partial Friend Class EllipseProperties
	Inherits System.Windows.Forms.UserControl

	''' <summary>
	''' The palette dialog exists only while PaletteButton1_Click runs. It is created, shown
	''' modally, disposed and cleared there.
	''' </summary>
	Private m_frmPalette As frmPalette
    ''' <summary>
    ''' Host panel passed to Initialize. Its Resize event drives this control's width, and the
    ''' MouseMove handlers reset its cursor. It is declared WithEvents so the Resize handler follows
    ''' whichever panel is assigned.
    ''' </summary>
    Private WithEvents m_oPic As System.Windows.Forms.Panel
	''' <summary>
	''' Cyrazo object supplied by SetProps. It is WithEvents so that point-selection results arrive
	''' in m_oCyrazo_SelectedPoints, and cmdPickPoint_Click needs it to be set before use.
	''' </summary>
	Private WithEvents m_oCyrazo As Cyrazo.cCyrazo

	''' <summary>
	''' Centre coordinates. SetProps rounds them to six decimals on load; typed text or a picked
	''' point later replaces them.
	''' </summary>
	Private m_xc As Single
	Private m_yc As Single
	Private m_zc As Single

	''' <summary>
	''' Like the centre, a and b are rounded to six decimals when loaded, but typed values are
	''' stored as parsed, without rounding.
	''' </summary>
	Private m_a As Single
	Private m_b As Single

	Private m_Angle As Single


	''' <summary>
	''' OLE colour shown on PaletteButton1. It is saved so that a cancelled palette dialog can
	''' restore the button.
	''' </summary>
	Private m_lColor As Integer
	''' <summary>
	''' Palette index sent in SetEllipse. SetProps consults the raw palette only when this index is
	''' above -1.
	''' </summary>
	Private m_iColor As Short
	Private m_iWidth As Short
	Private m_iStyle As Short
	Private m_iLayer As Short
	''' <summary>
	''' Value set by SetHandle and only passed back in each SetEllipse event, so the receiver can
	''' tell which ellipse to change.
	''' </summary>
	Private m_lHandle As Integer

	''' <summary>
	''' True while code itself fills controls. The change and Leave handlers return at once when it
	''' is set, so loading values raises no SetEllipse.
	''' </summary>
	Private m_bPauseEvents As Boolean

	Private m_3DElevation As Single
	Private m_3DHeight As Single
	Private m_sKey As String

	''' <summary>
	''' Tag given to SelectPoints and checked in the SelectedPoints handler. Results of other point
	''' selections made through the same Cyrazo object are therefore ignored.
	''' </summary>
	Private Const C_sSelectID As String = "Select Ellipse"
    ''' <summary>
    ''' Raised by pSetAttributes with the full current state after each accepted edit.
    ''' </summary>
    Public Event SetEllipse As SetEllipseEventHandler
	''' <summary>
	''' Raised by cmdFill with no data. The host decides what to open.
	''' </summary>
	Public Event LoadFrmFill As LoadFrmFillEventHandler

	''' <summary>
	''' Converts a fixed twip height to pixels using the VB6 ratio; at 15 twips per pixel, 8970 / 15
	''' gives 598. The Double quotient is converted to Short on return.
	''' </summary>
	Public ReadOnly Property MaxHeight() As Short
		Get
            Return 8970 / VB6.TwipsPerPixelY
		End Get
	End Property

	''' <summary>
	''' Must run before SetProps. It translates captions and sets up-down options with events
	''' paused, then clears the pause.
	''' </summary>
	Public Sub Initialize(ByRef oPic As Panel, ByRef iLineStylesCount As Short)
        Dim sCap As String


        ' Fonts are changed first, so the translated captions are drawn in the chosen face and
        ' charset.
        pChangeControlsFont()

		m_bPauseEvents = True

		m_oPic = oPic

        ' Each caption is looked up by the control's Tag. An empty translation leaves the designer
        ' text in place.
        sCap = g_oTranslator.GetText(Frame1.Tag)
        If Len(sCap) <> 0 Then Frame1.Text = sCap
        sCap = g_oTranslator.GetText(Frame2.Tag)
        If Len(sCap) <> 0 Then Frame2.Text = sCap
        sCap = g_oTranslator.GetText(Frame3.Tag)
        If Len(sCap) <> 0 Then Frame3.Text = sCap
        sCap = g_oTranslator.GetText(Frame4.Tag)
        If Len(sCap) <> 0 Then Frame4.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblAngle.Tag))
        If Len(sCap) <> 0 Then lblAngle.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblColor.Tag))
        If Len(sCap) <> 0 Then lblColor.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblWidth.Tag))
        If Len(sCap) <> 0 Then lblWidth.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblLayer.Tag))
        If Len(sCap) <> 0 Then lblLayer.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblLineStyle.Tag))
        If Len(sCap) <> 0 Then lblLineStyle.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblElevation.Tag))
        If Len(sCap) <> 0 Then lblElevation.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblHeight.Tag))
        If Len(sCap) <> 0 Then lblHeight.Text = sCap
        sCap = g_oTranslator.GetText(CStr(cmdPickPoint.Tag))
        If Len(sCap) <> 0 Then cmdPickPoint.Text = sCap
        sCap = g_oTranslator.GetText(CStr(cmdFill.Tag))
        If Len(sCap) <> 0 Then cmdFill.Text = sCap
        sCap = g_oTranslator.GetText(CStr(lblKey.Tag))
        If Len(sCap) <> 0 Then lblKey.Text = sCap


		' A width of zero is not offered. Elevation and height step in decimals rather than whole
		' units.
		UDWidth.MinValue = 1
		UDElevation.DecimalStep = True
		UDHeight.DecimalStep = True

		m_bPauseEvents = False

	End Sub

	''' <summary>
	''' Stores the value echoed in every SetEllipse event; nothing else in this control reads it.
	''' </summary>
	Public Sub SetHandle(ByRef lHandle As Integer)
		m_lHandle = lHandle
	End Sub

    ''' <summary>
    ''' Loads one ellipse into the controls. Events stay paused throughout, so filling text boxes,
    ''' combos and up-downs does not raise SetEllipse with half-loaded values. The pause is lifted
    ''' only at the end.
    ''' </summary>
    Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, _
                        ByRef xc As Single, _
                        ByRef yc As Single, _
                        ByRef zc As Single, _
                        ByRef a As Single, _
                        ByRef b As Single, _
                        ByRef angle As Single, _
                        ByRef iWidth As Short, _
                        ByRef iStyle As Short, _
                        ByRef iColor As Short, _
                        ByRef iLayer As Short, _
                        ByRef sLayerNames() As String, _
                        ByRef dElevation As Single, _
                        ByRef dHeight As Single, _
                        ByRef sKey As String)

        Dim i As Short

        m_bPauseEvents = True

        m_oCyrazo = oCyrazo

        ' Round works in Double and the result is stored back as Single. For example, 12.3456789
        ' becomes 12.345679, which keeps long float tails out of the text boxes.
        m_xc = Round(xc, 6)
        m_yc = Round(yc, 6)
        m_zc = Round(zc, 6)

        m_a = Round(a, 6)
        m_b = Round(b, 6)

        m_Angle = Round(angle, 6)

        m_iColor = iColor
        m_iWidth = iWidth
        m_iStyle = iStyle
        m_iLayer = iLayer

        m_3DElevation = dElevation
        m_3DHeight = dHeight

        m_sKey = sKey

        ' The implicit Single-to-String conversion follows the current culture. The Leave handlers
        ' cope with that by turning commas into dots before parsing.
        txtXc.Text = m_xc
        txtYc.Text = m_yc
        txtZc.Text = m_zc

        txta.Text = m_a
        txtb.Text = m_b
        txtAngle.Text = m_Angle

        txtKey.Text = m_sKey

        ' GetPalColor gives the button colour for the palette index. The check below swaps in the
        ' raw palette entry when that colour is pure white on a black background, or pure black on
        ' a white one.
        PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)

        Dim arrColors() As Integer
        ' This guard keeps an index of -1 from reaching arrColors.
        If m_iColor > -1 Then
            If (PaletteButton1.BackColor = ColorTranslator.ToOle(Color.White) And m_oCyrazo.BackColor.Equals(Color.Black)) _
            Or (PaletteButton1.BackColor = ColorTranslator.ToOle(Color.Black) And m_oCyrazo.BackColor.Equals(Color.White)) Then
                m_oCyrazo.GetPalette(arrColors)
                PaletteButton1.BackColor = arrColors(m_iColor)
            End If
        End If
        ' Saved after any swap, so a cancelled palette dialog restores exactly what was shown.
        m_lColor = PaletteButton1.BackColor

        UDWidth.Value = m_iWidth
        ' The style combo is rebuilt on every load. Its item order must match g_picLineStyles,
        ' because DrawItem draws the image at the item's index.
        LineStylesCombo.Items.Clear()
        Call PrepareLineStyles(m_oCyrazo, False)

        Call FillPictureCombo(LineStylesCombo, g_picLineStyles)

        LineStylesCombo.MaxDropDownItems = 8
        ' Setting SelectedIndex while events are paused selects the style without raising
        ' SetEllipse. The step is skipped when the list is empty.
        If LineStylesCombo.Items.Count > 0 Then LineStylesCombo.SelectedIndex = m_iStyle


        LayersCombo.Items.Clear()
        ' Each layer entry reads index, colon and name, e.g. "2:Walls". Entries are added in index
        ' order, so SelectedIndex equals the layer number.
        For i = 0 To ALen(sLayerNames)
            LayersCombo.Items.Add(i & ":" & sLayerNames(i))
        Next i
        If LayersCombo.Items.Count > 0 Then LayersCombo.SelectedIndex = m_iLayer


        UDElevation.Value = m_3DElevation
        UDHeight.Value = m_3DHeight


        m_bPauseEvents = False
    End Sub

	''' <summary>
	''' Owner-drawn combo: each row shows the line-style image at the same index. An index of -1
	''' arrives when there is no item to draw, so nothing is drawn.
	''' </summary>
	Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
		If e.Index = -1 Then Exit Sub
		e.Graphics.DrawImage(g_picLineStyles.Images.Item(e.Index), e.Bounds.Left, e.Bounds.Top)
	End Sub

	''' <summary>
	''' Rows are sized to the image list, so each style picture fits its row exactly.
	''' </summary>
	Private Sub LineStylesCombo_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles LineStylesCombo.MeasureItem
		e.ItemHeight = g_picLineStyles.ImageSize.Height
		e.ItemWidth = g_picLineStyles.ImageSize.Width
	End Sub

    ''' <summary>
    ''' Skipped while the program is terminating; otherwise the host is told to open the fill form.
    ''' </summary>
    Private Sub cmdFill_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFill.Click

        If fProgramIsTerminating Then Exit Sub

        RaiseEvent LoadFrmFill(Me, Nothing)

    End Sub

	''' <summary>
	''' Button and Shift turn the mouse-button and modifier flags into small numbers by integer
	''' division. For example, MouseButtons.Left (&amp;H100000) gives 1 and Keys.Shift (&amp;H10000)
	''' gives 1. The handler then resets the host panel's cursor to the default when a panel is set.
	''' </summary>
	Private Sub cmdPickPoint_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Resets the host panel cursor in the same way as the wired MouseMove handlers.
    ''' </summary>
    Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame2_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame3_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame4_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame5_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub LayersCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayersCombo.MouseMove
		If Not m_oPic Is Nothing Then _
			m_oPic.Cursor = Cursors.Default
	End Sub

	Private Sub lblAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblAngle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default

    End Sub

	Private Sub lblColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblColor.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblElevation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblElevation.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblHeight_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblHeight.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblLayer_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLayer.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblLineStyle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLineStyle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblWidth_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblWidth.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblX2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblY2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub LineStylesCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LineStylesCombo.MouseMove
		If Not m_oPic Is Nothing Then _
			m_oPic.Cursor = Cursors.Default
	End Sub

	''' <summary>
	''' Starts an interactive pick of two points through the Cyrazo object, seeding index 1 with the
	''' current centre. The answer arrives later in m_oCyrazo_SelectedPoints under C_sSelectID. This
	''' requires SetProps to have set m_oCyrazo.
	''' </summary>
	Private Sub cmdPickPoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint.Click
        Dim lPointNum As Integer
        Dim xPick(1) As Single
        Dim yPick(1) As Single
        Dim zPick(1) As Single

        lPointNum = 2
        xPick(1) = m_xc
        yPick(1) = m_yc
        m_oCyrazo.SelectPoints(C_sSelectID, lPointNum, xPick, yPick, zPick)
	End Sub

	''' <summary>
	''' SelectedIndex is stored as the layer number, which matches the index-ordered list built in
	''' SetProps.
	''' </summary>
	Private Sub LayersCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged
		If m_bPauseEvents Then Exit Sub
		m_iLayer = LayersCombo.SelectedIndex
		pSetAttributes()
	End Sub

	''' <summary>
	''' The selected row index is the style number sent in SetEllipse, matching the image order used
	''' by DrawItem.
	''' </summary>
	Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
		If m_bPauseEvents Then Exit Sub
		m_iStyle = LineStylesCombo.SelectedIndex
		pSetAttributes()
	End Sub

	''' <summary>
	''' Reacts only to this control's selection, and only when the point count is 2. Index 2 of the
	''' returned arrays becomes the new centre, while zc stays as it was.
	''' </summary>
	Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints
		If e.SelectId = C_sSelectID Then
			If e.lPointNumber = 2 Then
				m_xc = e.x1(2)
				m_yc = e.y1(2)
				txtXc.Text = m_xc
				txtYc.Text = m_yc
				m_bPauseEvents = False
                pSetAttributes()
			End If
		End If
	End Sub

	''' <summary>
	''' Keeps the control 15 pixels narrower than the host panel. On Error Resume Next absorbs the
	''' failure when VisibleChanged calls this before any panel is assigned.
	''' </summary>
	Private Sub m_oPic_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles m_oPic.Resize
        On Error Resume Next
        Me.Width = m_oPic.Width - 15
	End Sub

	''' <summary>
	''' Opens the palette as a modal dialog on a fresh form. The dialog is handed PaletteButton1
	''' itself, and the cancel branch puts back m_lColor in case the button's colour was changed.
	''' </summary>
	Private Sub PaletteButton1_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PaletteButton1.Click

        m_frmPalette = New frmPalette

        m_frmPalette.PaletteButton1 = Me.PaletteButton1
        PreparePalette(m_frmPalette)
        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)
        BeforeLoadForm()
        m_frmPalette.ShowDialog(Me)
        AfterLoadForm()

        ' On OK, both the OLE colour and the palette index are taken and sent. On cancel, only the
        ' button colour is restored and no event is raised.
        If m_frmPalette.m_fOk Then
            m_lColor = m_frmPalette.m_ColorPickedClr
            m_iColor = m_frmPalette.m_ColorPickedIndex
            Call pSetAttributes()
        Else
            PaletteButton1.BackColor = m_lColor
        End If

        ' Disposed here because a new form is built on each click.
        m_frmPalette.Dispose()
        m_frmPalette = Nothing


    End Sub

	''' <summary>
	''' Return commits the key at once by running the Leave logic without moving focus.
	''' </summary>
	Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txtKey_Leave(txtKey, New System.EventArgs())
	End Sub

	''' <summary>
	''' Only a changed key raises SetEllipse, so tabbing through the field sends nothing.
	''' </summary>
	Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave
		If m_bPauseEvents Then Exit Sub

		If Not txtKey.Text = m_sKey Then
			m_sKey = txtKey.Text
			pSetAttributes()
		End If
	End Sub

	Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub txta_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txta.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default

    End Sub

	Private Sub txtAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtAngle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default

    End Sub

	Private Sub txtb_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtb.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub txtXc_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtXc.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txtXc_Leave(txtXc, New System.EventArgs())
	End Sub

	''' <summary>
	''' Accepts either a comma or a dot as the decimal separator: "2,5" becomes "2.5" and Val reads
	''' 2.5. Text that is still not numeric is replaced by the stored value, and an unchanged number
	''' raises no event.
	''' </summary>
	Private Sub txtXc_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtXc.Leave
		If m_bPauseEvents Then Exit Sub
		Dim d As Single
		Dim s As String = Replace(txtXc.Text, ",", ".")

		If Not IsNumeric(s) Then
			txtXc.Text = m_xc
			Exit Sub
		End If

        ' Val always reads a dot as the decimal separator, so the comma is replaced again on the
        ' raw text before parsing.
        d = Val(Replace(txtXc.Text, ",", "."))

		' The comparison happens after Val, so "3" and "3.0" count as the same value and send
		' nothing.
		If d = m_xc Then Exit Sub

		m_xc = d
		pSetAttributes()
	End Sub

	Private Sub txtXc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtXc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub txtYc_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtYc.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txtYc_Leave(txtYc, New System.EventArgs())
	End Sub

	''' <summary>
	''' Uses the same parse, restore and compare rules as txtXc_Leave, applied to m_yc.
	''' </summary>
	Private Sub txtYc_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtYc.Leave
		If m_bPauseEvents Then Exit Sub
		Dim d As Single
		Dim s As String = Replace(txtYc.Text, ",", ".")

		If Not IsNumeric(s) Then
			txtYc.Text = m_yc
			Exit Sub
		End If
        d = Val(Replace(txtYc.Text, ",", "."))

		If d = m_yc Then Exit Sub

		m_yc = d
		pSetAttributes()
	End Sub

	Private Sub txta_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txta.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txta_Leave(txta, New System.EventArgs())
	End Sub

	''' <summary>
	''' Uses the same parse, restore and compare rules as txtXc_Leave, applied to m_a.
	''' </summary>
	Private Sub txta_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txta.Leave
		If m_bPauseEvents Then Exit Sub
		Dim d As Single
		Dim s As String = Replace(txta.Text, ",", ".")

		If Not IsNumeric(s) Then
			txta.Text = m_a
			Exit Sub
		End If

        d = Val(Replace(txta.Text, ",", "."))

		If d = m_a Then Exit Sub

		m_a = d
		pSetAttributes()
	End Sub

	Private Sub txtb_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles txtb.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txtb_Leave(txtb, New EventArgs())
	End Sub

	''' <summary>
	''' Uses the same parse, restore and compare rules as txtXc_Leave, applied to m_b.
	''' </summary>
	Private Sub txtb_Leave(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtb.Leave
		If m_bPauseEvents Then Exit Sub
		Dim d As Single
		Dim s As String = Replace(txtb.Text, ",", ".")

		If Not IsNumeric(s) Then
			txtb.Text = m_b
			Exit Sub
		End If

        d = Val(Replace(txtb.Text, ",", "."))

		If d = m_b Then Exit Sub

		m_b = d
		pSetAttributes()
	End Sub


	Private Sub txtAngle_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles txtAngle.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txtAngle_Leave(txtAngle, New EventArgs())
	End Sub

	''' <summary>
	''' Uses the same parse, restore and compare rules as txtXc_Leave, applied to m_Angle.
	''' </summary>
	Private Sub txtAngle_Leave(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtAngle.Leave
		If m_bPauseEvents Then Exit Sub
		Dim d As Single
		Dim s As String = Replace(txtAngle.Text, ",", ".")

		If Not IsNumeric(s) Then
			txtAngle.Text = m_Angle
			Exit Sub
		End If

        d = Val(Replace(txtAngle.Text, ",", "."))

		If d = m_Angle Then Exit Sub

		m_Angle = d
		pSetAttributes()
	End Sub

	Private Sub txtYc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtYc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	Private Sub txtZc_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZc.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then Call txtZc_Leave(txtZc, New System.EventArgs())
	End Sub

	''' <summary>
	''' Uses the same parse, restore and compare rules as txtXc_Leave, applied to m_zc.
	''' </summary>
	Private Sub txtZc_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZc.Leave
		If m_bPauseEvents Then Exit Sub
		Dim d As Single
		Dim s As String = Replace(txtZc.Text, ",", ".")

		If Not IsNumeric(s) Then
			txtZc.Text = m_zc
			Exit Sub
		End If
        d = Val(Replace(txtZc.Text, ",", "."))

		If d = m_zc Then Exit Sub

		m_zc = d
		pSetAttributes()
	End Sub

	Private Sub txtZc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then _
            m_oPic.Cursor = Cursors.Default
    End Sub

	''' <summary>
	''' Value is turned into text, commas become dots, and Val reads it back. If Value renders as
	''' "1,5", the field still stores 1.5.
	''' </summary>
	Private Sub UDElevation_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDElevation.Change
		If m_bPauseEvents Then Exit Sub
        m_3DElevation = Val(Replace(UDElevation.Value, ",", "."))
		pSetAttributes()
	End Sub

	Private Sub UDHeight_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDHeight.Change
		If m_bPauseEvents Then Exit Sub
        m_3DHeight = Val(Replace(UDHeight.Value, ",", "."))
		pSetAttributes()
	End Sub

	Private Sub UDWidth_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDWidth.Change
		If m_bPauseEvents Then Exit Sub
        ' Passing through text and Val yields a Double, which is narrowed to Short on assignment.
        m_iWidth = Val(CStr(UDWidth.Value))
		pSetAttributes()
	End Sub


	''' <summary>
	''' Stretches each frame so its right margin equals its left one; a width of 300 with Left 8
	''' gives 284. A non-positive result is skipped, and On Error Resume Next lets resizing continue
	''' if a control rejects a value.
	''' </summary>
	Private Sub EllipseProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next

		If Me.Width - 2 * Frame1.Left > 0 Then _
			Frame1.Width = Me.Width - 2 * Frame1.Left

		If Me.Width - 2 * Frame2.Left > 0 Then _
			Frame2.Width = Me.Width - 2 * Frame2.Left

		If Me.Width - 2 * Frame3.Left > 0 Then _
			Frame3.Width = Me.Width - 2 * Frame3.Left

		If Me.Width - 2 * Frame4.Left > 0 Then _
			Frame4.Width = Me.Width - 2 * Frame4.Left

		If Me.Width - 2 * Frame5.Left > 0 Then _
			Frame5.Width = Me.Width - 2 * Frame5.Left

		' Both combos are placed 20 from Frame4's left and made 40 narrower than it, which leaves
		' equal space on each side.
		LineStylesCombo.Width = Frame4.Width - 40
		LayersCombo.Width = Frame4.Width - 40

		LineStylesCombo.Left = Frame4.Left + 20
		LayersCombo.Left = Frame4.Left + 20

		' Each up-down follows its label with a 10-pixel gap, so a longer translated caption
		' pushes it right.
		UDElevation.Left = lblElevation.Left + lblElevation.Width + 10
		UDHeight.Left = lblHeight.Left + lblHeight.Width + 10

	End Sub

	''' <summary>
	''' Drops the references to the palette form, the Cyrazo object and the host panel.
	''' </summary>
	Private Sub UserControl_Terminate()
		If Not m_frmPalette Is Nothing Then m_frmPalette = Nothing
		m_oCyrazo = Nothing
		m_oPic = Nothing
	End Sub

	''' <summary>
	''' The single exit point for edits: every handler that accepts a change ends here. Nothing is
	''' raised while the program is terminating.
	''' </summary>
	Private Sub pSetAttributes()
        If fProgramIsTerminating Then Exit Sub

		RaiseEvent SetEllipse(Me, New SetEllipseEventArgs(m_lHandle, m_xc, m_yc, m_zc, m_a, m_b, m_Angle, m_iWidth, m_iStyle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_sKey))
	End Sub

	''' <summary>
	''' Applies the program's font name, then its charset, to each control in this control's own
	''' Controls collection. On Error Resume Next skips any control whose font cannot be set.
	''' </summary>
	Private Sub pChangeControlsFont()
		On Error Resume Next

		Dim oControl As Control
		For Each oControl In Controls
			oControl.Font = VB6.FontChangeName(oControl.Font, modFunctions.GetFontName)
			oControl.Font = VB6.FontChangeGdiCharSet(oControl.Font, modFunctions.GetFontCharset)
		Next oControl

	End Sub

	''' <summary>
	''' Re-fits the width to the panel each time visibility changes.
	''' </summary>
	Private Sub EllipseProperties_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		m_oPic_Resize(sender, e)
	End Sub

    ''' <summary>
    ''' Signature of SetEllipse. Handlers receive the whole ellipse state in one
    ''' SetEllipseEventArgs.
    ''' </summary>
    Public Delegate Sub SetEllipseEventHandler(ByVal Sender As Object, ByVal e As SetEllipseEventArgs)


	''' <summary>
	''' LoadFrmFill is raised with Nothing as its EventArgs, so handlers must not read that
	''' argument.
	''' </summary>
	Public Delegate Sub LoadFrmFillEventHandler(ByVal Sender As Object, ByVal e As EventArgs)

	''' <summary>
	''' Snapshot of the ellipse state; pSetAttributes builds a new one for each event. The ProgId
	''' gives the class a name for COM registration.
	''' </summary>
	<System.Runtime.InteropServices.ProgId("SetEllipseEventArgs_NET.SetEllipseEventArgs")> Public NotInheritable Class SetEllipseEventArgs
		Inherits System.EventArgs
		Public lHandle As Integer
        Public xc As Single
        Public yc As Single
        Public zc As Single
        Public a As Single
        Public b As Single
        Public angle As Single
		Public iWidth As Short
		Public iStyle As Short
		Public iColor As Short
		Public iLayer As Short
        Public dElevation As Single
        Public dHeight As Single
		Public sKey As String
        ''' <summary>
        ''' The ByRef parameters are only read. Each value is copied into the public field of the
        ''' same name.
        ''' </summary>
        Public Sub New(ByRef lHandle As Integer, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef a As Single, ByRef b As Single, ByRef angle As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
			Me.lHandle = lHandle
            Me.xc = xc
            Me.yc = yc
            Me.zc = zc
            Me.a = a
            Me.b = b
            Me.angle = angle
			Me.iWidth = iWidth
			Me.iStyle = iStyle
			Me.iColor = iColor
			Me.iLayer = iLayer
            Me.dElevation = dElevation
            Me.dHeight = dHeight
			Me.sKey = sKey
		End Sub
	End Class
End Class

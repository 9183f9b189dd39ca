' Provides a properties panel for one drawn line: its two endpoints, width, style, colour, layer,
' 3D elevation and height, and a key. SetProps loads values into private fields and controls while
' m_bPauseEvents is set, so the change handlers stay quiet. Each later user edit updates one field
' and calls pSetAttributes, which raises SetLine with the whole state and the handle from
' SetHandle. The pick buttons ask m_oCyrazo to select a point on the drawing, and the answer comes
' back through its SelectedPoints event. m_oCyrazo is set only by SetProps, so SetProps must run
' before picking or opening the palette.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class LineProperties
	Inherits System.Windows.Forms.UserControl
	
	''' <summary>
	''' Only holds a dialog while PaletteButton1_Click runs. It is created per click and disposed
	''' and cleared before that handler returns.
	''' </summary>
	Private m_frmPalette As frmPalette ' To get back and set new colour to the palette button on this panel when palette is closed
	
	''' <summary>
	''' Declared WithEvents so that m_oCyrazo_SelectedPoints receives point picks. It is assigned
	''' only in SetProps, and it also supplies the palette colours.
	''' </summary>
	Private WithEvents m_oCyrazo As Cyrazo.cCyrazo
	''' <summary>
	''' The host panel passed to Initialize. Its Resize drives this control's width, and the many
	''' MouseMove handlers reset its cursor.
	''' </summary>
	Private WithEvents m_oPic As System.Windows.Forms.Panel
	
	''' <summary>
	''' The two endpoints are kept as separate fields and are all sent in every SetLine event.
	''' Picking changes only x and y; z changes only through txtZ1 and txtZ2.
	''' </summary>
	Private m_x1 As Single
	Private m_y1 As Single
	Private m_z1 As Single
	Private m_x2 As Single
	Private m_y2 As Single
	Private m_z2 As Single
	''' <summary>
	''' The colour value shown on PaletteButton1 at load or after an accepted palette pick. A
	''' cancelled palette dialog restores the button from this value.
	''' </summary>
	Private m_lColor As Integer
	''' <summary>
	''' Palette index of the colour. SetProps applies its black/white check only when this is 0 or
	''' more.
	''' </summary>
	Private m_iColor As Short
	Private m_iWidth As Short
	Private m_iStyle As Short
	Private m_iLayer As Short
	''' <summary>
	''' Not read by this control except to pass back in SetLineEventArgs, so the listener can tell
	''' which line the event is for.
	''' </summary>
	Private m_lHandle As Integer
	
	''' <summary>
	''' True while Initialize or SetProps fills the controls. The SelectedIndexChanged, Leave and
	''' Change handlers test it, so filling controls in code never raises SetLine.
	''' </summary>
	Private m_bPauseEvents As Boolean
	
	Private m_3DElevation As Single
	Private m_3DHeight As Single
	
	Private m_sKey As String
	
	''' <summary>
	''' Raised only from pSetAttributes, and always with every property, not just the one that
	''' changed.
	''' </summary>
	Public Event SetLine(ByVal Sender As Object, ByVal e As SetLineEventArgs)
	
	''' <summary>
	''' Tags passed to SelectPoints and compared in m_oCyrazo_SelectedPoints. They tell the two
	''' endpoints apart and let picks started elsewhere be ignored; both sides must use the same
	''' strings.
	''' </summary>
	Const C_sSelectID_1 As String = "Select Point1 Line"
	Const C_sSelectID_2 As String = "Select Point2 Line"
	
	Public ReadOnly Property MaxHeight() As Short
		Get
			' Converts 8265 twips to pixels with the VB6 twips-per-pixel factor. At 15 twips per
			' pixel this gives 8265 / 15 = 551. The result is stored in a Short.
			MaxHeight = 8265 / VB6.TwipsPerPixelY
		End Get
	End Property
	
	''' <summary>
	''' Replaces each caption with a translation looked up by the control's Tag, keeping the
	''' design-time text when the lookup returns an empty string. It then sets limits on the up-down
	''' controls. Events are paused throughout.
	''' </summary>
	Public Sub Initialize(ByRef oPic As System.Windows.Forms.Panel, ByRef iLineStylesCount As Short)
		
		m_bPauseEvents = True
        Me.pChangeControlsFont()
        Dim sTmp As String
		m_oPic = oPic
		Dim argo_Translator As cTranslator = g_oTranslator
        Dim argsText As String = Frame1.Tag
        sTmp = argo_Translator.GetText(argsText)
        ' For the three frames, the Tag is written back from the variable that was passed to
        ' GetText. For the labels and buttons below, the Tag is not written back.
        Frame1.Tag = argsText
		If VB.Len(sTmp) <> 0 Then
            Frame1.Text = sTmp
        End If
        Dim argo_Translator1 As cTranslator = g_oTranslator
        Dim argsText1 As String = Frame2.Tag
        sTmp = argo_Translator1.GetText(argsText1)
        Frame2.Tag = argsText1
		If VB.Len(sTmp) <> 0 Then
            Frame2.Text = sTmp
        End If
        Dim argo_Translator2 As cTranslator = g_oTranslator
        Dim argsText2 As String = Frame3.Tag
        sTmp = argo_Translator2.GetText(argsText2)
        Frame3.Tag = argsText2
		If VB.Len(sTmp) <> 0 Then
            Frame3.Text = sTmp
        End If
        Dim argo_Translator3 As cTranslator = g_oTranslator
        Dim argsText3 As String = CStr(Me.lblColor.Tag)
        sTmp = argo_Translator3.GetText(argsText3)
        If VB.Len(sTmp) <> 0 Then
            Me.lblColor.Text = sTmp
        End If
        Dim argo_Translator4 As cTranslator = g_oTranslator
        Dim argsText4 As String = CStr(Me.lblWidth.Tag)
        sTmp = argo_Translator4.GetText(argsText4)
        If VB.Len(sTmp) <> 0 Then Me.lblWidth.Text = sTmp
        Dim argo_Translator5 As cTranslator = g_oTranslator
        Dim argsText5 As String = CStr(Me.lblLayer.Tag)
        sTmp = argo_Translator5.GetText(argsText5)
        If VB.Len(sTmp) <> 0 Then Me.lblLayer.Text = sTmp
        Dim argo_Translator6 As cTranslator = g_oTranslator
        Dim argsText6 As String = CStr(Me.lblLineStyle.Tag)
        sTmp = argo_Translator6.GetText(argsText6)
        If VB.Len(sTmp) <> 0 Then Me.lblLineStyle.Text = sTmp
        Dim argo_Translator7 As cTranslator = g_oTranslator
        Dim argsText7 As String = CStr(Me.cmdPickPoint1.Tag)
        sTmp = argo_Translator7.GetText(argsText7)
        If VB.Len(sTmp) <> 0 Then Me.cmdPickPoint1.Text = sTmp
        Dim argo_Translator8 As cTranslator = g_oTranslator
        Dim argsText8 As String = CStr(Me.lblElevation.Tag)
        sTmp = argo_Translator8.GetText(argsText8)
        If VB.Len(sTmp) <> 0 Then Me.lblElevation.Text = sTmp
        Dim argo_Translator9 As cTranslator = g_oTranslator
        Dim argsText9 As String = CStr(Me.lblHeight.Tag)
        sTmp = argo_Translator9.GetText(argsText9)
        If VB.Len(sTmp) <> 0 Then Me.lblHeight.Text = sTmp
        Dim argo_Translator10 As cTranslator = g_oTranslator
        Dim argsText10 As String = CStr(Me.cmdPickPoint2.Tag)
        sTmp = argo_Translator10.GetText(argsText10)
        If VB.Len(sTmp) <> 0 Then Me.cmdPickPoint2.Text = sTmp
        Dim argo_Translator11 As cTranslator = g_oTranslator
        Dim argsText11 As String = CStr(Me.lblKey.Tag)
        sTmp = argo_Translator11.GetText(argsText11)
        If VB.Len(sTmp) <> 0 Then Me.lblKey.Text = sTmp
        ' A width below 1 cannot be entered. Elevation and height step in decimals, while width
        ' stays whole.
        Me.UDWidth.MinValue = 1
        Me.UDElevation.DecimalStep = True
        Me.UDHeight.DecimalStep = True
		m_bPauseEvents = False
	End Sub
	
	''' <summary>
	''' The handle is only stored. It identifies the line in every later SetLine event.
	''' </summary>
	Public Sub SetHandle(ByRef lHandle As Integer)
		m_lHandle = lHandle
	End Sub
	
    ''' <summary>
    ''' Loads a line into the panel. It stores every value first, then fills the controls, all while
    ''' events are paused. It must run before the pick buttons or the palette button are used,
    ''' because both rely on m_oCyrazo.
    ''' </summary>
    Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef sLayerNames() As String, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
        m_bPauseEvents = True
        m_oCyrazo = oCyrazo
        m_x1 = x1
        m_y1 = y1
        m_z1 = z1
        m_x2 = x2
        m_y2 = y2
        m_z2 = z2
        m_iColor = iColor
        m_iWidth = iWidth
        m_iStyle = iStyle
        m_iLayer = iLayer
        m_3DElevation = dElevation
        m_3DHeight = dHeight
        m_sKey = sKey
        txtX1.Text = CStr(m_x1)
        txtY1.Text = CStr(m_y1)
        txtZ1.Text = CStr(m_z1)
        txtX2.Text = CStr(m_x2)
        txtY2.Text = CStr(m_y2)
        txtZ2.Text = CStr(m_z2)
        txtKey.Text = m_sKey
        ' The button first gets the colour that m_oCyrazo reports for the index.
        PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)
        Dim lColor() As Integer
        If m_iColor > -1 Then
            ' If that colour is white on a black canvas, or black on a white canvas, the button
            ' takes the entry for the same index from the full palette array instead. And and Or
            ' here evaluate every operand; they do not short-circuit.
            If (PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) And m_oCyrazo.BackColor.Equals(System.Drawing.Color.Black)) Or (PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) And m_oCyrazo.BackColor.Equals(System.Drawing.Color.White)) Then
                m_oCyrazo.GetPalette(lColor)
                PaletteButton1.BackColor = lColor(m_iColor)
            End If
        End If
        ' This records the colour actually shown, so a cancelled palette dialog can put it back.
        m_lColor = PaletteButton1.BackColor
        UDWidth.Value = m_iWidth
        LineStylesCombo.Items.Clear()
        ' The style list is rebuilt from g_picLineStyles images on every load. SelectedIndex is
        ' set only when items exist, and m_iStyle must be within the item count, because ComboBox
        ' throws for an out-of-range index.
        PrepareLineStyles(m_oCyrazo, False)
        FillPictureCombo(LineStylesCombo, g_picLineStyles)
        LineStylesCombo.MaxDropDownItems = 8
        If LineStylesCombo.Items.Count > 0 Then LineStylesCombo.SelectedIndex = m_iStyle
        LayersCombo.Items.Clear()
        Dim i As Short
        ' Items are added in order starting at 0, so a combo index equals the layer number. For
        ' example, layer 2 named Walls shows as "2:Walls". ALen gives the last index included in
        ' the loop.
        For i = 0 To ALen(sLayerNames)
            LayersCombo.Items.Add(CStr(i) & ":" & sLayerNames(i))
        Next i
        ' As with the styles, m_iLayer must be a valid item index when any layers exist.
        If LayersCombo.Items.Count > 0 Then LayersCombo.SelectedIndex = m_iLayer
        UDElevation.Value = m_3DElevation
        UDHeight.Value = m_3DHeight
        ' Events resume only after every control holds the loaded values. Any control change after
        ' this point raises SetLine.
        m_bPauseEvents = False
    End Sub
	
	''' <summary>
	''' Owner-drawn style list: each item is drawn only as its image, taken from g_picLineStyles at
	''' the same index. An index of -1 means there is no item to draw, so nothing is drawn.
	''' </summary>
	Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
		If e.Index <> -1 Then
			e.Graphics.DrawImage(g_picLineStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
		End If
	End Sub
	
	Private Sub cmdPickPoint1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint1.MouseMove
		' Button and Shift map .NET flags to VB6-style numbers by integer division. For example,
		' MouseButtons.Left (&H100000) \ &H100000 = 1, Right gives 2, and Keys.Control (&H20000) \
		' &H10000 = 2. The handler's only effect is resetting the host panel's cursor.
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		' The check for Nothing covers moves that happen before Initialize has stored the panel.
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub cmdPickPoint2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub Frame2_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub Frame3_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub Frame5_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub LayersCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayersCombo.MouseMove
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblColor.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblElevation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblElevation.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblHeight_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblHeight.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblLayer_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLayer.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblLineStyle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLineStyle.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblWidth_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblWidth.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblX2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblY2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub lblZ2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub LineStylesCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LineStylesCombo.MouseMove
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' The current start point goes into index 1 of the arrays, with a count of 2. The picked point
	''' does not come back here; it arrives through the SelectedPoints event. m_oCyrazo is set
	''' only by SetProps, so SetProps must have run before this button is used.
	''' </summary>
	Private Sub cmdPickPoint1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint1.Click
		Dim lPointNumber As Integer
		lPointNumber = 2
		' Upper bound 1 gives two slots. Index 0 and every z entry stay 0, and the current
		' endpoint goes in slot 1. The picked point is read from slot 2 of the event arrays, not
		' from these arrays.
		Dim x1(1) As Single
		Dim y1(1) As Single
		Dim z1(1) As Single
		x1(1) = m_x1
		y1(1) = m_y1
		m_oCyrazo.SelectPoints(C_sSelectID_1, lPointNumber, x1, y1, z1)
	End Sub
	
	''' <summary>
	''' Same request as cmdPickPoint1_Click, but for the second endpoint and its own select ID.
	''' </summary>
	Private Sub cmdPickPoint2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint2.Click
		Dim lPointNumber As Integer
		lPointNumber = 2
		Dim x1(1) As Single
		Dim y1(1) As Single
		Dim z1(1) As Single
		x1(1) = m_x2
		y1(1) = m_y2
		m_oCyrazo.SelectPoints(C_sSelectID_2, lPointNumber, x1, y1, z1)
	End Sub
	
	Private Sub LayersCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged
		' The combo index is stored directly as the layer number, which holds because SetProps
		' adds layers in order from 0.
		If Not m_bPauseEvents Then
			m_iLayer = LayersCombo.SelectedIndex
			pSetAttributes()
		End If
	End Sub
	
	Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
		If Not m_bPauseEvents Then
			' The style index is the image index in g_picLineStyles.
			m_iStyle = LineStylesCombo.SelectedIndex
			pSetAttributes()
		End If
	End Sub
	
	''' <summary>
	''' Takes a finished pick. Only the two IDs of this panel are handled, and only when two points
	''' came back. The second point (index 2) becomes the new endpoint. Its z value is not read, and
	''' the coordinate text boxes are not rewritten here.
	''' </summary>
	Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints
		If e.SelectId = C_sSelectID_1 Then
			If e.lPointNumber = 2 Then
				m_x1 = e.x1(2)
				m_y1 = e.y1(2)
				' Clearing the pause flag here means pSetAttributes is reached even if a pick
				' arrives while SetProps is running.
				m_bPauseEvents = False
				pSetAttributes()
			End If
		End If
		If e.SelectId = C_sSelectID_2 Then
			If e.lPointNumber = 2 Then
				m_x2 = e.x1(2)
				m_y2 = e.y1(2)
				m_bPauseEvents = False
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
		' On Error Resume Next covers calls made before Initialize, when m_oPic is Nothing, such
		' as from VisibleChanged.
		On Error Resume Next
		' Keeps this control 15 pixels narrower than the host panel.
		Me.Width = m_oPic.Width - 15
	End Sub
	
	''' <summary>
	''' Opens a fresh palette dialog modally. On OK, it stores the picked colour and index and
	''' raises SetLine. On cancel, it sets the button back to m_lColor, because the dialog was given
	''' the button itself. The dialog is disposed either way.
	''' </summary>
	Private Sub PaletteButton1_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PaletteButton1.Click
		'Create the palette and set the palette button
		m_frmPalette = New frmPalette
		m_frmPalette.PaletteButton1 = PaletteButton1
		'Prepare the palette
		PreparePalette(m_frmPalette)
		'Set the location for the palette
        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)
		' BeforeLoadForm and AfterLoadForm bracket the modal display, in that order.
		BeforeLoadForm()
		m_frmPalette.ShowDialog(Me)
		AfterLoadForm()
		If m_frmPalette.m_fOk Then
			m_lColor = m_frmPalette.m_ColorPickedClr
			m_iColor = m_frmPalette.m_ColorPickedIndex
			pSetAttributes()
		Else
			PaletteButton1.BackColor = m_lColor
		End If
		m_frmPalette.Dispose()
		m_frmPalette = Nothing
	End Sub
	
	Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
		' Enter commits the key by running the Leave handler directly, so the same pause and
		' change checks apply.
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			txtKey_Leave(txtKey, New System.EventArgs())
		End If
	End Sub
	
	Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave
		' SetLine is raised only if the text differs from the stored key. An empty key is
		' accepted.
		If Not m_bPauseEvents Then
			If txtKey.Text <> m_sKey Then
				m_sKey = txtKey.Text
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub txtX1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtX1.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			' Enter commits X1 through the same path as leaving the box.
			txtX1_Leave(txtX1, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Accepts comma or dot as the decimal mark. For example, "1,5" becomes "1.5", passes
	''' IsNumeric, and Val gives 1.5. Text that fails IsNumeric is replaced by the stored value, and
	''' no event is raised. A valid value raises SetLine only if it differs from m_x1.
	''' </summary>
	Private Sub txtX1_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX1.Leave
		If Not m_bPauseEvents Then
			Dim sTmp As String
			sTmp = Replace(txtX1.Text, ",", ".")
			If Not IsNumeric(sTmp) Then
				txtX1.Text = CStr(m_x1)
				Exit Sub
			End If
			Dim iTmp As Single
			' Val always reads a dot as the decimal mark, whatever the culture, which is why
			' commas are replaced first.
			iTmp = Val(Replace(txtX1.Text, ",", "."))
			If iTmp <> m_x1 Then
				m_x1 = iTmp
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub txtX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' Enter commits Y1 through txtY1_Leave.
	''' </summary>
	Private Sub txtY1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtY1.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			txtY1_Leave(txtY1, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same parse and revert rules as txtX1_Leave, applied to the first endpoint's Y.
	''' </summary>
	Private Sub txtY1_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY1.Leave
		If Not m_bPauseEvents Then
			Dim sTmp As String
			sTmp = Replace(txtY1.Text, ",", ".")
			If Not IsNumeric(sTmp) Then
				txtY1.Text = CStr(m_y1)
				Exit Sub
			End If
			Dim iTmp As Single
			iTmp = Val(Replace(txtY1.Text, ",", "."))
			If iTmp <> m_y1 Then
				m_y1 = iTmp
				pSetAttributes()
			End If
		End If
	End Sub
	
	''' <summary>
	''' Enter commits X2 through txtX2_Leave.
	''' </summary>
	Private Sub txtX2_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtX2.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			txtX2_Leave(txtX2, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same parse and revert rules as txtX1_Leave, applied to the second endpoint's X.
	''' </summary>
	Private Sub txtX2_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX2.Leave
		If Not m_bPauseEvents Then
			Dim sTmp As String
			sTmp = Replace(txtX2.Text, ",", ".")
			If Not IsNumeric(sTmp) Then
				txtX2.Text = CStr(m_x2)
				Exit Sub
			End If
			Dim iTmp As Single
			iTmp = Val(Replace(txtX2.Text, ",", "."))
			If iTmp <> m_x2 Then
				m_x2 = iTmp
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub txtX2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub txtY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' Enter commits Y2 through txtY2_Leave.
	''' </summary>
	Private Sub txtY2_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtY2.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			txtY2_Leave(txtY2, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same parse and revert rules as txtX1_Leave, applied to the second endpoint's Y.
	''' </summary>
	Private Sub txtY2_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY2.Leave
		If Not m_bPauseEvents Then
			Dim sTmp As String
			sTmp = Replace(txtY2.Text, ",", ".")
			If Not IsNumeric(sTmp) Then
				txtY2.Text = CStr(m_y2)
				Exit Sub
			End If
			Dim iTmp As Single
			iTmp = Val(Replace(txtY2.Text, ",", "."))
			If iTmp <> m_y2 Then
				m_y2 = iTmp
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub txtY2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' Enter commits Z1 through txtZ1_Leave.
	''' </summary>
	Private Sub txtZ1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZ1.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			txtZ1_Leave(txtZ1, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same parse and revert rules as txtX1_Leave. This is the only way the first endpoint's Z
	''' changes, since picking leaves Z alone.
	''' </summary>
	Private Sub txtZ1_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ1.Leave
		If Not m_bPauseEvents Then
			Dim sTmp As String
			sTmp = Replace(txtZ1.Text, ",", ".")
			If Not IsNumeric(sTmp) Then
				txtZ1.Text = CStr(m_z1)
				Exit Sub
			End If
			Dim iTmp As Single
			iTmp = Val(Replace(txtZ1.Text, ",", "."))
			If iTmp <> m_z1 Then
				m_z1 = iTmp
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub txtZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ1.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	''' <summary>
	''' Enter commits Z2 through txtZ2_Leave.
	''' </summary>
	Private Sub txtZ2_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZ2.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If KeyCode = System.Windows.Forms.Keys.Return Then
			txtZ2_Leave(txtZ2, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Same parse and revert rules as txtX1_Leave. This is the only way the second endpoint's Z
	''' changes.
	''' </summary>
	Private Sub txtZ2_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ2.Leave
		If Not m_bPauseEvents Then
			Dim sTmp As String
			sTmp = Replace(txtZ2.Text, ",", ".")
			If Not IsNumeric(sTmp) Then
				txtZ2.Text = CStr(m_z2)
				Exit Sub
			End If
			Dim iTmp As Single
			iTmp = Val(Replace(txtZ2.Text, ",", "."))
			If iTmp <> m_z2 Then
				m_z2 = iTmp
				pSetAttributes()
			End If
		End If
	End Sub
	
	Private Sub txtZ2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ2.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub UDElevation_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDElevation.Change
		If Not m_bPauseEvents Then
			' The value turns into text in the current culture, so 2.5 may read "2,5". Replace
			' makes it "2.5", and Val gives 2.5. SetLine is raised on every change, even without a
			' comparison to the old value.
			m_3DElevation = Val(Replace(UDElevation.Value, ",", "."))
			pSetAttributes()
		End If
	End Sub
	
	Private Sub UDHeight_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDHeight.Change
		If Not m_bPauseEvents Then
			' Same culture-neutral conversion as for elevation, applied to the 3D height.
			m_3DHeight = Val(Replace(UDHeight.Value, ",", "."))
			pSetAttributes()
		End If
	End Sub
	
	Private Sub UDWidth_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDWidth.Change
		If Not m_bPauseEvents Then
			' The value passes through Val and is stored as a Short. Initialize keeps it at 1 or
			' above.
			m_iWidth = Val(UDWidth.Value)
			pSetAttributes()
		End If
	End Sub
	
	Private Sub LineProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
		' On Error Resume Next lets the remaining layout steps run if one assignment fails.
		On Error Resume Next
        ' Each frame is stretched so that its right margin equals its left offset. For example, a
        ' width of 300 with Left 8 gives a frame 284 wide. A frame is not resized when that result
        ' would not be positive.
        If Me.Width - (2 * Frame1.Left) > 0 Then
            Frame1.Width = Me.Width - (2 * Frame1.Left)
        End If
        If Me.Width - (2 * Frame2.Left) > 0 Then
            Frame2.Width = Me.Width - (2 * Frame2.Left)
        End If
        If Me.Width - (2 * Frame3.Left) > 0 Then
            Frame3.Width = Me.Width - (2 * Frame3.Left)
        End If
        If Me.Width - (2 * Frame5.Left) > 0 Then
            Frame5.Width = Me.Width - (2 * Frame5.Left)
        End If
        ' Both combos take Frame3's width less 40 and start 20 pixels right of Frame3's Left, so
        ' they keep 20-pixel margins on each side.
        LineStylesCombo.Width = Frame3.Width - 40
        LayersCombo.Width = Frame3.Width - 40
        LineStylesCombo.Left = Frame3.Left + 20
        LayersCombo.Left = Frame3.Left + 20
        ' Each up-down control sits 10 pixels right of its label, so longer translated captions
        ' push it along.
        UDWidth.Left = Me.lblWidth.Left + Me.lblWidth.Width + 10
        UDElevation.Left = Me.lblElevation.Left + Me.lblElevation.Width + 10
        UDHeight.Left = Me.lblHeight.Left + Me.lblHeight.Width + 10
	End Sub
	
	''' <summary>
	''' Drops the palette, drawing object and panel references. m_frmPalette is normally already
	''' Nothing, because PaletteButton1_Click clears it.
	''' </summary>
	Private Sub UserControl_Terminate()
		If Not m_frmPalette Is Nothing Then
			m_frmPalette = Nothing
		End If
		m_oCyrazo = Nothing
		m_oPic = Nothing
	End Sub
	
	''' <summary>
	''' The one place SetLine is raised. It sends a snapshot of every field, and it sends nothing
	''' once the program is terminating. It does not check m_bPauseEvents itself, so each caller
	''' must.
	''' </summary>
	Private Sub pSetAttributes()
		If fProgramIsTerminating Then Exit Sub
		RaiseEvent SetLine(Me, New SetLineEventArgs(m_lHandle, m_x1, m_y1, m_z1, m_x2, m_y2, m_z2, m_iWidth, m_iStyle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_sKey))
	End Sub
	
    ''' <summary>
    ''' Carries the full line state to SetLine listeners. It has the same fields as SetProps'
    ''' values, without the layer names and the drawing object.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("SetLineEventArgs_NET.SetLineEventArgs")> _
    Public NotInheritable Class SetLineEventArgs
        Inherits System.EventArgs

        Public lHandle As Integer
        Public x1 As Single
        Public y1 As Single
        Public z1 As Single
        Public x2 As Single
        Public y2 As Single
        Public z2 As Single
        Public iWidth As Short
        Public iStyle As Short
        Public iColor As Short
        Public iLayer As Short
        Public dElevation As Single
        Public dHeight As Single
        Public sKey As String

        ''' <summary>
        ''' The arguments are ByRef but only read, so the fields receive their own copies of the
        ''' numbers.
        ''' </summary>
        Public Sub New(ByRef lHandle As Integer, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
            Me.lHandle = lHandle
            Me.x1 = x1
            Me.y1 = y1
            Me.z1 = z1
            Me.x2 = x2
            Me.y2 = y2
            Me.z2 = z2
            Me.iWidth = iWidth
            Me.iStyle = iStyle
            Me.iColor = iColor
            Me.iLayer = iLayer
            Me.dElevation = dElevation
            Me.dHeight = dHeight
            Me.sKey = sKey
        End Sub
    End Class
	
    ''' <summary>
    ''' Applies the program's font name and character set to each control. Me.Controls lists only
    ''' direct children, so controls nested inside the frames are not visited by this loop. On Error
    ''' Resume Next keeps one failing control from stopping the rest.
    ''' </summary>
    Private Sub pChangeControlsFont()
        On Error Resume Next
        Dim oCtrl As System.Windows.Forms.Control
        Dim oEnum As System.Collections.IEnumerator = Me.Controls.GetEnumerator()
        While oEnum.MoveNext
            oCtrl = oEnum.Current
            oCtrl.Font = VB6.FontChangeName(oCtrl.Font, GetFontName())
            oCtrl.Font = VB6.FontChangeGdiCharSet(oCtrl.Font, GetFontCharset)
        End While
        ' The enumerator is disposed only if it implements IDisposable.
        If TypeOf oEnum Is System.IDisposable Then
            TryCast(oEnum, System.IDisposable).Dispose()
        End If
    End Sub

    Private Sub LineProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Re-runs the host-resize sizing whenever visibility changes. Before Initialize, m_oPic is
        ' Nothing, and the error is swallowed inside m_oPic_Resize.
        Me.m_oPic_Resize(sender, e)
    End Sub
End Class

' Provides a panel for editing the shared drawing attributes of a set of elements: colour, width,
' line or point style, layer, 3D elevation and height, and z-order. The caller runs Initialize
' once to translate captions and set spinner limits, then SetHandle to store the element handles,
' then SetProps to load current values and show only the controls that fit the selected element
' kinds. Each user edit stores the new value, sets its changed flag and calls pSetAttributes,
' which raises SetElements with every value and every flag. The changed flags are cleared only by
' SetProps, and m_bPauseEvents keeps the change handlers silent while code fills the controls.
#Region "Imports"
Imports System 
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports Cyrazo
Imports System.Math
#End Region

Friend Class CommonProperties
	Inherits System.Windows.Forms.UserControl
	
	#Region "Members"
	
    ''' <summary>
    ''' Host panel. Its Resize event drives this control's width, and every mouse-move handler here
    ''' resets its cursor to the default.
    ''' </summary>
    Private WithEvents m_oPic As System.Windows.Forms.Panel
    ''' <summary>
    ''' Exists only while the colour dialog opened by PaletteButton1_Click is on screen; it is
    ''' disposed and cleared afterwards.
    ''' </summary>
    Private m_frmPalette As frmPalette

    Private WithEvents m_oCyrazo As Cyrazo.cCyrazo

    ''' <summary>
    ''' Colour value shown on PaletteButton1 after the last load or accepted pick; a cancelled
    ''' colour dialog restores the button from it.
    ''' </summary>
    Private m_lColor As Integer
	''' <summary>
	''' Palette index of the colour. SetProps treats values of -1 or less as having no palette
	''' colour to show.
	''' </summary>
	Private m_iColor As Short
	Private m_iWidth As Short
	Private m_iStyle As Short
	Private m_iLayer As Short
	''' <summary>
	''' Copy made by SetHandle. The same array object is passed into every SetElements event.
	''' </summary>
	Private m_lHandles() As Integer
	''' <summary>
	''' While True, the combo and spinner change handlers ignore changes, so values set by code
	''' raise no SetElements.
	''' </summary>
	Private m_bPauseEvents As Boolean
	Private m_3DElevation As Single
	Private m_3DHeight As Single
	Private m_lZOrder As Integer
	
	'--------------
	Private m_bColorChanged As Boolean
	''' <summary>
	''' Along with m_bColorChanged, these flags record which attributes the user edited since the
	''' last SetProps; nothing clears them between events.
	''' </summary>
	Private m_bWidthChanged As Boolean
	Private m_bStyleChanged As Boolean
	Private m_bLayerChanged As Boolean
	Private m_b3DElevationChanged As Boolean
	Private m_b3DHeightChanged As Boolean
	Private m_bZOrderChanged As Boolean
	'--------------
	Private m_bOnlyPoints As Boolean

	
	#End Region
	
	#Region "Events"
	
	''' <summary>
	''' Raised by pSetAttributes after each accepted user edit; the handler applies the values whose
	''' flags are set to the handles in the args.
	''' </summary>
	Public Event SetElements(ByVal Sender As Object, ByVal e As SetElementsEventArgs)
	''' <summary>
	''' Raised by the fill button with Nothing as its event args; the handler decides what the fill
	''' dialog does.
	''' </summary>
	Public Event LoadFrmFill(ByVal Sender As Object, ByVal e As System.EventArgs)
	
	#End Region
	
	#Region "Structures"
	
	''' <summary>
	''' Snapshot of the control's state for one SetElements event. lHandles refers to the same array
	''' the control holds, so a handler that changes its items also changes the control's stored
	''' handles.
	''' </summary>
	<System.Runtime.InteropServices.ProgId("SetElementsEventArgs_NET.SetElementsEventArgs")> Public NotInheritable Class SetElementsEventArgs
		Inherits System.EventArgs
		
		Public lHandles() As Integer
		Public iWidth As Short
		Public iStyle As Short
		Public iColor As Short
		Public iLayer As Short
		Public d3Elevation As Single
		Public d3Height As Single
		Public lZOrder As Integer

		Public bColorChanged As Boolean
		Public bWidthChanged As Boolean
		Public bStyleChanged As Boolean
		Public bLayerChanged As Boolean
		Public b3DElevationChanged As Boolean
		Public b3DHeightChanged As Boolean
		Public bZOrderChanged As Boolean
		
		Public bOnlyPoints As Boolean

		''' <summary>
		''' The parameters are ByRef but are only read; each one is copied into the field of the
		''' same name.
		''' </summary>
		Public Sub New(ByRef lHandles() As Integer, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef d3Elevation As Single, ByRef d3Height As Single, ByRef lZOrder As Integer, ByRef bColorChanged As Boolean, ByRef bWidthChanged As Boolean, ByRef bStyleChanged As Boolean, ByRef bLayerChanged As Boolean, ByRef b3DElevationChanged As Boolean, ByRef b3DHeightChanged As Boolean, ByRef bZOrderChanged As Boolean, ByRef bOnlyPoints As Boolean)
			Me.lHandles = lHandles
			Me.iWidth = iWidth
			Me.iStyle = iStyle
			Me.iColor = iColor
			Me.iLayer = iLayer
			Me.d3Elevation = d3Elevation
			Me.d3Height = d3Height
			Me.lZOrder = lZOrder

			Me.bColorChanged = bColorChanged
			Me.bWidthChanged = bWidthChanged
			Me.bStyleChanged = bStyleChanged
			Me.bLayerChanged = bLayerChanged
			Me.b3DElevationChanged = b3DElevationChanged
			Me.b3DHeightChanged = b3DHeightChanged
			Me.bZOrderChanged = bZOrderChanged
			Me.bOnlyPoints = bOnlyPoints

		End Sub
	End Class
	
	''' <summary>
	''' Converts 4905 twips to pixels using the screen's vertical twips-per-pixel. At 15 twips per
	''' pixel this gives 4905 / 15 = 327.
	''' </summary>
	Public ReadOnly Property MaxHeight() As Short
		Get
			MaxHeight = 4905 / VB6.TwipsPerPixelY
		End Get
	End Property
	
	
	#End Region
	
	#Region "Procedures"
	
	''' <summary>
	''' Pauses change events, applies the runtime font, stores the host panel, and replaces each
	''' caption with the translation looked up by that control's Tag. A caption keeps its designer
	''' text when the lookup returns an empty string.
	''' </summary>
	Public Sub Initialize(ByRef oPic As System.Windows.Forms.Panel, ByRef iLineStylesCount As Short, ByRef iPointStylesCount As Short)
        Dim iLenTag As Short
        Dim sLangStr As String
		
		m_bPauseEvents = True
		
		'************************************************************************************
		'For some reason the fonts will not change in the design time. So, I change them in the runtime.
		pChangeControlsFont()


		' Assigning the WithEvents field connects m_oPic_Resize to this panel's Resize event.
		m_oPic = oPic

		With g_oTranslator
            Dim strTmp As String = CStr(Me.Frame1.Tag)
            sLangStr = .GetText(strTmp)
            Me.Frame1.Tag = strTmp
		End With
		' Len returns 0 for an empty or Nothing result, so the caption changes only when a
		' translation was found.
		If Len(sLangStr) Then
			Me.Frame1.Text = sLangStr
		End If
		
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblColor.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblColor.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblWidth.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblWidth.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblLayer.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblLayer.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblLineStyle.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblLineStyle.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblElevation.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblElevation.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblHeight.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblHeight.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblPointStyle.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblPointStyle.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.lblZOrder.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.lblZOrder.Text = sLangStr
		End If
		
		With g_oTranslator
            Dim strTmp As String = CStr(Me.cmdFill.Tag)
            sLangStr = .GetText(strTmp)
		End With
		If Len(sLangStr) Then
			Me.cmdFill.Text = sLangStr
		End If
		
		' Width can go no lower than 1 and z-order no lower than 0. Elevation and height step in
		' decimals.
		Me.UDWidth.MinValue = 1
		Me.UDZOrder.MinValue = 0
		
		Me.UDElevation.DecimalStep = True
		Me.UDHeight.DecimalStep = True

		
		m_bPauseEvents = False
		
	End Sub
	
	''' <summary>
	''' Keeps a copy of the caller's array, so later changes the caller makes to its own array do
	''' not alter the handles sent with SetElements.
	''' </summary>
	Public Sub SetHandle(ByRef lHandles() As Integer)

		m_lHandles = VB6.CopyArray(lHandles)

	End Sub
	
	''' <summary>
	''' Loads a new selection. It clears all changed flags, sets control visibility from the element
	''' kinds, and shows the given values. Width 0, and elevation, height or z-order of -1, are
	''' shown as an empty spinner, which means the value is not shared by all the elements.
	''' </summary>
	Public Sub SetProps(ByRef oCyrazo As cCyrazo, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef sLayerNames() As String, ByRef dElevation As Single, ByRef dHeight As Single, ByRef lZOrder As Integer, ByRef bPoints As Boolean, ByRef bTexts As Boolean, ByRef bShapes As Boolean, ByRef bPolylines As Boolean, ByRef bEllipses As Boolean, ByRef bLines As Boolean, ByRef bIsPolylinesClosed As Boolean)

		m_oCyrazo = oCyrazo
	
			' Setting SelectedIndex and spinner values below raises change events; the pause flag
			' keeps them from sending SetElements.
			m_bPauseEvents = True

			m_bColorChanged = False
			m_bWidthChanged = False
			m_bLayerChanged = False
			m_bStyleChanged = False
			m_b3DElevationChanged = False
			m_b3DHeightChanged = False
			m_bZOrderChanged = False

			m_bOnlyPoints = False
	
			
			' Texts hide both style combos. Points alone show the point-style combo and set
			' m_bOnlyPoints. Points mixed with any other kind hide both combos. With no texts and
			' no points, only the line-style combo is shown.
			If bTexts Then
				Me.lblLineStyle.Visible = False '(lineStyles)
				Me.LineStylesCombo.Visible = False '(lineStyles)
				
				
				Me.lblPointStyle.Visible = False '(pointStyles)
				Me.PointStylesCombo.Visible = False '(pointStyles)
			Else
				If bPoints Then ' Points only!!
					If (Not bShapes) And (Not bPolylines) And (Not bEllipses) And (Not bLines) Then '(pointStyles) only
						Me.lblPointStyle.Visible = True '(pointStyles)
						Me.PointStylesCombo.Visible = True '(pointStyles)
						
						m_bOnlyPoints = True
					Else
						Me.lblPointStyle.Visible = False '(pointStyles)
						Me.PointStylesCombo.Visible = False '(pointStyles)
					End If
					
					Me.lblLineStyle.Visible = False '(lineStyles)
					Me.LineStylesCombo.Visible = False '(lineStyles)
				Else
					Me.lblPointStyle.Visible = False '(pointStyles)
					Me.PointStylesCombo.Visible = False '(pointStyles)
					
					Me.lblLineStyle.Visible = True '(lineStyles)
					Me.LineStylesCombo.Visible = True '(lineStyles)
				End If
			End If
			
			' In effect, when there are no ellipses, lines, texts or points, z-order shows if
			' there are no polylines or the polylines are closed. For example, shapes plus an open
			' polyline hide it, and shapes alone show it. Any ellipse, line, text or point hides
			' it.
			Dim bZOrder As Boolean
			If Not bEllipses And Not bLines And Not bTexts And Not bPoints Then
				If bShapes = True Then
					bZOrder = True
				Else
					bZOrder = False
				End If
				If (Not bPolylines Or bIsPolylinesClosed) = True Then
					bZOrder = True
				Else
					bZOrder = False
				End If
			Else
				bZOrder = False
			End If
			
			' The fill button is shown and hidden together with the z-order spinner.
			Me.UDZOrder.Visible = bZOrder
			Me.lblZOrder.Visible = bZOrder
			Me.cmdFill.Visible = bZOrder
			
			' Texts have no line width, so the width spinner and its label are hidden for them.
			If bTexts = False Then
				Me.UDWidth.Visible = True
				Me.lblWidth.Visible = True
			Else
				Me.UDWidth.Visible = False
				Me.lblWidth.Visible = False
			End If
			
			m_iColor = iColor
			m_iWidth = iWidth
			m_iStyle = iStyle
			m_iLayer = iLayer
			m_3DElevation = dElevation
			m_3DHeight = dHeight
			m_lZOrder = lZOrder
			
			Dim iPalette() As Integer
			
			' A palette index takes its colour from GetPalColor. If that colour is white on a
			' black canvas or black on a white canvas, the raw entry from GetPalette is used
			' instead. Without an index, the button gets a fixed colour value.
			If m_iColor > -1 Then
				Me.PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)
				If m_iColor > - 1 Then
					If (Me.PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) And m_oCyrazo.BackColor.Equals(Drawing.Color.Black)) Or (Me.PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) And m_oCyrazo.BackColor.Equals(Drawing.Color.White)) Then
						m_oCyrazo.GetPalette(iPalette)
						Me.PaletteButton1.BackColor = iPalette(m_iColor)
					End If
				End If
			Else
				Me.PaletteButton1.BackColor = &H8000000B
			End If
			
			' Cached so that cancelling the colour dialog can restore the button.
			m_lColor = Me.PaletteButton1.BackColor
			
			' A width of 0 means no common width, so the spinner is left blank.
			If m_iWidth = 0 Then
				Me.UDWidth.EraseValue()
			Else
				Me.UDWidth.Value = m_iWidth
			End If
	
				' The line-style list is rebuilt on every call from the images in g_picLineStyles;
				' LineStylesCombo_DrawItem draws those images by item index.
				Me.LineStylesCombo.Items.Clear()
                PrepareLineStyles(m_oCyrazo, False)
                FillPictureCombo(Me.LineStylesCombo, g_picLineStyles)
				Me.LineStylesCombo.MaxDropDownItems = 8
				
				' The style index goes to the point combo only when points are the sole kind, and
				' to the line combo otherwise. m_iStyle must be -1 or a valid index in that combo,
				' or setting SelectedIndex throws.
				If bPoints And Not bTexts And Not bShapes And Not bPolylines And Not bEllipses And Not bLines Then
					If Me.PointStylesCombo.Items.Count > 0 Then
						Me.PointStylesCombo.SelectedIndex = m_iStyle
					End If
				Else
					If Me.LineStylesCombo.Items.Count > 0 Then
						Me.LineStylesCombo.SelectedIndex = m_iStyle
					End If
				End If
			
            Me.LayersCombo.Items.Clear()
            Dim iLen As Short
            Dim i As Short
            ' ALen gives the upper bound used by the loop. Items read "index:name", for example
            ' "0:Base", so a list position equals its layer number.
            iLen = ALen(sLayerNames)
            For i = 0 To iLen
                Me.LayersCombo.Items.Add(CStr(i) & ":" & sLayerNames(i))
            Next i
			' m_iLayer must be -1 or a valid index into the layer list, or setting SelectedIndex
			' throws.
			If Me.LayersCombo.Items.Count > 0 Then
				Me.LayersCombo.SelectedIndex = m_iLayer
			End If
			
			' -1 marks an elevation that differs across the selection; the same rule applies to
			' height and z-order below.
			If m_3DElevation = -1 Then
				Me.UDElevation.EraseValue()
			Else
				Me.UDElevation.Value = m_3DElevation
			End If
			
			If m_3DHeight = -1 Then
				Me.UDHeight.EraseValue()
			Else
				Me.UDHeight.Value = m_3DHeight
			End If
			
			If m_lZOrder = -1 Then
				Me.UDZOrder.EraseValue()
			Else
				Me.UDZOrder.Value = m_lZOrder
			End If
	
	
			m_bPauseEvents = False
	
	End Sub

	''' <summary>
	''' Each item is drawn as the line-style image with the same index. Index -1 comes when there is
	''' no item to draw, such as the empty edit area.
	''' </summary>
	Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
		If e.Index <> -1 Then
			e.Graphics.DrawImage(g_picLineStyles.Images.Item(e.Index), e.Bounds.Left, e.Bounds.Top)
		End If
	End Sub
	
	''' <summary>
	''' Puts the host panel's cursor back to the default while the pointer is over this button; the
	''' local values are not used.
	''' </summary>
	Private Sub cmdFill_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdFill.MouseMove
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
		Dim X As Single = eventArgs.X
		Dim y As Single = eventArgs.Y
		If Not m_oPic Is Nothing Then
			m_oPic.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
    ''' <summary>
    ''' Does nothing during shutdown; otherwise it leaves the fill dialog to the LoadFrmFill
    ''' handler.
    ''' </summary>
    Private Sub cmdFill_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFill.Click
        If fProgramIsTerminating Then Exit Sub
        RaiseEvent LoadFrmFill(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Same cursor reset as the other mouse-move handlers.
    ''' </summary>
    Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub Frame5_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
	
    Private Sub LayersCombo_DisplayMemberChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayersCombo.DisplayMemberChanged

    End Sub

	''' <summary>
	''' Because items were added in order starting at 0, the selected index is the layer number.
	''' </summary>
	Private Sub LayersCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged
		If Not m_bPauseEvents Then
			
			m_iLayer = Me.LayersCombo.SelectedIndex
			m_bLayerChanged = True
			
			pSetAttributes()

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

    Private Sub lblPointStyle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblPointStyle.MouseMove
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

    Private Sub lblZOrder_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZOrder.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Line-style and point-style selections both write m_iStyle; SetProps shows only one of the
    ''' two combos at a time.
    ''' </summary>
    Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
        If Not m_bPauseEvents Then
            m_iStyle = Me.LineStylesCombo.SelectedIndex
            m_bStyleChanged = True

            pSetAttributes()
        End If
    End Sub

    Private Sub LineStylesCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LineStylesCombo.MouseMove
        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub PointStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PointStylesCombo.SelectedIndexChanged
        If Not m_bPauseEvents Then
            m_iStyle = Me.PointStylesCombo.SelectedIndex
            m_bStyleChanged = True

            pSetAttributes()
        End If
    End Sub

    ''' <summary>
    ''' Keeps this control 15 pixels narrower than the host panel; for example, a panel 300 wide
    ''' gives 285. Errors are ignored, which also covers m_oPic being Nothing when VisibleChanged
    ''' calls this before Initialize.
    ''' </summary>
    Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
        On Error Resume Next
        Me.Width = m_oPic.Width - 15
    End Sub

    ''' <summary>
    ''' Creates a new palette dialog on each click, hands it this button and shows it modally
    ''' between BeforeLoadForm and AfterLoadForm. On OK, the picked colour and index are stored and
    ''' sent. On cancel, the button's colour is reset from m_lColor, since the dialog was handed the
    ''' button.
    ''' </summary>
    Private Sub PaletteButton1_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PaletteButton1.Click
        m_frmPalette = New frmPalette
        m_frmPalette.PaletteButton1 = PaletteButton1
        PreparePalette(m_frmPalette)
        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)
        BeforeLoadForm()
        m_frmPalette.ShowDialog(Me)
        AfterLoadForm()
        If m_frmPalette.m_fOk Then
            m_lColor = m_frmPalette.m_ColorPickedClr
            m_iColor = m_frmPalette.m_ColorPickedIndex
            m_bColorChanged = True

            pSetAttributes()
        Else
            Me.PaletteButton1.BackColor = m_lColor
        End If
        m_frmPalette.Dispose()
        m_frmPalette = Nothing
    End Sub

    Private Sub PointStylesCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PointStylesCombo.MouseMove
        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub UDElevation_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDElevation.Change
        If Not m_bPauseEvents Then
            ' Val only accepts a period as the decimal point and stops at the first character it
            ' cannot read. "2,5" therefore gives 2 without the replacement and 2.5 with it.
            m_3DElevation = Val(VB.Replace(Me.UDElevation.Value, ",", "."))
            m_b3DElevationChanged = True
            pSetAttributes()
        End If
    End Sub

    Private Sub UDHeight_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDHeight.Change
        If Not m_bPauseEvents Then
            m_3DHeight = Val(VB.Replace(Me.UDHeight.Value, ",", "."))
            m_b3DHeightChanged = True
            pSetAttributes()
        End If
    End Sub

    Private Sub UDWidth_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDWidth.Change
        If Not m_bPauseEvents Then
            ' Val returns a Double; storing it in the Short field rounds it to a whole number.
            m_iWidth = Val(CStr(Me.UDWidth.Value))
            m_bWidthChanged = True
            pSetAttributes()
        End If
    End Sub

    Private Sub UDZOrder_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDZOrder.Change
        If Not m_bPauseEvents Then
            m_lZOrder = Val(CStr(Me.UDZOrder.Value))
            m_bZOrderChanged = True
            pSetAttributes()
        End If
    End Sub

    ''' <summary>
    ''' Each frame is given equal margins on both sides, as wide as its Left offset, and only when
    ''' the result is positive. Spinners sit 10 pixels right of their labels, and combos are inset
    ''' 20 pixels on each side of Frame1. Example: width 285 with Frame1.Left 5 gives a frame 275
    ''' wide and combos 235 wide at left 25.
    ''' </summary>
    Private Sub CommonProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        On Error Resume Next

        If (Me.Width - 2 * Me.Frame1.Left) > 0 Then Me.Frame1.Width = Me.Width - 2 * Me.Frame1.Left
        If (Me.Width - 2 * Me.Frame5.Left) > 0 Then Me.Frame5.Width = Me.Width - 2 * Me.Frame5.Left
        Me.UDWidth.Left = Me.lblWidth.Left + Me.lblWidth.Width + 10
        Me.UDZOrder.Left = Me.lblZOrder.Left + Me.lblZOrder.Width + 10
        Me.UDElevation.Left = Me.lblElevation.Left + Me.lblElevation.Width + 10
        Me.UDHeight.Left = Me.lblHeight.Left + Me.lblHeight.Width + 10
        Me.LineStylesCombo.Width = Me.Frame1.Width - 40
        Me.LayersCombo.Width = Me.Frame1.Width - 40
        Me.LineStylesCombo.Left = Me.Frame1.Left + 20
        Me.LayersCombo.Left = Me.Frame1.Left + 20
    End Sub

    ''' <summary>
    ''' Drops the references to the palette dialog, the drawing object and the host panel.
    ''' </summary>
    Private Sub UserControl_Terminate()

        If Not m_frmPalette Is Nothing Then
            m_frmPalette = Nothing
        End If
        m_oCyrazo = Nothing
        m_oPic = Nothing

    End Sub
	
    ''' <summary>
    ''' Sends every current value together with every changed flag. Since the flags stay set until
    ''' the next SetProps, each event reports all attributes edited so far, not just the latest one.
    ''' </summary>
    Private Sub pSetAttributes()

        If fProgramIsTerminating Then Exit Sub

        RaiseEvent SetElements(Me, New SetElementsEventArgs(m_lHandles, m_iWidth, m_iStyle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_lZOrder, m_bColorChanged, m_bWidthChanged, m_bStyleChanged, m_bLayerChanged, m_b3DElevationChanged, m_b3DHeightChanged, m_bZOrderChanged, m_bOnlyPoints))
    End Sub
	
    ''' <summary>
    ''' Only the direct children in Me.Controls are changed; controls nested inside frames are not
    ''' visited. Errors from any control are skipped.
    ''' </summary>
    Private Sub pChangeControlsFont()
        On Error Resume Next
        Dim qControls As System.Windows.Forms.Control
        For Each qControls In Me.Controls
            With qControls
                .Font = VB6.FontChangeName(.Font, GetFontName())
                .Font = VB6.FontChangeGdiCharSet(.Font, GetFontCharset())
            End With
        Next
    End Sub

    ''' <summary>
    ''' Reapplies the host panel's width whenever visibility changes, so the control fits even if
    ''' the panel was resized while it was hidden.
    ''' </summary>
    Private Sub CommonProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Call m_oPic_Resize(sender, e)
    End Sub

    #End Region
	
End Class

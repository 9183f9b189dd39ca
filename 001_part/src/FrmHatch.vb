' Dialog that collects hatch settings (spacing, angle, inside and border flags, mask text),
' previews them on an embedded Cyrazo drawing control and returns them through public fields. The
' caller sets the m_ fields before showing the form. Load copies those fields into the controls
' through LoadData, and OK copies them back through SaveData and sets m_fOk to True. Changing the
' angle combo or a check box, or leaving either text box, reruns ShowHatch to redraw the preview.
' Cancel and Escape close the form with m_fOk False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Cyrazo
Friend Class FrmHatch
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Holds drawing item handles. ShowHatch uses only index 1 but passes the whole array to
	''' RotateItems and GetProperties.
	''' </summary>
	Dim h() As Integer
	
	'user output
	Public m_fOk As Boolean
	''' <summary>
	''' A value of 0 is replaced by 0.2 in both LoadData and SaveData, so the caller never gets a
	''' zero spacing back after OK.
	''' </summary>
	Public m_Distance As Single 'hatch distance
	Public m_Angle As Single 'angle of hatch setters
	''' <summary>
	''' m_Inside and m_Border are assigned straight to CheckState, so 0 shows as unchecked and 1 as
	''' checked.
	''' </summary>
	Public m_Inside As Short '1 for inside 0 for outside hatch
	Public m_Border As Short 'hatch in border 1 for yes else 0
	Public m_Mask As String 'mask hatch
	
	''' <summary>
	''' Escape pressed while the preview control has focus closes the dialog as a cancel. Unlike the
	''' other KeyPress handlers, this one does not mark the key as handled.
	''' </summary>
	Private Sub cCyrazo1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cCyrazo1.KeyPress
		
		If VB.Asc(e.KeyChar) = 27 Then
			CMD_OK.Enabled = False
			m_fOk = False
			Me.Close()
		End If
		
	End Sub
	
	Private Sub Check_Border_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_Border.CheckStateChanged
		
		'show hatch
		ShowHatch()
		
	End Sub
	
	Private Sub Check_Inside_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_Inside.CheckStateChanged
		
		'show hatch
		ShowHatch()
		
	End Sub
	
	Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
		
		'cancel hatch
		m_fOk = False
		Me.Close()
		
	End Sub
	
	''' <summary>
	''' Rebuilds the preview. It clears the control and draws a fixed square, then reads that item
	''' back and turns its outline into coordinate arrays. It builds hatch lines from the current
	''' control values and adds them as block lines.
	''' </summary>
	Private Sub ShowHatch()
		
		' Discards the previous handles; only h(1) is filled below.
		ReDim h(1)
		
		'redraw at tab
		Dim i As Integer
		Dim j As Integer
		Dim lItemType() As CyrazoItemType
		Dim lItemData() As Object
		Dim lItemData1() As Object
		Dim tData() As Single
		Dim line_x() As Single
		Dim line_y() As Single
		Dim coord_x() As Single
		Dim coord_y() As Single
		Dim coord_bx() As Single
		
		Dim cFunc As New Cyrazo.avMath.cCyrazoMath
		
		'get vertices from a shape
		Dim sCX As Single
		Dim sCY As Single
		Dim sRy As Single
		Dim sRx As Single
		Dim sAngle As Single
		Dim bGetVertices As Boolean
		
		'get angle of arc
		Dim lOptions As Integer
		
		Dim refPtbX() As Single
		Dim refPtbY() As Single
		Dim line_bx() As Single
		Dim line_by() As Single
		
		Dim dDistance As Single ' Distance
		Dim dAngle As Single 'Angle
		Dim dInside As Short 'Inside
		Dim dBorder As Short
		Dim dMask As String
		
		' Redraw stays off while items are deleted, added and rotated, and is turned back on at
		' the end of the method.
		cCyrazo1.AutoRedraw = False
		
		'erase tab
		cCyrazo1.DeleteAllItems()
		
		' The preview always hatches this 10x10 square, rotated 45 degrees about its centre (5,5),
		' whatever the settings are.
		h(1) = cCyrazo1.Add_Rectangle(0, 0, 10, 10)
		cCyrazo1.RotateItems(h, 5, 5, 45)
		
		' j matches the single handle in h, so the loop below runs once.
		j = 1
		
		'----------------------------
		' get pline properties 2d
		'----------------------------
		'Find the properties of found entity and display
		
		lOptions = cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoPropGetCurveAngle)
		
		'Get Entity Properties
		If cCyrazo1.GetProperties(h, lItemType, lItemData, lItemData1) = True Then
			For i = 1 To j
				
				'set ent properties to vars
				tData = lItemData1(i)
				
				' Only ellipses, lightweight polylines and shapes give vertices.
				' GetPolylineCoordinates sets the flag itself, shapes are always accepted, and any
				' other item type leaves it False so nothing is hatched.
				bGetVertices = False
				If lItemType(i) = CyrazoItemType.CyrazoItemEllipse Then
					'vres ta vertices tis elipsis
					
					cCyrazo1.GetEllipseGeometry(h(i), sCX, sCY, sRx, sRy, sAngle)
					' lOptions, read from the curve-angle property above, is passed to the helper
					' that turns the ellipse into vertices.
					bGetVertices = cFunc.GetEllipseVertices(sCX, sCY, sRx, sRy, lOptions, coord_x, coord_y, coord_bx)
					
				ElseIf lItemType(i) = CyrazoItemType.CyrazoItemLWPolyline Then 
					GetPolylineCoordinates(tData, coord_x, coord_y, coord_bx, bGetVertices)
				ElseIf lItemType(i) = CyrazoItemType.CyrazoItemShape Then 
					GetShapeCoordinates(tData, coord_x, coord_y, coord_bx)
					bGetVertices = True
				End If
				
				If bGetVertices Then
					'compute only close lwpolyline hatching
					
					dDistance = Val(TXT_Distance.Text)
					dAngle = Val(Combo_Angle.Text)
					' Casting CheckState gives 0 for unchecked and 1 for checked, the values the
					' hatch helper receives.
					dInside = CShort(Check_Inside.CheckState)
					dBorder = CShort(Check_Border.CheckState)
					dMask = TXT_Mask.Text
					
					' Val returns 0 for empty or non-numeric text. For example, "abc" becomes 0.2,
					' and the box is rewritten to match.
					If dDistance = 0 Then
						dDistance = 0.2
						TXT_Distance.Text = "0.2"
					End If
					
					If cFunc.GetHatchBlockLines(coord_x, coord_y, ((dDistance * 3)), dAngle, dInside, dBorder, dMask, refPtbX, refPtbY, line_x, line_y, line_bx, line_by) Then
						
						'------------------------------
						'start to add pline
						'------------------------------
						cCyrazo1.Add_BlockLines(refPtbX, refPtbY, line_x, line_y, line_bx, line_by)
						' After the hatch lines are added, the control is switched to its hatch
						' command.
						cCyrazo1.Command = CyrazoCommand.CyrazoHatch
						
					End If
					
				End If
			Next i
		End If
		
		cCyrazo1.AutoRedraw = True
		cFunc = Nothing
		
	End Sub
	
	''' <summary>
	''' On Escape the dialog closes as a cancel, and KeyAscii is set to 0 so Chr(0) is written back
	''' and the key is marked handled. Other keys pass through unchanged. The OK button, form, combo
	''' and text box handlers below repeat this pattern.
	''' </summary>
	Private Sub CMD_Cancel_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CMD_Cancel.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		
		
		Select Case KeyAscii
			Case 27
				CMD_OK.Enabled = False
				m_fOk = False
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub CMD_OK_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CMD_OK.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		
		
		Select Case KeyAscii
			Case 27
				CMD_OK.Enabled = False
				m_fOk = False
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub Combo_Angle_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo_Angle.SelectedIndexChanged
		
		'show hatch
		ShowHatch()
		
	End Sub
	
	''' <summary>
	''' KeyData divided by &amp;H10000 keeps only the modifier bits (Shift, Control, Alt), so Shift
	''' = 0 means Escape was pressed with no modifier. KeyPreview, set in Load, lets the form see
	''' keys before the focused control does.
	''' </summary>
	Private Sub FrmHatch_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		
		
		If KeyCode = System.Windows.Forms.Keys.Escape And Shift = 0 Then
			CMD_OK.Enabled = False
			m_fOk = False
			KeyCode = 0
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' The order matters. Captions are translated first, and the drawing control is started before
	''' anything draws on it. The angle list is filled, then LoadData puts the caller's values into
	''' the controls, and ShowHatch draws the first preview.
	''' </summary>
	Private Sub FrmHatch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		'frm translator
		Dim sCaption As String
		Call ChangeControlsFont(Me)
		
		m_fOk = False
		Me.KeyPreview = True
		
		'form translator
		sCaption = g_oTranslator.GetText((Me.Tag))
		' An empty translation keeps the caption set in the designer.
		If Len(sCaption) <> 0 Then Me.Text = sCaption
		sCaption = g_oTranslator.GetText((Label_Distance.Tag))
		If Len(sCaption) <> 0 Then Label_Distance.Text = sCaption
		sCaption = g_oTranslator.GetText((Label_Angle.Tag))
		If Len(sCaption) <> 0 Then Label_Angle.Text = sCaption
		sCaption = g_oTranslator.GetText((Check_Inside.Tag))
		If Len(sCaption) <> 0 Then Check_Inside.Text = sCaption
		sCaption = g_oTranslator.GetText((Check_Border.Tag))
		If Len(sCaption) <> 0 Then Check_Border.Text = sCaption
		sCaption = g_oTranslator.GetText((Label_Mask.Tag))
		If Len(sCaption) <> 0 Then Label_Mask.Text = sCaption
		sCaption = g_oTranslator.GetText((CMD_Cancel.Tag))
		If Len(sCaption) <> 0 Then CMD_Cancel.Text = sCaption
		sCaption = g_oTranslator.GetText((CMD_OK.Tag))
		If Len(sCaption) <> 0 Then CMD_OK.Text = sCaption
		
		cCyrazo1.StartCyrazo()
		cCyrazo1.LockEdit = True
		cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPropGrid, True)
		
		'show angles
		Combo_Angle.Items.Clear()
		Combo_Angle.Items.Add(("0"))
		Combo_Angle.Items.Add(("45"))
		Combo_Angle.Items.Add(("90"))
		Combo_Angle.Items.Add(("135"))
		Combo_Angle.Items.Add(("180"))
		Combo_Angle.Items.Add(("225"))
		Combo_Angle.Items.Add(("270"))
		Combo_Angle.Items.Add(("315"))
		Combo_Angle.Items.Add(("360"))
		' Setting the index raises SelectedIndexChanged, which already calls ShowHatch; this is
		' why StartCyrazo must run first.
		Combo_Angle.SelectedIndex = 0
		
		Call LoadData()
		
		'show hatch
		ShowHatch()
		
		' From here on, errors in the fixed pixel layout are skipped so the form still opens.
		On Error Resume Next
		Me.Width = 389
		Me.Height = 210
		Frame1.Width = 225
		Frame1.Height = 145
		Frame1.Location = New System.Drawing.Point(152, 0)
		cCyrazo1.Width = 146
		cCyrazo1.Height = 133
		cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.CyrazoScrollBarsBoth
		cCyrazo1.Location = New System.Drawing.Point(2, 2)
		CMD_OK.Width = 73
		CMD_OK.Height = 25
		CMD_OK.Location = New System.Drawing.Point(224, 152)
		CMD_Cancel.Width = 73
		CMD_Cancel.Height = 25
		CMD_Cancel.Location = New System.Drawing.Point(304, 152)
		Label_Distance.Width = 97
		Label_Distance.Height = 17
		Label_Mask.Location = New System.Drawing.Point(8, 16)
		Label_Angle.Width = 97
		Label_Angle.Height = 17
		Label_Mask.Location = New System.Drawing.Point(8, 40)
		Label_Mask.Width = 97
		Label_Mask.Height = 17
		Label_Mask.Location = New System.Drawing.Point(8, 112)
		TXT_Distance.Width = 97
		TXT_Distance.Height = 20
		TXT_Distance.Location = New System.Drawing.Point(120, 16)
		Combo_Angle.Width = 97
		Combo_Angle.Height = 21
		Combo_Angle.Location = New System.Drawing.Point(120, 40)
		TXT_Mask.Width = 97
		TXT_Mask.Height = 20
		TXT_Mask.Location = New System.Drawing.Point(120, 112)
		Check_Inside.Width = 89
		Check_Inside.Height = 17
		Check_Inside.Location = New System.Drawing.Point(128, 64)
		Check_Border.Width = 89
		Check_Border.Height = 17
		Check_Border.Location = New System.Drawing.Point(128, 88)
		
	End Sub
	
	''' <summary>
	''' Str puts a leading space before positive numbers, for example Str(0.2) = " .2" and Str(45) =
	''' " 45". Val ignores that space when reading the values back.
	''' </summary>
	Private Sub LoadData()
		
		If m_Distance = 0 Then
			m_Distance = 0.2
		End If
		
		'load vars to controls
		TXT_Distance.Text = Str(m_Distance)
		Combo_Angle.Text = Str(m_Angle)
		Check_Inside.CheckState = m_Inside
		Check_Border.CheckState = m_Border
		TXT_Mask.Text = m_Mask
		
	End Sub
	
	''' <summary>
	''' Val reads only the leading number and always uses a period as the decimal separator, so
	''' "1.5mm" gives 1.5 and "abc" gives 0, which then falls back to 0.2.
	''' </summary>
	Private Sub SaveData()
		
		'save controls to vars
		m_Distance = Val(TXT_Distance.Text)
		m_Angle = Val(Combo_Angle.Text)
		m_Inside = CShort(Check_Inside.CheckState)
		m_Border = CShort(Check_Border.CheckState)
		m_Mask = TXT_Mask.Text
		
		If m_Distance = 0 Then
			m_Distance = 0.2
		End If
		
	End Sub
	
	''' <summary>
	''' Pairs with StartCyrazo in Load and runs however the form was closed.
	''' </summary>
	Private Sub FrmHatch_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		
		cCyrazo1.EndCyrazo()
	End Sub
	
	''' <summary>
	''' SaveData runs before m_fOk is set, so the fields are filled when the caller sees success.
	''' </summary>
	Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
		
		Call SaveData()
		m_fOk = True
		Me.Close()
		
	End Sub
	
	Private Sub FrmHatch_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		
		
		Select Case KeyAscii
			Case 27
				CMD_OK.Enabled = False
				m_fOk = False
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub Combo_Angle_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Combo_Angle.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		
		
		Select Case KeyAscii
			Case 27
				CMD_OK.Enabled = False
				m_fOk = False
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	''' <summary>
	''' Cancel is copied and restored unchanged, so validation never keeps focus in the combo; it
	''' only refreshes the preview. The two text box Validating handlers below work the same way.
	''' </summary>
	Private Sub Combo_Angle_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Combo_Angle.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		
		'show hatch
		ShowHatch()
		
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub TXT_Distance_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TXT_Distance.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		
		
		Select Case KeyAscii
			Case 27
				CMD_OK.Enabled = False
				m_fOk = False
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub TXT_Distance_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_Distance.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		
		'show hatch
		ShowHatch()
		
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub TXT_Mask_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TXT_Mask.KeyPress
		Dim KeyAscii As Short = LibMath.Asc(eventArgs.KeyChar)
		
		
		Select Case KeyAscii
			Case 27
				CMD_OK.Enabled = False
				m_fOk = False
				KeyAscii = 0
				Me.Close()
		End Select
		eventArgs.KeyChar = LibMath.Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub TXT_Mask_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_Mask.Validating
		Dim Cancel As Boolean = eventArgs.Cancel
		
		'show hatch
		ShowHatch()
		
		eventArgs.Cancel = Cancel
	End Sub
End Class

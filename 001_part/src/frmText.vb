''' <summary>
''' Edits the string of a text item through a Cyrazo object, with the global g_propText carrying the
''' text in and out. The caller sets m_Cyrazo and m_TextHandle, then calls InitProps. A zero handle
''' means new text, so only g_propText is exchanged. A nonzero handle makes SetProp read the item's
''' text and style into g_propText and the prop fields, and on OK GetProp writes the text back with
''' ChangeText. Cancel and Escape set the Cyrazo cancel command before closing.
''' </summary>
Friend Class FrmText
	Inherits System.Windows.Forms.Form
	
	Public WithEvents m_Cyrazo As Cyrazo.cCyrazo
	
	''' <summary>
	''' Zero means new text. Any other value identifies an existing Cyrazo item to read and change.
	''' </summary>
	Public m_TextHandle As Integer
	Dim propX, propY, propZ, propAngle As Single
	Dim propHeight As Single
	Dim propFont As String
	Dim propBold, propItalic As Boolean
	Dim propUnderline, propStrike As Boolean
	Dim propCodePage As Integer
	
	''' <summary>
	''' These arrays are sized 1 and only slot 1 is filled, so slot 0 is left unused.
	''' </summary>
	Dim hg() As Integer
	Dim lType() As Cyrazo.CyrazoItemType
	
	Dim lColor() As Short
	Dim lWidth() As Short
	Dim lStyle() As Short
	Dim lLayer() As Short
	Dim Elavation3d() As Single
	Dim Height3d() As Single
	
	Public m_fBold As Boolean
	Public m_fItalic As Boolean
	Public m_fUnderline As Boolean
	Public m_fStrike As Boolean
	
	Dim Prop() As Single
	
	Sub InitProps()
		Dim sAns As String

		
		If m_TextHandle = 0 Then
			sAns = g_oTranslator.GetText("FRMText_CaptionText")
			If sAns = "" Then
				sAns = "Text"
			End If
		Else
			sAns = g_oTranslator.GetText("FRMText_CaptionChangeText")
			If sAns = "" Then
				sAns = "Change Text"
			End If
		End If
		
		Me.Text = sAns
		SetProp(m_TextHandle)
		Text_Renamed.Text = g_propText
		' Selects the whole existing text so that typing replaces it.
		If m_TextHandle <> 0 Then Text_Renamed.SelectionLength = Len(g_propText)
		
	End Sub
	
	
	Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
		If Not m_Cyrazo Is Nothing Then
			m_Cyrazo.Command = Cyrazo.CyrazoCommand.aCyrazoCmdCancel
		End If
		Me.Close()
	End Sub
	
	Private Sub FrmText_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim sAns As String

        ChangeControlsFont(Me)

		Me.KeyPreview = True
		
		sAns = g_oTranslator.GetText("FRMText_OK")
		If sAns = "" Then
			sAns = "OK"
		End If
		CMD_OK.Text = sAns
		
		
		sAns = g_oTranslator.GetText("FRMText_Cancel")
		If sAns = "" Then
			sAns = "Cancel"
		End If
		CMD_Cancel.Text = sAns
		
		Text_Renamed.Text = g_propText
		' This is set after the Text assignment, because that assignment may raise TextChanged and
		' enable OK. OK stays off until the user edits.
		CMD_OK.Enabled = False
		On Error Resume Next
	End Sub
	
	Private Sub FrmText_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		If Not m_Cyrazo Is Nothing Then
			m_Cyrazo = Nothing
		End If
	End Sub
	
	Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
		
		g_propText = Text_Renamed.Text
		
		
		
		' For a zero handle nothing is written, and the caller reads the result from g_propText.
		GetProp(m_TextHandle)
		
		Me.Close()
	End Sub
	
	Private Sub SetProp(ByRef Handle_Renamed As Integer)
		Dim tPropX, tPropY, tPropZ, tPropHeight As Single
		Dim sCyrazoText As String
		
		Dim nCount As Integer
		
		If Handle_Renamed = 0 Then Exit Sub
		
		ReDim hg(1)
		ReDim lType(1)
		ReDim lColor(1)
		ReDim lWidth(1)
		ReDim lStyle(1)
		ReDim lLayer(1)
		ReDim Elavation3d(1)
		ReDim Height3d(1)
		hg(1) = Handle_Renamed
		
		' The item handle goes in slot 1 of hg, and the attributes come back in the same slot of
		' the other arrays.
		m_Cyrazo.GetAttributes(hg, lType, lColor, lWidth, lStyle, lLayer, Elavation3d, Height3d)
		sCyrazoText = m_Cyrazo.GetTextAttributes(Handle_Renamed, propFont, propBold, propItalic, propUnderline, propStrike, propCodePage)
		m_Cyrazo.GetTextGeometry(Handle_Renamed, propX, propY, tPropZ, propHeight, propAngle, nCount)
		
		' More than one line is reported, so carriage returns are changed to CR LF pairs for the
		' text box.
		If nCount > 1 Then
			Replacement(sCyrazoText, Chr(13), vbCrLf)
		End If
		g_propText = sCyrazoText
		
		' The height is divided by a fixed factor, so a stored 16.666135 becomes 10.
		propHeight = propHeight / 1.6666135
	End Sub
	
	Private Sub GetProp(ByRef Handle_Renamed As Integer)
		Dim hg(1) As Integer
		hg(1) = Handle_Renamed
		
		If Handle_Renamed = 0 Then Exit Sub
		
		' The style flags and code page read in SetProp are passed back unchanged, so only the
		' string is replaced.
		m_Cyrazo.ChangeText(Handle_Renamed, g_propText, propBold, propItalic, propUnderline, propStrike, propCodePage)
		
	End Sub
	
	Private Sub FrmText_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		Select Case KeyAscii
			
			Case System.Windows.Forms.Keys.Escape
				KeyAscii = 0
				' Escape behaves like the Cancel button.
				m_Cyrazo.Command = Cyrazo.CyrazoCommand.aCyrazoCmdCancel
				Me.Close()
		End Select
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub Text_Renamed_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Text_Renamed.TextChanged
		' Any edit enables OK, even one that brings back the original text.
		CMD_OK.Enabled = True
	End Sub
End Class

' Lets the user build, load and save a colour palette of up to 256 entries as a grid of clickable
' colour swatches. A working array of 256 colours holds the palette, and m_MaxClr counts how many
' leading entries are in use. New, Open and SetPalette fill that array. pRenderColours lays out
' one swatch per entry. Clicking a swatch edits its colour through the colour picker, and Save As
' writes only the used entries. Edits set m_fChanged, which makes closing ask for confirmation.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
#If ExcludeFrmCreatePalette = 0 Then
Friend Class FrmCreatePalette
	Inherits System.Windows.Forms.Form
	'--------------------------------------------------------------------------------
	'    Component  : FrmCreatePalette
	'    Project    : CYRAZO
	'    Description: Choose the colours for a new palette
	'--------------------------------------------------------------------------------
	
	Private m_lClrPalette() As Integer
	''' <summary>
	''' Number of leading entries in m_lClrPalette that belong to the palette; the rest of the 256
	''' slots are padding that can still be shown and picked.
	''' </summary>
	Private m_MaxClr As Integer
	''' <summary>
	''' Set only when a swatch's colour is edited; New, Open and a successful save clear it.
	''' </summary>
	Private m_fChanged As Boolean
	
	''' <summary>
	''' Swatch edge in pixels; 16 columns of 24 give 384, which fits the 389-pixel container.
	''' </summary>
	Private Const C_RectSide As Short = 24
	
	
	Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
		Me.Close()
	End Sub
	
	
	Private Sub CMD_NEW_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_NEW.Click
		Dim lClrPalette() As Integer
		GetDefaultColors(lClrPalette)
		' The used count is taken before padding, so the later 256-slot resize does not change it.
		m_MaxClr = UboundLngX(lClrPalette) + 1
		' Padding to 256 slots lets every swatch index from 0 to 255 be read and written without a
		' bounds error.
		ReDim Preserve lClrPalette(255)
		m_lClrPalette = VB6.CopyArray(lClrPalette)
		' Swatches from the previous palette are unloaded before the grid is rebuilt for the new
		' array.
		ClearColors()
		pRenderColours()
		Text1.Text = ""
		ToolTip1.SetToolTip(Text1, "")
		m_fChanged = False
	End Sub
	
	
	Private Sub CMD_OPEN_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OPEN.Click
		Dim sFile As String
		Dim lClrPalette() As Integer
		sFile = pOpenFile("PAL")
		If sFile <> "" Then
			If ReadCyrazoPalFile(sFile, lClrPalette) Then
				m_MaxClr = UboundLngX(lClrPalette) + 1
				ReDim Preserve lClrPalette(255)
				m_lClrPalette = VB6.CopyArray(lClrPalette)
				ClearColors()
				pRenderColours()
				Text1.Text = sFile
				ToolTip1.SetToolTip(Text1, sFile)
				m_fChanged = False
			End If
		End If
	End Sub
	
	
	Private Sub CMD_SAVE_AS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_SAVE_AS.Click
		Dim sFile As String
		Dim lClrPalette() As Integer
		sFile = SaveFileAs("PAL")
		If sFile <> "" Then
			lClrPalette = VB6.CopyArray(m_lClrPalette)
			' Only the used entries go to the file; the working array keeps its 256 slots.
			ReDim Preserve lClrPalette(m_MaxClr - 1)
			If WriteCYRAZOPalFile(sFile, lClrPalette) Then
				Text1.Text = sFile
				ToolTip1.SetToolTip(Text1, sFile)
				m_MaxClr = UboundLngX(lClrPalette) + 1
				m_fChanged = False
			End If
		End If
	End Sub
	
	
	Private Sub FrmCreatePalette_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim sTmp As String
		
		' Each caption or tooltip below is replaced only when the translator returns a non-empty
		' text for the control's Tag key.
		ChangeControlsFont((Me))
		
		Me.KeyPreview = True
		sTmp = g_oTranslator.GetText(Me.Tag)
		If Len(sTmp) Then Me.Text = sTmp
		sTmp = g_oTranslator.GetText(CMD_Close.Tag)
		If Len(sTmp) Then CMD_Close.Text = sTmp
		sTmp = g_oTranslator.GetText(CMD_NEW.Tag)
		If Len(sTmp) Then ToolTip1.SetToolTip(CMD_NEW, sTmp)
		sTmp = g_oTranslator.GetText(CMD_OPEN.Tag)
		If Len(sTmp) Then ToolTip1.SetToolTip(CMD_OPEN, sTmp)
		sTmp = g_oTranslator.GetText(CMD_SAVE_AS.Tag)
		If Len(sTmp) Then ToolTip1.SetToolTip(CMD_SAVE_AS, sTmp)
		
		On Error Resume Next
		_picColor_0.Height = 24
		_picColor_0.Width = 24
		
		' The container stays hidden while its swatches are created and positioned, and is shown
		' again at the end.
		picContainer.Visible = False
		picContainer.Height = 389
		picContainer.Width = 389
		' The form is the container plus 2.5 times its offset on each axis, then it is centred on
		' the primary screen.
		Me.Width = CInt(picContainer.Width + 2.5 * picContainer.Left)
		Me.Height = CInt(picContainer.Height + 2.5 * picContainer.Top)
		Me.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
		Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)
		CMD_Close.Top = CInt(Me.Height - (1.5 * picContainer.Top))
		m_fChanged = False
		' Draws whatever SetPalette stored, so a caller must set the palette before the form loads
		' for it to appear.
		pRenderColours()
		picContainer.Visible = True
	End Sub
	
	
	Public Sub SetPalette(ByRef lClrPalette() As Integer)
		m_MaxClr = UboundLngX(lClrPalette) + 1
		ReDim Preserve lClrPalette(255)
		m_lClrPalette = VB6.CopyArray(lClrPalette)
	End Sub
	
	
	Private Sub pRenderColours()
		On Error Resume Next
		Dim iPos As Short
		Dim LastCLR As Object
		Dim x As Short
		Dim y As Short
		Dim nElem As Short
		Dim nCols As Short
		
		
		nElem = ALen(m_lClrPalette)
		If nElem = -1 Then Exit Sub
		' Columns are the square root rounded up, so for 20 entries the root is about 4.47, it
		' rounds to 4, and the check raises it to 5. For 256 entries the result is 16.
		nCols = nElem ^ 0.5
		'There are no odd side squares, only rectangles
		If nCols < nElem ^ 0.5 Then nCols = nCols + 1
		' Starts at -1 so that index 0, where iPos Mod nCols is 0, lands on row 0.
		LastCLR = -1
		For iPos = 0 To nElem
			If iPos > picColor.Count - 1 Then
				' Swatches past those already loaded are created on demand.
				picColor.Load(iPos)
			End If
			picColor(iPos).BackColor = ColorTranslator.FromOle(pGetCyrazoColor(iPos))
			If (iPos Mod nCols) = 0 Then
				LastCLR = LastCLR + 1
				x = 0
			End If
			picColor(iPos).SetBounds(x * C_RectSide, (LastCLR * C_RectSide), C_RectSide, C_RectSide)
			picColor(iPos).Visible = True
			x = x + 1
		Next iPos
	End Sub
	
	
	Public Function GetColor(ByRef i As Short) As Integer
		' If the index is out of range, the error is skipped and the function returns its default
		' of 0.
		On Error Resume Next
		GetColor = m_lClrPalette(i)
	End Function
	
	
	Private Function pGetCyrazoColor(ByRef i As Short) As Integer
		pGetCyrazoColor = m_lClrPalette(i)
	End Function
	
	
	Private Sub ClearColors()
		On Error Resume Next
		Dim lCount As Short
		
		' Unloads from the highest index down to 1, which keeps swatch 0, the one sized in Load.
		For lCount = picColor.UBound To 1 Step -1
			picColor.Unload(lCount)
		Next lCount
	End Sub
	
	
	Private Sub FrmCreatePalette_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		
	End Sub
	
	Private Sub picColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles picColor.Click
		Dim Index As Short = picColor.GetIndex(eventSender)
		Dim lOldClr As Integer
		
		' Only used entries and the first slot after them can be edited; with 16 used colours,
		' swatches 0 to 16 respond and swatch 18 beeps.
		If Index > m_MaxClr Then
			Beep()
			Exit Sub
		End If
		With cColorPicker1
			.Color = picColor(Index).BackColor
			lOldClr = ColorTranslator.ToOle(picColor(Index).BackColor)
			.ShowDialog(Me)
		End With
		If Not (lOldClr = ColorTranslator.ToOle(cColorPicker1.Color)) Then
			m_fChanged = True
			' Changing the first unused slot extends the palette by one, so with m_MaxClr at 16,
			' editing swatch 16 makes it 17, and the count is capped at 256.
			If Index = m_MaxClr Then
				m_MaxClr = m_MaxClr + 1
				If m_MaxClr > 256 Then m_MaxClr = 256
			End If
		End If
		' The picker's colour is stored even when it is unchanged, and the dirty flag is left
		' alone in that case.
		m_lClrPalette(Index) = ColorTranslator.ToOle(cColorPicker1.Color)
		picColor(Index).BackColor = cColorPicker1.Color
	End Sub
	
	'------------------------------------------------------------------------------------
	'   Cancels if press ESC
	'-------------------------------------------------------------------------------------
	Private Sub picContainer_KeyPress(ByRef KeyAscii As Short)
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Escape
				' Zeroing the key code swallows the Escape press before the form closes.
				KeyAscii = 0
				Me.Close()
		End Select
	End Sub
	
	
	Private Function pOpenFile(ByRef sExt As String) As String
		On Error GoTo L0
		
		Dim sTmp As String
		
		With CommonDialog1Open
			.FileName = ""
			.InitialDirectory = g_sOptDir
			.CheckPathExists = True
			.CheckPathExists = True
			sTmp = g_oTranslator.GetText("OPEN_FILE")
			If sTmp = "" Then sTmp = "Open File"
			.Title = sTmp & " " & sExt
			sTmp = g_oTranslator.GetText("FILES")
			If sTmp = "" Then sTmp = "Files"
			.Filter = sExt & " " & sTmp & " (*." & sExt & ")|*." & sExt
			.ShowDialog()
		End With
		' Returns an empty string if the dialog is cancelled or raises an error.
		pOpenFile = CommonDialog1Open.FileName
		Exit Function
L0: 
		Exit Function
	End Function
	
	
	Private Function SaveFileAs(ByRef sExt As String) As String
		Dim sRes As String
		Dim sTmp As String
		Dim sDefExt As String
		
		sTmp = g_oTranslator.GetText("SAVEFILEAS")
		If sTmp = "" Then sTmp = "Save As..."
		With Me.CommonDialog1Save
			.InitialDirectory = g_sOptDir
			If Me.Text1.Text <> "" Then
				' Offers the current path without its last four characters, which drops a ".PAL"
				' style extension, as the default name.
				.FileName = Mid(Me.Text1.Text, 1, Len(Me.Text1.Text) - 4)
			Else
				.FileName = ""
			End If
			.Title = sTmp
			On Error GoTo L0
			.OverwritePrompt = True
			.CheckPathExists = True
			.CheckPathExists = True
			sDefExt = g_oTranslator.GetText("FILES")
			If sDefExt = "" Then sDefExt = "Files"
			.Filter = sExt & " " & sDefExt & " (*." & sExt & ")|*." & sExt
			If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				sRes = .FileName
			End If
		End With
		
		' The result stays empty when the dialog is not confirmed with OK.
		If sRes <> "" Then
			SaveFileAs = sRes
		End If
		Exit Function
L0: 
		Exit Function
	End Function
	
	
	Private Sub AskForExit(ByRef Cancel As Short)
		Dim sTmp As String
		sTmp = g_oTranslator.GetText("ASK_FOR_EXIT")
		If sTmp = "" Then sTmp = "Are you sure?"
		Select Case MsgBox(sTmp, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "")
			Case MsgBoxResult.No
				' A No answer sets Cancel so the caller keeps the form open.
				Cancel = 1
				Exit Sub
			Case MsgBoxResult.Yes
				
			Case Else
				Exit Sub
		End Select
		Cancel = False
	End Sub
	
	Private Sub FrmCreatePalette_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' The confirmation prompt appears only when there are unsaved colour edits.
		If m_fChanged Then
			AskForExit(Cancel)
			If Cancel = 1 Then Exit Sub
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
End Class
#End If

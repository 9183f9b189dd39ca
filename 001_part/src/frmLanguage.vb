' Lets the user choose the interface language from three fixed entries and saves a changed choice
' through the ini helpers. Load translates the caption and OK button, selects the entry matching
' g_Language and records that index, so OK stays disabled until the selection differs from it. OK
' maps the index back to a language code, writes it only when it changed, then closes; Escape
' closes without writing.
Option Strict Off
Option Explicit On
Friend Class FrmLanguage
	
	''' <summary>
	''' Stays False unless OK wrote a different language, in which case it holds the result of
	''' WriteLanguageToIni.
	''' </summary>
	Public m_fOk As Boolean
	Dim m_InitListIndex As Integer
	
	Private Sub FrmLanguage_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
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
	
    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        Dim Language As String
        Dim oldLanguage As String

        oldLanguage = g_Language
        ' Indexes must follow the order the items are added in Load. Any other index, such as -1,
        ' keeps the old code, so nothing is written.
        Select Case Combo_Language.SelectedIndex
            Case 0 : Language = "ENG"
            Case 1 : Language = "GRE"
            Case 2 : Language = "GER"
            Case Else : Language = oldLanguage
        End Select
        If (oldLanguage = Language) Then
        Else
            m_fOk = WriteLanguageToIni(Language)
            ' This write's result is not checked, so m_fOk reflects only the first write.
            WriteDrawingLanguageToIni(Language)
        End If
        Me.Close()
    End Sub
	
	Private Sub Combo_Language_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo_Language.SelectedIndexChanged
		If m_InitListIndex = Combo_Language.SelectedIndex Then
			CMD_OK.Enabled = False
		Else
			CMD_OK.Enabled = True
		End If
	End Sub
	
	Private Sub FrmLanguage_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		Dim s As String
		Call ChangeControlsFont(Me)

		Me.KeyPreview = True
		s = g_oTranslator.GetText(Me.Tag)
		' A zero length means no translation, so the designer text is kept.
		If Len(s) Then
			Me.Text = s
		End If
		s = g_oTranslator.GetText(Me.CMD_OK.Tag)
		If Len(s) Then
			Me.CMD_OK.Text = s
		End If

		Combo_Language.Items.Clear()
        Combo_Language.Items.Add("English")
		Combo_Language.Items.Add("Greek")
		Combo_Language.Items.Add("German")
		
		' Example: "GER" selects index 2; picking Greek (1) enables OK, which then writes "GRE".
		' Any unknown code shows English.
		Select Case g_Language
			Case "ENG": Combo_Language.SelectedIndex = 0
			Case "GRE": Combo_Language.SelectedIndex = 1
			Case "GER": Combo_Language.SelectedIndex = 2
			Case Else : Combo_Language.SelectedIndex = 0
		End Select
		m_InitListIndex = Combo_Language.SelectedIndex
		' Setting SelectedIndex above raises SelectedIndexChanged before m_InitListIndex is set,
		' which can enable OK, so it is disabled again here.
		CMD_OK.Enabled = False
        On Error Resume Next
	End Sub
End Class

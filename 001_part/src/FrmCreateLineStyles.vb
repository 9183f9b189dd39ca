' Edits a list of line-style definition strings and previews the selected one in the cCyrazo1
' drawing control. Styles arrive through SetLineStyles or an LTP file and are copied into
' m_LineStyles. LoadData then shows them in List1 from index 1, padded with blank rows. Choosing a
' row copies it into TXT_Style and RedrawLine draws it, while Apply writes the edited text back
' into the row and marks the form changed. Save As writes the non-blank rows, and closing with
' unsaved changes asks for confirmation.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class FrmCreateLineStyles
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' LoadData lists elements 1 to UboundStrX, so element 0 is never shown.
    ''' </summary>
    Private m_LineStyles() As String
    Private m_fChanged As Boolean
	''' <summary>
	''' Set while LoadData rebuilds List1, so SelectedIndexChanged ignores the intermediate changes.
	''' </summary>
	Private fStopCnt As Boolean
    ''' <summary>
    ''' Set during RedrawLine, so a DrawingRepainted raised by its own redraw does not call
    ''' RedrawLine again.
    ''' </summary>
    Private fStopEvents As Boolean
    
    Private Sub cCyrazo1_DrawingRepainted(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.DrawingRepaintedEventArgs) Handles cCyrazo1.DrawingRepainted
        If fStopEvents Then Exit Sub
        Call RedrawLine()
    End Sub
	
	Private Sub CMD_Apply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Apply.Click
        ' Only the list row changes, not m_LineStyles, which is why Save As reads from List1.
        VB6.SetItemString(List1, List1.SelectedIndex, TXT_Style.Text)
        m_fChanged = True
        Call RedrawLine()
	End Sub
	
	Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
        Me.Close()
	End Sub
	
	Private Sub CMD_NEW_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_NEW.Click
		' Leaves only element 0, which LoadData never lists.
		ReDim m_LineStyles(0)
		Text1.Text = ""
		ToolTip1.SetToolTip(Text1, "")
		Call LoadData()
	End Sub
	
	Private Sub CMD_OPEN_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OPEN.Click
		Dim sFile As String
		
		sFile = pOpenFile(("LTP"))
		If Not sFile = "" Then
			Dim bRet As Boolean
            Dim sLTPTemp() As String

            ' The ACAD reader is tried first, and the CYRAZO reader is tried on the same file only
            ' if it returns False. A file neither reader accepts leaves the current styles and
            ' file name untouched.
            bRet = ReadACADLineStyles(sFile, sLTPTemp)
            If Not bRet Then
                bRet = ReadCYRAZOLineStyles(sFile, sLTPTemp)
            End If
			
			If bRet = True Then
                m_LineStyles = CType(VB6.CopyArray(sLTPTemp), String())
				Text1.Text = sFile
				ToolTip1.SetToolTip(Text1, sFile)
				Call LoadData()
			End If
		End If
	End Sub
	
	Private Sub CMD_SAVE_AS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_SAVE_AS.Click
		Dim sFile As String
		Dim sLTTPtemp() As String
		Dim i, j As Integer
		
		sFile = SaveFileAs(("LTP"))
		If Not sFile = "" Then
			' The output is 1-based to match what LoadData expects: j counts the non-blank rows
			' and slot 0 stays empty. For example, rows "A", "", "B" give (1)="A" and (2)="B".
			ReDim sLTTPtemp(0)
			For i = 0 To List1.Items.Count() - 1
				If Not Trim(VB6.GetItemString(List1, i)) = "" Then
					j = j + 1
					ReDim Preserve sLTTPtemp(j)
					sLTTPtemp(j) = Trim(VB6.GetItemString(List1, i))
				End If
			Next 
			
			' If every row is blank, nothing is written and m_fChanged keeps its value.
			If j > 0 Then
                If WriteCYRAZOLineStyles(sFile, sLTTPtemp) = True Then
                    Text1.Text = sFile
                    ToolTip1.SetToolTip(Text1, sFile)
                    m_fChanged = False
                End If
			End If
		End If
	End Sub
	
	Private Sub FrmCreateLineStyles_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call ChangeControlsFont(Me)

		Dim Strng As String
        Me.KeyPreview = True

        'CAVAX ----->
        Call cCyrazo1.StartCyrazo()
        cCyrazo1.LockEdit = True
        Call cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.afPropLockEdit, True)
        'CAVAX <-----
		
		Strng = g_oTranslator.GetText(Me.Tag)
		' A nonzero Len converts to True, so a missing translation keeps the designer text.
		If Len(Strng) Then
			Me.Text = Strng
		End If
		
		Strng = g_oTranslator.GetText(CMD_Close.Tag)
		If Len(Strng) Then
			CMD_Close.Text = Strng
		End If
		
		Strng = g_oTranslator.GetText(CMD_NEW.Tag)
		If Len(Strng) Then
            ToolTip1.SetToolTip(CMD_NEW, Strng)
		End If
		
		Strng = g_oTranslator.GetText(CMD_OPEN.Tag)
		If Len(Strng) Then
            ToolTip1.SetToolTip(CMD_OPEN, Strng)
		End If
		
		Strng = g_oTranslator.GetText(CMD_SAVE_AS.Tag)
		If Len(Strng) Then
            ToolTip1.SetToolTip(CMD_SAVE_AS, Strng)
		End If

		' LoadData sets SelectedIndex to 0 after clearing fStopCnt, so the first style is
		' previewed as the form opens.
		Call LoadData()
        On Error Resume Next

        m_fChanged = False
    End Sub
	
	Public Sub SetLineStyles(ByRef sLineStyles() As String)
        ' Only Load, Open and New call LoadData, so styles set after the form has loaded do not
        ' appear until one of those runs.
        m_LineStyles = CType(VB6.CopyArray(sLineStyles), String())
	End Sub
	
	Private Sub LoadData()
		Dim n As Integer
		Dim Ub As Integer
        Ub = UboundStrX(m_LineStyles)
		List1.Items.Clear()
        fStopCnt = True
		For n = 1 To Ub
			List1.Items.Add(m_LineStyles(n))
		Next 
        ' Pads the list to 255 rows in total when there are 255 styles or fewer. For example, 3
        ' styles give 3 filled rows and 252 blank ones.
        For n = Ub + 1 To 255
            List1.Items.Add("")
        Next
        List1.Refresh()
        fStopCnt = False
		List1.SelectedIndex = 0
        m_fChanged = False
	End Sub
	
	
	''' <summary>
	''' FileName is cleared before the dialog opens and read back afterwards whatever the dialog
	''' result. Any error jumps to bye and returns an empty result. With sExt "LTP" and no
	''' translation, the filter is "LTP Files (*.LTP)|*.LTP".
	''' </summary>
	Private Function pOpenFile(ByRef sExt As String) As String
		Dim sLanguage As String
		
        On Error GoTo bye

        With CommonDialog1Open
            .FileName = ""
            .InitialDirectory = g_sOptDir
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True

            sLanguage = g_oTranslator.GetText(("OPEN_FILE"))
            If sLanguage = "" Then
                sLanguage = "Open File"
            End If

            .Title = sLanguage & " " & sExt

            sLanguage = g_oTranslator.GetText(("FILES"))
            If sLanguage = "" Then
                sLanguage = "Files"
            End If

            .Filter = sExt & " " & sLanguage & " (*." & sExt & ")|*." & sExt

            .ShowDialog()
        End With

        pOpenFile = CommonDialog1Open.FileName

        Exit Function
bye:
        Exit Function
	End Function
	
	
	Private Function SaveFileAs(ByRef sExt As String) As String
        Dim sLanguage As String
        Dim RetVal As String

        sLanguage = g_oTranslator.GetText(("SAVEFILEAS"))
        If sLanguage = "" Then
            sLanguage = "Save As..."
        End If

        With CommonDialog1Save
            .InitialDirectory = g_sOptDir
            If Not Text1.Text = "" Then
                ' Drops the last four characters to propose the current name without its
                ' extension, so "styles.LTP" becomes "styles".
                .FileName = Mid(Text1.Text, 1, Len(Text1.Text) - 4)
            Else
                .FileName = ""
            End If
            .Title = sLanguage
            On Error GoTo bye
            .OverwritePrompt = True
            .CheckPathExists = True
            .CheckPathExists = True
            sLanguage = g_oTranslator.GetText(("FILES"))
            If sLanguage = "" Then
                sLanguage = "Files"
            End If
            .Filter = sExt & " " & sLanguage & " (*." & sExt & ")|*." & sExt
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                RetVal = .FileName
            End If
        End With

        ' RetVal is set only when the dialog returns OK, so a cancel leaves the function result
        ' empty.
        If (RetVal <> "") Then
            SaveFileAs = RetVal
            Exit Function
        End If

        Exit Function
bye:
        Exit Function
    End Function	
	
	Private Sub AskForExit(ByRef Cancel As Short)
		Dim sMsg As String
		Dim Msg As Short
		
		sMsg = g_oTranslator.GetText(("ASK_FOR_EXIT"))
		If sMsg = "" Then
			sMsg = "Are you sure?"
		End If
		
		' No sets Cancel to 1 and Yes sets it to 0.
		Msg = MsgBox(sMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "")
		Select Case Msg
			Case MsgBoxResult.No
				Cancel = 1
				Exit Sub
			Case MsgBoxResult.Yes
				Cancel = 0
		End Select
	End Sub
	

	Private Sub FrmCreateLineStyles_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim bCancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If m_fChanged Then
            Dim Cancel As Short = CShort(bCancel)
            Call AskForExit(Cancel)
            ' CBool turns 1 into True, which reaches eventArgs.Cancel and keeps the form open; 0
            ' becomes False and the close goes ahead.
            bCancel = CBool(Cancel)
            If bCancel = 1 Then
                Exit Sub
            End If
        End If
        eventArgs.Cancel = bCancel
	End Sub

    Private Sub FrmCreateLineStyles_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Pairs with StartCyrazo in the Load handler.
        cCyrazo1.EndCyrazo()
    End Sub

	Private Sub List1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List1.SelectedIndexChanged
        If fStopCnt Then Exit Sub
		TXT_Style.Text = VB6.GetItemString(List1, List1.SelectedIndex)
        Call RedrawLine()
	End Sub
	
    Private Sub RedrawLine()
        Dim sStyle As String
        Dim f1 As Single
        Dim f2 As Single
        Dim f3 As Single
        Dim f4 As Single

        fStopEvents = True

        sStyle = TXT_Style.Text
        If (sStyle <> "") Then
            cCyrazo1.SetLineStyle(1, sStyle)
            ' The line is drawn at the vertical middle of the bounds and extends one width beyond
            ' each side. For example, with f2=0, f4=10, f1=0 and f3=4 it runs from x=-10 to x=20
            ' at y=2, so it crosses the whole view.
            Call cCyrazo1.GetBoundsZoom(f2, f1, f4, f3)
            cCyrazo1.PenLineStyleScale = 35
            cCyrazo1.Command = Cyrazo.CyrazoCommand.ftfREDRAW
            cCyrazo1.Draw_Line((f2 - (f4 - f2)), (f1 + ((f3 - f1) / 2)), (f4 + (f4 - f2)), (f1 + ((f3 - f1) / 2)), 0, 1, 1)
        Else
            ' An empty style only repaints the view, without drawing a line.
            cCyrazo1.Command = Cyrazo.CyrazoCommand.ftfREDRAW
        End If

        fStopEvents = False
    End Sub
End Class

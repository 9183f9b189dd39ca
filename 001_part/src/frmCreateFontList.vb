' A dialog for building a list of font names that share one character-set number, and for loading
' and saving that list as an FNT file. The list lives in m_FontNames (1-based, slot 0 unused) and
' m_CharSet. LoadData turns them into the character-set combo and a checklist of installed font
' families, ticking the names that match. New resets the list, Open fills it through
' ReadCYRAZOFonts, and Save As writes the ticked names with the combo's number through
' WriteCYRAZOFonts. m_fChanged is raised by ticking fonts or picking a character set, cleared by
' LoadData and by a successful save, and makes closing ask for confirmation.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class FrmCreateFontList

	''' <summary>
	''' 1-based, like the arrays built in Save As; LoadData treats a count of zero from UboundStrX
	''' as an empty list.
	''' </summary>
	Private m_FontNames() As String
	''' <summary>
	''' Character-set number, matched against the leading number of each combo item by
	''' SelectDrawingLanguage.
	''' </summary>
	Private m_CharSet As Integer
	Private m_MaxFonts As Integer
	Private m_fChanged As Boolean
	''' <summary>
	''' Set while LoadData ticks items itself, so List1_ItemCheck neither counts nor marks the list
	''' as changed.
	''' </summary>
	Private fStopCnt As Boolean

	Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
		Me.Close()
	End Sub

	Private Sub CMD_NEW_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_NEW.Click
		' Leaving only the unused slot 0 makes LoadData take its empty-list branch, which shows
		' every font family unticked.
		ReDim m_FontNames(0)
		m_CharSet = Val(g_DrawingLanguage)
		Text1.Text = ""
        ToolTip1.SetToolTip(Text1, "")

		Call LoadData()

	End Sub

	Private Sub CMD_OPEN_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OPEN.Click
		Dim sFileName As String
		Dim sFontNames() As String
		Dim lFontsSet() As Integer
		sFileName = pOpenFile("FNT")
		If sFileName <> "" Then
			' Una vez seleccionado el archivo
			' 1. Leeremos las fuentes del archivo
			If ReadCYRAZOFonts(sFileName, sFontNames, lFontsSet) Then
				m_FontNames = VB6.CopyArray(sFontNames)
				' Only the first entry's character set is kept; the arrays are expected to hold at
				' least index 1.
				m_CharSet = lFontsSet(1)
				Text1.Text = sFileName
                ToolTip1.SetToolTip(Text1, sFileName)
				Call LoadData()
			End If
		End If

	End Sub

	Private Sub CMD_SAVE_AS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_SAVE_AS.Click
		Dim sFileName As String
		Dim i As Integer
		Dim z As Integer
		Dim sFontNames() As String
		Dim lFontsSet() As Integer
		sFileName = SaveFileAs("FNT")
		If sFileName <> "" Then
			' Una vez seleccionado el nombre del archivo
			' 1. Escribimos el archivo con los datos
			ReDim sFontNames(0)
			ReDim lFontsSet(0)
			' Each ticked font gets the next 1-based slot, and z ends as the count. Val reads the
			' combo's leading number, so "204 Cyrillic CP1251 Cyr" is stored as 204 for every
			' font.
			For i = 0 To (List1.Items.Count - 1)
				If List1.GetItemChecked(i) Then
					z = z + 1
					ReDim Preserve sFontNames(z)
					ReDim Preserve lFontsSet(z)
					sFontNames(z) = VB6.GetItemString(List1, i)
					lFontsSet(z) = Val(Combo_DrawingLanguage.Text)
				End If
			Next
            ' With no font ticked nothing is written, Text1 keeps its old name and m_fChanged
            ' stays set.
            If z > 0 Then
                If WriteCYRAZOFonts(sFileName, sFontNames, lFontsSet) Then
                    Text1.Text = sFileName
                    ToolTip1.SetToolTip(Text1, sFileName)
                    m_fChanged = False
                End If
            End If
        End If

    End Sub

    Private Sub FrmCreateFontList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sCaption As String
        ChangeControlsFont(Me)
        Me.KeyPreview = True

        ' Override from language file
        sCaption = g_oTranslator.GetText(Me.Tag)
        ' A non-zero length means the translator returned text; otherwise the caption set on the
        ' control stays.
        If Len(sCaption) Then
            Me.Text = sCaption
        End If

        ' Override command captions & tooltips from language file
        sCaption = g_oTranslator.GetText(CMD_Close.Tag)
        If Len(sCaption) Then
            CMD_Close.Text = sCaption
        End If
        sCaption = g_oTranslator.GetText(CMD_NEW.Tag)
        If Len(sCaption) Then
            ToolTip1.SetToolTip(CMD_NEW, sCaption)
        End If
        sCaption = g_oTranslator.GetText(CMD_OPEN.Tag)
        If Len(sCaption) Then
            ToolTip1.SetToolTip(CMD_OPEN, sCaption)
        End If
        sCaption = g_oTranslator.GetText(CMD_SAVE_AS.Tag)
        If Len(sCaption) Then
            ToolTip1.SetToolTip(CMD_SAVE_AS, sCaption)
        End If

        ' Override form controls from language file
        sCaption = g_oTranslator.GetText(Label_DrawingLanguage.Tag)
        If Len(sCaption) Then
            Label_DrawingLanguage.Text = sCaption
        End If
        sCaption = g_oTranslator.GetText(Label_SelectedFonts.Tag)
        If Len(sCaption) Then
            Label_SelectedFonts.Text = sCaption
        End If

        ' LoadData also clears m_fChanged, so the setup done while loading does not count as a
        ' change.
        Call LoadData()

        On Error Resume Next

        m_fChanged = False

    End Sub

    Public Sub SetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Integer)
        ' Called before the form loads, this list is what the Load handler's call to LoadData
        ' displays.
        m_FontNames = VB6.CopyArray(sFonts)
        m_CharSet = lFontsSet(1)
    End Sub

    Private Sub LoadData()

        Dim i As Integer
        Dim z As Integer
        Dim o As Integer
        Dim ItmX As Integer
        Dim [oF] As System.Drawing.FontFamily

        m_fChanged = False

        Combo_DrawingLanguage.Items.Clear()
        Combo_DrawingLanguage.Items.Add("0 Western (Latin 1)")
        Combo_DrawingLanguage.Items.Add("1 Default")
        Combo_DrawingLanguage.Items.Add("2 Symbol")
        Combo_DrawingLanguage.Items.Add("77 Mac")
        Combo_DrawingLanguage.Items.Add("128 Japanese")
        Combo_DrawingLanguage.Items.Add("129 Hangeul")
        Combo_DrawingLanguage.Items.Add("130 Hangeul (Johab)")
        Combo_DrawingLanguage.Items.Add("134 Chinese_GB2312")
        Combo_DrawingLanguage.Items.Add("136 Chinese_BIG5")
        Combo_DrawingLanguage.Items.Add("161 Greek CP1253 Greek")
        Combo_DrawingLanguage.Items.Add("162 Turkish (Latin 5) CP1254 Tur")
        Combo_DrawingLanguage.Items.Add("163 Vietnamese CP1258 Viet")
        Combo_DrawingLanguage.Items.Add("177 Hebrew CP1255 (Hebrew)")
        Combo_DrawingLanguage.Items.Add("178 Arabic CP1256 (Arabic)")
        Combo_DrawingLanguage.Items.Add("186 Baltic CP1257 Baltic")
        Combo_DrawingLanguage.Items.Add("204 Cyrillic CP1251 Cyr")
        Combo_DrawingLanguage.Items.Add("222 Thai CP874 Thai")
        Combo_DrawingLanguage.Items.Add("238 Central (Eastern) European (Latin 2) CP1250 CE")
        Combo_DrawingLanguage.Items.Add("255 OEM/DOS ")

        z = UboundStrX(m_FontNames)
        If z = 0 Then
            ' An empty list takes its character set from the global drawing language instead of
            ' m_CharSet.
            Combo_DrawingLanguage.SelectedIndex = SelectDrawingLanguage(g_DrawingLanguage)
            Me.m_CharSet = Val(g_DrawingLanguage)
            List1.Items.Clear()
            TXT_Selected.Text = "0"
            For Each [oF] In System.Drawing.FontFamily.Families
                List1.Items.Add([oF].Name)
            Next
        Else

            ' Str puts a leading space before positive numbers, which Trim removes before the
            ' lookup.
            Combo_DrawingLanguage.SelectedIndex = SelectDrawingLanguage(Trim(Str(m_CharSet)))
            List1.Items.Clear()
            For Each [oF] In System.Drawing.FontFamily.Families
                ' Family names starting with "@" are left out of this list.
                If Mid([oF].Name, 1, 1) <> "@" Then
                    List1.Items.Add([oF].Name)
                End If
            Next

            fStopCnt = True

            o = 0
            ' Names match when they are equal after trimming and upper-casing. o counts matches,
            ' not ticked rows, so a name that appears twice in m_FontNames adds 2 while ticking
            ' one row.
            For ItmX = 0 To (List1.Items.Count - 1)
                For i = 1 To z
                    If Trim(UCase(VB6.GetItemString(List1, ItmX))) = Trim(UCase(m_FontNames(i))) Then
                        List1.SetItemChecked(ItmX, True)
                        o = o + 1
                    End If
                Next
            Next

            TXT_Selected.Text = CStr(o)

            fStopCnt = False

            List1.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Returns the first index whose leading number equals Val(sDrawingLang), for example "204"
    ''' gives 15. With no match, result stays 0, which selects "0 Western (Latin 1)".
    ''' </summary>
    Private Function SelectDrawingLanguage(ByRef sDrawingLang As String) As Integer
        Dim i As Integer
        Dim result As Integer
        For i = 0 To (Combo_DrawingLanguage.Items.Count - 1)
            If Val(VB6.GetItemString(Combo_DrawingLanguage, i)) = Val(sDrawingLang) Then
                result = i
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The dialog result is not checked, so the caller treats an empty FileName as no choice. An
    ''' error jumps past the Return, and the function returns Nothing, which the caller's test
    ''' against "" treats as no file.
    ''' </summary>
    Private Function pOpenFile(ByRef sExt As String) As String
        On Error GoTo hError
        Dim sTitle As String
        With CommonDialog1Open
            .FileName = ""
            .InitialDirectory = g_sOptDir
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            ' Lanzamos el dialogo de apertura y nos devolvera el FullPathName
            sTitle = g_oTranslator.GetText("OPEN_FILE")
            If sTitle = "" Then sTitle = "Open File"
            .Title = sTitle & " " & sExt
            sTitle = g_oTranslator.GetText("FILES")
            If sTitle = "" Then sTitle = "Files"
            .Filter = sExt & " " & sTitle & " (*." & sExt & ")|*." & sExt
            .ShowDialog()
        End With
        Return CommonDialog1Open.FileName
hError:
    End Function

    Private Function SaveFileAs(ByRef sExt As String) As String
        Dim sTitle As String
        Dim sFilter As String
        Dim sFileName As String
        sTitle = g_oTranslator.GetText("SAVEFILEAS")
        If sTitle = "" Then sTitle = "Save As..."
        With CommonDialog1Save
            .InitialDirectory = g_sOptDir
            If Text1.Text <> "" Then
                ' Drops the last four characters, so "C:\x\fonts.FNT" is offered as "C:\x\fonts".
                ' This relies on Text1 holding a path with a four-character extension.
                .FileName = Mid(Text1.Text, 1, Len(Text1.Text) - 4)
            Else
                .FileName = ""
            End If
            .Title = sTitle
            On Error GoTo hError
            .OverwritePrompt = True
            .CheckPathExists = True
            .CheckPathExists = True
            sTitle = g_oTranslator.GetText("FILES")
            If sTitle = "" Then sTitle = "Files"
            .Filter = sExt & " " & sTitle & " (*." & sExt & ")|*." & sExt
            ' The name is taken only on OK. A cancel or an error leaves the result empty, and Save
            ' As then writes nothing.
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                sFileName = .FileName
            End If
        End With
        If sFileName <> "" Then Return sFileName
        Return ""
hError:
    End Function


    ''' <summary>
    ''' Cancel is set to 1 when the user answers No and to 0 when the user answers Yes.
    ''' </summary>
    Private Sub AskForExit(ByRef Cancel As Short)
        ' Comprobamos si el dibujo ha sido modificado y si es así
        ' le preguntamos si está seguro de querer salir...
        Dim sMsg As String
        sMsg = g_oTranslator.GetText("ASK_FOR_EXIT")
        If sMsg = "" Then sMsg = "Are you sure?"
        Select Case MsgBox(sMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "")
            Case MsgBoxResult.No
                Cancel = 1
            Case MsgBoxResult.Yes
                Cancel = 0
        End Select
    End Sub

	Private Sub FrmCreateFontList_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' Confirmation is asked only when there are unsaved changes; otherwise the close goes
		' ahead with its original Cancel value.
		If m_fChanged Then
			AskForExit(Cancel)
			If Cancel = 1 Then Exit Sub
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
    Private Sub List1_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles List1.ItemCheck
        Dim ItmX As Integer
        Dim z As Integer
        ' ItemCheck fires before the item's state changes. The clicked item is therefore counted
        ' from NewValue and the others from GetItemChecked.
        If fStopCnt Then Exit Sub
        m_fChanged = True
        For ItmX = 0 To (List1.Items.Count - 1)
            If ItmX = eventArgs.Index Then
                If eventArgs.NewValue <> CheckState.Unchecked Then z = z + 1
            ElseIf List1.GetItemChecked(ItmX) Then
                z = z + 1
            End If
        Next
        TXT_Selected.Text = CStr(z)
    End Sub

    Private Sub Combo_DrawingLanguage_SelectionChangeCommitted(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo_DrawingLanguage.SelectionChangeCommitted
        ' Save As reads the character set from the combo text when saving, so this flag is the
        ' only record of the change here.
        m_fChanged = True
    End Sub
End Class

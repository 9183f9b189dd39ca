''' <summary>
''' A selection dialog that lists command names with their descriptions from a language-specific INI
''' file and hands the chosen name back through the public m_Command field when it closes. Load
''' translates the captions, sets fixed sizes and calls LoadData to fill the ListView, and Resize
''' then lays out the list and buttons. The OK button, a double-click and Enter all go through
''' CMD_OK_Click. Cancel sets m_Command to an empty string, while Escape closes the dialog and
''' leaves m_Command as it was.
''' </summary>
Friend Class FrmList
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read by the caller after the dialog closes. An empty string means no command was chosen.
    ''' </summary>
    Public m_Command As String

    Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
        m_Command = ""
        Me.Close()
    End Sub

    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        Dim i As Short = -1
        Dim sCmd As String = ""
        ' If no item has focus, FocusedItem is Nothing and both lookups fail. Execution resumes
        ' past each failure, sCmd stays empty, and m_Command becomes "".
        On Error Resume Next
        i = ListView1.FocusedItem.Index
        sCmd = ListView1.Items.Item(i).SubItems(0).Text
        ' The NONE and LIST entries count as picking no command.
        If sCmd = "NONE" Or sCmd = "LIST" Then
            sCmd = ""
        End If
        m_Command = sCmd
        Me.Close()
    End Sub

  Private Sub FrmList_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    ' KeyPreview is set in Load, so the form sees keys before the list does. 27 is Escape. Setting
    ' KeyAscii to 0 makes the key count as handled.
    Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
    Select Case KeyAscii
    Case 27
        KeyAscii = 0
        Me.Close()
    Case System.Windows.Forms.Keys.Enter
        CMD_OK_Click(CMD_OK, New System.EventArgs())
        KeyAscii = 0
    End Select
    eventArgs.KeyChar = Chr(KeyAscii)
    If KeyAscii = 0 Then
      eventArgs.Handled = True
    End If
  End Sub

    Private Sub FrmList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim tmp As String
        ChangeControlsFont(Me)
        Me.KeyPreview = True
        ' Each control's Tag is the lookup key. The title changes only when a translation exists,
        ' and the buttons fall back to English captions.
        tmp = g_oTranslator.GetText(Me.Tag)
        If Len(tmp) Then Me.Text = tmp
        tmp = g_oTranslator.GetText(CMD_OK.Tag)
        If tmp = "" Then tmp = "OK"
        CMD_OK.Text = tmp
        tmp = g_oTranslator.GetText(CMD_Cancel.Tag)
        If tmp = "" Then tmp = "Cancel"
        CMD_Cancel.Text = tmp
        tmp = g_oTranslator.GetText(ListView1.Columns.Item(0).Tag)
        If tmp <> "" Then ListView1.Columns.Item(0).Text = tmp
        tmp = g_oTranslator.GetText(ListView1.Columns.Item(1).Tag)
        If tmp <> "" Then ListView1.Columns.Item(1).Text = tmp


        ListView1.Width = 600
        ListView1.Height = 319
        Me.Width = 624
        Me.Height = 398
        CMD_OK.Width = 73
        CMD_OK.Height = 25
        CMD_Cancel.Width = 73
        CMD_Cancel.Height = 25
        LoadData()
        On Error Resume Next
    End Sub
    Private Sub LoadData()
        Dim oIni As cIni
        Dim sFile As String
        Dim i As Short
        Dim count As Short
        Dim tstr As String
        Dim pos As Short
        Dim szSections(,) As String
        Dim Lines As Short
        On Error Resume Next

        oIni = New cIni
        ' Uses the file for the current language and falls back to the ENG file when that one is
        ' missing.
        sFile = g_sOptDir & "Messages\CyrazoCommands-" & g_Language & ".ini"
        If Not IsFile(sFile) Then sFile = g_sOptDir & "Messages\CyrazoCommands-ENG.ini"
        With oIni
            .IniRegister(sFile)
            .SetSection("CyrazoCommand")
            ' The loop below reads row 0 of szSections as the entry name and row 1 as its
            ' description.
            Lines = .GetSectEntriesEx(szSections)
        End With
        oIni = Nothing
        count = ListView1.Items.Count
        ' The list is cleared first, so item i - 1 in the loop is always the entry just added.
        If count Then ListView1.Items.Clear()

        For i = 1 To Lines
            tstr = Trim(UCase(szSections(0, i - 1)))
            pos = InStr(tstr, "_C")
            ' The name is cut at the first "_C" unless that appears at the very start. For
            ' example, "open_c1" becomes "OPEN_C1", InStr gives 5, and the name becomes "OPEN".
            If pos > 1 Then tstr = Mid(tstr, 1, pos - 1)
            ListView1.Items.Add(tstr)
            ListView1.Items.Item(i - 1).SubItems.Add(szSections(1, i - 1))
        Next i
    End Sub

    Private Sub FrmList_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        'move listview
        ListView1.SetBounds(0, 0, Me.Width - 20, Me.Height - 60 - CMD_OK.Height)
        CMD_OK.Top = ListView1.Height + 10
        CMD_Cancel.Top = ListView1.Height + 10
        CMD_OK.Left = ListView1.Width - 160
        CMD_Cancel.Left = ListView1.Width - 80
    End Sub



    ''' <summary>
    ''' A double-click accepts the item just like OK.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles ListView1.DoubleClick
        CMD_OK_Click(CMD_OK, New System.EventArgs())
    End Sub

    Private Sub ListView1_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles ListView1.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
        Case System.Windows.Forms.Keys.Return
            CMD_OK_Click(CMD_OK, New System.EventArgs())
            KeyAscii = 0
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

End Class

' Shows nine recent-file slots from the shared g_RecentFiles array in a two-column grid and lets
' the user pick one or blank them all. On load the captions are translated, configureGrid builds
' the columns and LoadData fills them, so grid row index i always shows g_RecentFiles(i + 1). The
' chosen path is stored in m_File by the OK button, the Enter key or a double click, and the form
' then closes. OK and Enter close it only when the path is not blank. Clear writes empty strings
' back into the shared array and redraws the grid.
Imports VB = Microsoft.VisualBasic
Imports WF = System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Imports System
Imports Microsoft.VisualBasic.FileIO.FileSystem

Friend Class FrmRecentFiles
    Inherits System.Windows.Forms.Form

#Region "Variables"
    '--------------------------------------
    'Variables
    '--------------------------------------
    Public m_File As String
#End Region

    Private Sub FrmRecentFiles_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any runtime error below is skipped and the next statement runs, so a failure in one
        ' caption or layout step doesn't stop the form from loading.
        On Error Resume Next
        Dim txt As String

        Call ChangeControlsFont(Me)
        ' Lets FrmRecentFiles_KeyPress see Escape and Enter even when the grid has focus.
        Me.KeyPreview = True

        txt = g_oTranslator.GetText("FrmRecentFiles_Caption")
        ' Each caption falls back to an English default when the translator returns an empty
        ' string.
        If txt = "" Then txt = "Recent files"
        Me.Text = txt

        txt = g_oTranslator.GetText("FrmRecentFiles_OK")
        If txt = "" Then txt = "OK"
        Me.CMD_OK.Text = txt

        txt = g_oTranslator.GetText("FrmRecentFiles_Close")
        If txt = "" Then txt = "Close"
        Me.CMD_Close.Text = txt

        txt = g_oTranslator.GetText("FrmRecentFiles_Clear")
        If txt = "" Then txt = "Clear"
        Me.CMD_Clear.Text = txt

        ' configureGrid must run first, because LoadData writes cells 0 and 1, which exist only
        ' after both columns are added.
        configureGrid()
        LoadData()

        'the form will always show in the same size
        Me.Width = 539
        Me.Height = 290
        Me.DataGridView1.Width = 523
        Me.DataGridView1.Height = 201
        Me.CMD_Clear.Location = New System.Drawing.Point(8, 209)
        Me.CMD_Clear.Width = 97
        Me.CMD_Clear.Height = 25
        Me.CMD_OK.Location = New System.Drawing.Point(376, 209)
        Me.CMD_OK.Width = 65
        Me.CMD_OK.Height = 25
        ' Set here, after LoadData, so OK stays off until the user changes the selection and
        ' SelectionChanged turns it on.
        Me.CMD_OK.Enabled = False
        Me.CMD_Close.Location = New System.Drawing.Point(448, 209)
        Me.CMD_Close.Width = 65
        Me.CMD_Close.Height = 25
    End Sub

    ''' <summary>
    ''' Empties slots 1 to 9 of the shared g_RecentFiles, so the change outlasts this form, then
    ''' rebuilds the rows the same way LoadData does. Rows.Clear comes first so the grid doesn't
    ''' grow to eighteen rows.
    ''' </summary>
    Public Sub ClearData()
        Dim row As Integer
        Dim numRows As Integer
        Dim i As Integer
        Dim oFont As System.Drawing.Font

        oFont = Me.Font

        'set the number of rows
        numRows = 9

        With Me.DataGridView1
            .Rows.Clear()
            'set the data rows
            For row = 1 To numRows
                g_RecentFiles(row) = ""
                'add the row to the grid
                i = Me.DataGridView1.Rows.Add()
                .AutoResizeRow(i)
                'write some text in the first column
                .Rows.Item(i).Cells.Item(0).Value = VB6.Format(row, "")
                .Rows(i).Cells.Item(0).Style.Font = oFont
                'write some text in the second column
                .Rows.Item(i).Cells.Item(1).Value = g_RecentFiles(row)
                .Rows(i).Cells.Item(1).Style.Font = oFont
            Next row
        End With
    End Sub

    ''' <summary>
    ''' Appends nine rows without clearing, so it expects an empty grid. Grid index i maps to slot i
    ''' + 1 because g_RecentFiles is read from 1 to 9.
    ''' </summary>
    Public Sub LoadData()
        Dim row As Integer
        Dim numRows As Integer
        Dim i As Integer
        Dim oFont As System.Drawing.Font

        oFont = Me.Font

        'set the number of rows
        numRows = 9

        With Me.DataGridView1
            'set the data rows
            For row = 1 To numRows
                'add the row to the grid
                i = Me.DataGridView1.Rows.Add()
                .AutoResizeRow(i)
                'write some text in the first column
                .Rows.Item(i).Cells.Item(0).Value = VB6.Format(row, "")
                .Rows(i).Cells.Item(0).Style.Font = oFont
                'write some text in the second column
                .Rows.Item(i).Cells.Item(1).Value = g_RecentFiles(row)
                .Rows(i).Cells.Item(1).Style.Font = oFont
            Next row
        End With
    End Sub
    Private Sub CMD_Clear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Clear.Click
        ClearData()
    End Sub

    Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
        Me.Close()
    End Sub

    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        ' RowIndex is 0-based, so the first grid row reads slot 1. Trimming makes a slot holding
        ' only spaces count as empty, and then the form stays open.
        m_File = Trim(g_RecentFiles(Me.DataGridView1.CurrentCell.RowIndex + 1))
        If m_File <> "" Then
            'unload the form
            Me.Close()
        End If
    End Sub

    Private Sub configureGrid()
        Dim oFont As System.Drawing.Font
        Dim tc As WF.DataGridViewColumn
        Dim txt As String

        oFont = Me.Font
        With Me.DataGridView1
            ' Set property values appropriate for read-only rows.
            .ColumnHeadersDefaultCellStyle.Alignment = WF.DataGridViewContentAlignment.MiddleCenter
            .Font = oFont
            ' Typed edits change only the grid cells. OK and double click read g_RecentFiles, not
            ' the cell values.
            .EditMode = WF.DataGridViewEditMode.EditOnKeystroke
            ' Keeps the grid at exactly nine rows, with no trailing new-row whose index would
            ' point past slot 9.
            .AllowUserToAddRows = False
            .Width = 523

            'the index column
            txt = g_oTranslator.GetText("FrmRecentFiles_Index")
            If txt = "" Then txt = "Index"

            tc = New WF.DataGridViewTextBoxColumn
            With tc
                .HeaderText = txt
                .Width = 40
                .Tag = txt
                ' Name and Tag take the translated header text, so they differ per language.
                .Name = txt
                .Resizable = WF.DataGridViewTriState.True
                .DefaultCellStyle.Alignment = WF.DataGridViewContentAlignment.MiddleCenter
            End With
            .Columns.Add(tc)

            'the path column
            txt = g_oTranslator.GetText("FrmRecentFiles_Path")
            If txt = "" Then txt = "Path file name"
            tc = New WF.DataGridViewTextBoxColumn
            With tc
                .HeaderText = txt
                .Width = 440
                .Tag = txt
                .Name = txt
                .Resizable = WF.DataGridViewTriState.True
                .DefaultCellStyle.Alignment = WF.DataGridViewContentAlignment.MiddleLeft
            End With
            .Columns.Add(tc)
        End With
    End Sub

    Private Sub FrmRecentFiles_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Keys.Escape and Keys.Return equal the character codes 27 and 13, so they can be compared
        ' with the typed character's code.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                ' A zero code marks Escape as handled below so the character goes no further.
                ' Enter keeps its code and reaches the grid.
                KeyAscii = 0
                Me.Close()
            Case System.Windows.Forms.Keys.Return
                Call CMD_OK_Click(CMD_OK, New System.EventArgs())
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' Unlike OK, the path isn't trimmed, and the form closes even when the slot is empty,
        ' leaving m_File empty.
        Me.m_File = g_RecentFiles(e.RowIndex + 1)
        Me.Close()
    End Sub

    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        ' Any selection change enables OK, and nothing disables it again while the form is open.
        Me.CMD_OK.Enabled = True
    End Sub

End Class

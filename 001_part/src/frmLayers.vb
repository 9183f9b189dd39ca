' Edits the names and three flag bits of the layers held by m_Cyrazo in a five-column grid. Load
' sets captions with English fallbacks, builds the columns, then fills one row per layer from
' GetLayers. Apply rebuilds the name and state arrays from the rows in order and hands them to
' SetLayers; OK applies and closes. Apply is enabled by starting a cell edit or by clicking a flag
' column header. The caller must set m_Cyrazo before the form loads, and closing clears it.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
''' <summary>
''' Shows the layers of m_Cyrazo in a grid and writes edits back. Cells are read by position: 0
''' Layer, 1 Name, 2 Hidden, 3 Locked, 4 Not Printable.
''' </summary>
Friend Class frmLayers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be assigned before the form is shown; LoadData and Apply return at once while it is
    ''' Nothing.
    ''' </summary>
    Public m_Cyrazo As Cyrazo.cCyrazo

    Private Sub frmLayers_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim s As String
        Call ChangeControlsFont(Me)
        Me.KeyPreview = True

        s = g_oTranslator.GetText("FormLayers_Caption")
        If s = "" Then s = "Layers"
        Me.Text = s

        s = g_oTranslator.GetText("FormLayers_OK")
        If s = "" Then s = "OK"
        CMD_OK.Text = s

        s = g_oTranslator.GetText("FormLayers_Close")
        If s = "" Then s = "Close"
        CMD_Close.Text = s

        s = g_oTranslator.GetText("FormLayers_Apply")
        If s = "" Then s = "Apply"
        CMD_APPLY.Text = s

        CMD_APPLY.Enabled = False

        Me.Width = 528
        Me.Height = 332

        ' Columns must exist before LoadData writes cells by index 0 to 4.
        Call configureGrid()
        Call LoadData()
    End Sub

    ''' <summary>
    ''' Rows are appended to whatever the grid already holds; the grid is not cleared first.
    ''' </summary>
    Public Sub LoadData()
        Dim i As Integer
        Dim item As Integer
        Dim name() As String
        Dim state() As Short
        Dim font As System.Drawing.Font = Me.Font
        Dim row As Integer

        If m_Cyrazo Is Nothing Then Exit Sub

        ' The returned count sets how many rows are added, and both arrays are read up to that
        ' count.
        i = m_Cyrazo.GetLayers(name, state)
        With DataGridView1
            For row = 0 To i - 1
                item = Me.DataGridView1.Rows.Add()
                .AutoResizeRow(item)

                ' The Layer cell shows the zero-based row position, not a value returned by
                ' GetLayers.
                .Rows(item).Cells(0).Value = VB6.Format(row)
                .Rows(item).Cells(0).Style.Font = font

                .Rows(item).Cells(1).Value = name(row)
                .Rows(item).Cells(1).Style.Font = font

                ' Example: state 5 (1 + 4) checks Hidden and Not Printable and leaves Locked
                ' unchecked.
                If (state(row) And 1) = 1 Then
                    .Rows(item).Cells(2).Value = True
                Else
                    .Rows(item).Cells(2).Value = False
                End If

                If (state(row) And 2) = 2 Then
                    .Rows(item).Cells(3).Value = True
                Else
                    .Rows(item).Cells(3).Value = False
                End If

                If (state(row) And 4) = 4 Then
                    .Rows(item).Cells(4).Value = True
                Else
                    .Rows(item).Cells(4).Value = False
                End If
            Next
        End With
    End Sub

    Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
        Me.Close()
    End Sub

    Private Sub CMD_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_OK.Click
        ' Apply runs even while its button is disabled, so OK always writes the grid back.
        CMD_Apply_Click(CMD_APPLY, New System.EventArgs())
        Me.Close()
    End Sub

    Private Sub CMD_Apply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_APPLY.Click
        Dim i As Integer
        Dim name() As String
        Dim state() As Short
        Dim brush As Boolean

        If m_Cyrazo Is Nothing Then Exit Sub

        With DataGridView1
            ' Each state element starts at 0, so only checked boxes add bits. A name stays Nothing
            ' when its cell is empty.
            ReDim name(.Rows.Count - 1)
            ReDim state(.Rows.Count - 1)
            For i = 0 To .Rows.Count - 1
                If .Rows(i).Cells(1).Value Is Nothing = False Then
                    name(i) = Trim(.Rows(i).Cells(1).Value.ToString)
                End If

                ' Hidden sets bit 1, Locked bit 2, Not Printable bit 4; for example, Hidden with
                ' Locked gives 3.
                brush = (.Rows(i).Cells(2).Value = True)
                If brush Then state(i) = state(i) Or 1

                brush = (.Rows(i).Cells(3).Value = True)
                If brush Then state(i) = state(i) Or 2

                brush = (.Rows(i).Cells(4).Value = True)
                If brush Then state(i) = state(i) Or 4
            Next
            ' Row order becomes layer order, matching the positions LoadData read.
            m_Cyrazo.SetLayers(name, state)
        End With
    End Sub

    ''' <summary>
    ''' The column Name and Tag hold the translated text, so other code reaches cells by column
    ''' index rather than by name.
    ''' </summary>
    Private Sub configureGrid()
        DataGridView1.Width = 512
        DataGridView1.Height = 246

        Dim font As System.Drawing.Font = Me.Font
        Dim column As DataGridViewColumn
        Dim text As String

        With DataGridView1
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Font = font
            .EditMode = DataGridViewEditMode.EditOnKeystroke
            .AllowUserToAddRows = False
            .Width = 510

            text = g_oTranslator.GetText("FormLayers_Layer")
            If text = "" Then text = "Layer"
            column = New DataGridViewTextBoxColumn
            column.HeaderText = text
            column.Width = 40
            column.Tag = text
            column.Name = text
            column.Resizable = DataGridViewTriState.True
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns.Add(column)

            text = g_oTranslator.GetText("FormLayers_Name")
            If text = "" Then text = "Name"
            column = New DataGridViewTextBoxColumn
            column.HeaderText = text
            column.Width = 150
            column.Tag = text
            column.Name = text
            column.Resizable = DataGridViewTriState.True
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns.Add(column)

            text = g_oTranslator.GetText("FormLayers_Hidden")
            If text = "" Then text = "Hidden"
            column = New DataGridViewCheckBoxColumn
            column.HeaderText = text
            column.Width = 87
            column.Tag = text
            column.Name = text
            column.Resizable = DataGridViewTriState.True
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns.Add(column)

            text = g_oTranslator.GetText("FormLayers_Locked")
            If text = "" Then text = "Locked"
            column = New DataGridViewCheckBoxColumn
            column.HeaderText = text
            column.Width = 87
            column.Tag = text
            column.Name = text
            column.Resizable = DataGridViewTriState.True
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns.Add(column)

            text = g_oTranslator.GetText("FormLayers_NotPrintable")
            If text = "" Then text = "Not Printable"
            column = New DataGridViewCheckBoxColumn
            column.HeaderText = text
            column.Width = 87
            column.Tag = text
            column.Name = text
            column.Resizable = DataGridViewTriState.True
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns.Add(column)
        End With
    End Sub

    Private Function iconIndexForKey(ByVal sKey As String)
        iconIndexForKey = ilsIcons.Images.Item(sKey)
    End Function

    ''' <summary>
    ''' True becomes False and any other value, including an empty cell, becomes True; the change
    ''' also enables Apply.
    ''' </summary>
    Private Sub toggleCompletion(ByVal lRow As Integer, ByVal lCol As Integer)
        Dim bNewState As Boolean
        bNewState = Not (DataGridView1.Rows(lRow).Cells(lCol).Value = True)
        DataGridView1.Rows(lRow).Cells(lCol).Value = IIf(bNewState, True, False)
        CMD_APPLY.Enabled = True
    End Sub

    Private Sub frmLayers_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_Cyrazo = Nothing
    End Sub

    ''' <summary>
    ''' Apply is enabled as soon as editing starts, even if the value ends up unchanged.
    ''' </summary>
    Private Sub DataGridView1_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DataGridView1.CellBeginEdit
        CMD_APPLY.Enabled = True
    End Sub

    Private Sub DataGridView1_ColumnHeaderMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick
        ' Only the three checkbox columns react; the Layer and Name headers do nothing.
        If e.ColumnIndex > 1 Then
            Dim i As Integer
            Dim b As Boolean = True

            For i = 0 To DataGridView1.Rows.Count - 1
                ' b ends True only if no row was checked before its toggle; every row is flipped
                ' either way.
                If b And (DataGridView1.Rows(i).Cells(e.ColumnIndex).Value = True) Then b = False
                toggleCompletion(i, e.ColumnIndex)
            Next

            ' When every layer was visible, clicking Hidden hides all rows but then clears row 0.
            ' Example: three visible layers give rows 1 and 2 hidden and row 0 still shown.
            If e.ColumnIndex = 2 And b And DataGridView1.Rows.Count > 0 Then DataGridView1.Rows(0).Cells(e.ColumnIndex).Value = False
        End If
    End Sub

    Private Sub frmLayers_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape closes without applying, because closing does not call Apply.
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
End Class

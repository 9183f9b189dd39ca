' Shows a palette as a near-square grid of colour swatches and reports hovering and picking back
' to the owner through events. SetPalette stores the colours, and Load then calls pRenderColours,
' which reads them from m_lClrPalette, so SetPalette has to come first. Rendering loads extra
' picColor control-array elements as needed and places them row by row. A click raises ColorPicked
' with the swatch's OLE colour and index and then closes the form. Closing raises Terminate unless
' the program is shutting down.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Friend Class frmPalette2
    Inherits System.Windows.Forms.Form
    Public Event ColorOver(ByRef lClr As Integer)
    Public Event ColorPicked(ByRef lClr As Integer, ByRef iIndex As Short)
    Public Event Terminate()

    'member variable holding the palette
    Private m_lClrPalette() As Integer

    Private Const C_RectSide As Short = 24 'the size of the palette color bars
    Private Sub frmPalette2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        pRenderColours()
    End Sub
    Public Sub SetPalette(ByRef lClrPalette() As Integer)
        'generate the palette
        m_lClrPalette = VB6.CopyArray(lClrPalette)
    End Sub

    Private Sub pRenderColours()
        Dim i As Short
        Dim j As Short
        Dim itemP As Object
        Dim v As Short
        Dim nitems As Short
        Dim l As Short
        On Error Resume Next
        'calculate size of area we need to draw the colours in.

        nitems = ALen(m_lClrPalette)
        If nitems = -1 Then Exit Sub

        ' v is the column count, rounded up to the square root. For example, with 10 items the
        ' square root is 3.16, the assignment gives 3, and the check raises it to 4. With 9 items,
        ' v stays 3.
        v = nitems ^ 0.5
        If v < (nitems ^ 0.5) Then v = v + 1

        ' Starting at -1 makes the first swatch (i = 0, i Mod v = 0) open row 0.
        itemP = -1
        ' The container stays hidden while swatches are created and moved, and it is shown again
        ' once layout is done.
        picContainer.Visible = False
        For i = 0 To nitems
            If i > picColor.Count - 1 Then picColor.Load(i)
            picColor(i).BackColor = System.Drawing.ColorTranslator.FromOle(pGetCyrazoColor(i))
            ' A new row starts whenever i is a multiple of v. With v = 4, i = 5 lands in row 1,
            ' column 1, at (24, 24).
            l = i Mod v
            If l = 0 Then
                itemP = itemP + 1
                j = 0
            End If
            picColor(i).SetBounds((j * C_RectSide), (itemP * C_RectSide), C_RectSide, C_RectSide)
            picColor(i).Visible = True
            j = j + 1
        Next i
        'display it
        picContainer.Height = 389
        picContainer.Width = 389
        ' The form is sized to the grid. With v = 4, it becomes 104 wide and 123 high.
        Me.Width = (v * C_RectSide) + 8
        Me.Height = (v * C_RectSide) + 27
        picContainer.Visible = True
    End Sub

    Public Function GetColor(ByRef i As Short) As Integer
        On Error Resume Next
        ' An index outside the palette returns 0, because the error is skipped.
        GetColor = m_lClrPalette(i)
    End Function

    Private Function pGetCyrazoColor(ByRef i As Short) As Integer
        ' This has no error trap, so a bad index raises to the caller, pRenderColours, which
        ' resumes without setting that swatch's colour.
        pGetCyrazoColor = m_lClrPalette(i)
    End Function

    Private Sub frmPalette2_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        If fProgramIsTerminating = False Then RaiseEvent Terminate()
    End Sub


    Private Sub picColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles picColor.Click
        ' GetIndex maps the clicked control back to its index in the array.
        Dim iIndex As Short = picColor.GetIndex(eventSender)
        If fProgramIsTerminating = False Then RaiseEvent ColorPicked(ColorTranslator.ToOle(picColor(iIndex).BackColor), iIndex)
        Me.Close()
    End Sub

    Private Sub picColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picColor.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y
        Dim Index As Short = picColor.GetIndex(eventSender)

        ' Hovering raises ColorOver with the swatch colour so the owner can preview it.
        If fProgramIsTerminating = False Then RaiseEvent ColorOver(ColorTranslator.ToOle(picColor(Index).BackColor))
    End Sub
    Private Sub picContainer_KeyPress(ByRef KeyAscii As Short)
        ' Escape clears the key and closes the palette.
        If KeyAscii = System.Windows.Forms.Keys.Escape Then
            KeyAscii = 0
            Me.Close()
        End If
    End Sub


End Class

' Shows a palette as a grid of clickable colour boxes and reports the chosen colour back through
' public fields. SetPalette copies the colours in, and Load builds the grid from that copy, so
' SetPalette has to come first. Moving over a box previews its colour on PaletteButton1. A click
' stores the colour, its index and m_fOk, then closes the form. Escape, or a mouse press anywhere
' outside the form, closes it without setting m_fOk.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class frmPalette
	Inherits System.Windows.Forms.Form
	
	Private oMouse As cMouse
	
	Private m_lClrPalette() As Integer
	
	Const C_RectSide As Short = 24
	
	Public PaletteButton1 As PaletteButton
    Public m_ColorPickedClr As Integer
    Public m_ColorPickedIndex As Short
    Public m_fOk As Boolean

    Private Sub frmPalette_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		pRenderColours()
		
		oMouse = New cMouse
		' Gives cMouse this form's handle before the timer starts polling it.
		oMouse.Parent = Me.Handle.ToInt32
		
		Timer1.Enabled = True
		' A 1 ms interval makes the timer poll the mouse state as often as it can fire.
		Timer1.Interval = 1
		
		Me.KeyPreview = True
	End Sub
	
	Private Sub frmPalette_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
		picContainer_KeyPress(KeyAscii)
		' picContainer_KeyPress zeroes KeyAscii for Escape, and the key is then marked handled.
		If KeyAscii = 0 Then eventArgs.Handled = True
	End Sub
	
	Public Sub SetPalette(ByRef lClrPalette() As Integer)
		
		m_lClrPalette = VB6.CopyArray(lClrPalette)
		
	End Sub
	
	Private Sub pRenderColours()
		' ---------------------------------------------------------
		' DESCRIPTION:
		' Build a colour grid based on current palette.
		' ---------------------------------------------------------

		On Error Resume Next
		
		Dim j As Short
		Dim Row As Object
		Dim Col As Short
		Dim itms As Short
		Dim Sq As Short
		
		' itms is used as the last index, so the grid holds itms + 1 boxes.
		itms = ALen(m_lClrPalette)
		
		If (itms = -1) Then
			Exit Sub
		End If
		
        ' Sq is the number of boxes per side of the grid. It is rounded to nearest and then raised
        ' if it falls short. For example, with 20 entries the root is about 4.47, which gives 4,
        ' and the next line raises it to 5.
        Sq = CShort(((itms + 1) ^ 0.5))
		
		If Sq < ((itms + 1) ^ 0.5) Then Sq = Sq + 1
		
		picContainer.Visible = False
		' Pop on a box for each entry
		Row = -1
		For j = 0 To itms
			' Boxes are added to the control array only when needed, and boxes from an earlier
			' render are reused.
			If (j > picColor.Count - 1) Then picColor.Load(j)
			
			' Set
			picColor(j).BackColor = System.Drawing.ColorTranslator.FromOle(pGetCyrazoColor(j))
			
			' A new row starts every Sq boxes. Row starts at -1, so box 0 opens row 0.
			If (j Mod Sq) = 0 Then
				Row = Row + 1
				Col = 0
			End If
			
			' Move
            picColor(j).SetBounds(CInt(Col * C_RectSide), CInt(Row * C_RectSide), C_RectSide, C_RectSide)
			picColor(j).Visible = True
			
			Col = Col + 1
		Next j
		
        picContainer.Height = 389
		picContainer.Width = 389

        ' Sizes the form to fit the grid, so Sq = 5 gives 126 by 127.
        Me.Width = Sq * C_RectSide + 6
        Me.Height = Sq * C_RectSide + 7
		
		picContainer.Visible = True
	End Sub
	
	Public Function GetColor(ByRef i As Short) As Integer
		
		On Error Resume Next
		
		' When the index is outside the palette, the error is skipped and the result stays 0.
		GetColor = m_lClrPalette(i)
	End Function
	
	Private Function pGetCyrazoColor(ByRef i As Short) As Integer
		
		pGetCyrazoColor = m_lClrPalette(i)
		
	End Function
	
    Private Sub frmPalette_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		On Error Resume Next
		
		' Keeps the container filling the form, which overrides the fixed size set during
		' rendering.
		picContainer.SetBounds(0, 0, Me.Width, Me.Height)
		
	End Sub
	
	Private Sub frmPalette_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		On Error Resume Next

		oMouse = Nothing
	End Sub
	
	Private Sub picColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles picColor.Click
		Dim i As Short
		
		i = picColor.GetIndex(eventSender)
        If Not (fProgramIsTerminating) Then
            ' The colour is stored in OLE form, the same form the palette entries use.
            m_ColorPickedClr = System.Drawing.ColorTranslator.ToOle(picColor(i).BackColor)
            m_ColorPickedIndex = i
            m_fOk = True
        End If
        ' The form closes even when fProgramIsTerminating blocks recording the pick.
        Me.Close()
    End Sub
	
    Private Sub picColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picColor.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y
        Dim i As Short

        i = picColor.GetIndex(eventSender)

        If Not (fProgramIsTerminating) Then
            If (Me.PaletteButton1 IsNot Nothing) Then
                Me.PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(picColor(i).BackColor)
            End If

        End If
    End Sub

	Private Sub picContainer_KeyPress(ByRef KeyAscii As Short)
		' Setting KeyAscii to 0 signals the form's KeyPress handler to swallow the key.
		If KeyAscii = System.Windows.Forms.Keys.Escape Then
			KeyAscii = 0
            Me.Close()
        End If
	End Sub

	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        If oMouse Is Nothing Then
            Exit Sub
        End If

        Dim isover As Integer
        Dim i As Integer

        isover = oMouse.IsOver

        ' Closes the form when a mouse button is down over a handle that is neither this form nor
        ' any colour box.
        If Not (isover = Me.Handle.ToInt32) Then
            If oMouse.ButtonDownLeft Or oMouse.ButtonDownRight Or oMouse.ButtonDownMiddle Then
                For i = 0 To picColor.Count - 1
                    If isover = picColor(CShort(i)).Handle.ToInt32 Then
                        Exit Sub
                    End If
                Next
                Me.Close()
            End If
        End If
    End Sub

End Class

''' <summary>
''' A dialog that edits a bit mask of snap options held in m_AutoOsnapStatus, which a caller sets
''' before the form loads. Load translates the captions and ticks each check box in Frame_AutoOsnap
''' whose TabIndex bit is set in the mask. OK rebuilds the mask from the ticked boxes. m_fOk is True
''' only after OK, and False after Cancel or Escape. Each box's TabIndex is its bit position, so two
''' boxes with the same TabIndex share one bit.
''' </summary>
Friend Class FrmAutoOSnap

    Public m_fOk As Boolean
    Public m_AutoOsnapStatus As Integer
      
    Private Sub FrmAutoOSnap_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                KeyAscii = 0
                m_fOk = False
                Me.Close()
        End Select

        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_fOk = False
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' The mask is rebuilt before the form closes, so it is already current when m_fOk becomes
        ' True.
        Call CalcData()
        m_fOk = True
        Me.Close()
    End Sub

    Private Sub FrmAutoOSnap_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ChangeControlsFont(Me)
        ' KeyPreview lets Escape reach the form's KeyPress handler even while a child control has
        ' focus.
        Me.KeyPreview = True

        Dim sTemp As String = g_oTranslator.GetText(Me.Tag)
        Dim sNewText As String

        sNewText = sTemp
        ' An empty translation leaves the designer caption in place.
        If Len(sNewText) Then
            Me.Text = sNewText
        End If

        sNewText = g_oTranslator.GetText(cmdCancel.Tag)
        If Len(sNewText) Then
            cmdCancel.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(cmdOK.Tag)
        If Len(sNewText) Then
            cmdOK.Text = sNewText
        End If

        sNewText = g_oTranslator.GetText(Check_Endpoint.Tag)
        If Len(sNewText) Then
            Check_Endpoint.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Midpoint.Tag)
        If Len(sNewText) Then
            Check_Midpoint.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Nearest.Tag)
        If Len(sNewText) Then
            Check_Nearest.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Perpedicular.Tag)
        If Len(sNewText) Then
            Check_Perpedicular.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Intersection.Tag)
        If Len(sNewText) Then
            Check_Intersection.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Tangent.Tag)
        If Len(sNewText) Then
            Check_Tangent.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Quadrant.Tag)
        If Len(sNewText) Then
            Check_Quadrant.Text = sNewText
        End If
        sNewText = g_oTranslator.GetText(Check_Node.Tag)
        If Len(sNewText) Then
            Check_Node.Text = sNewText
        End If

        LoadData()

        On Error Resume Next
    End Sub

    Private Sub LoadData()
        Dim j As Integer
        Dim i As Short

        ' A zero mask skips the loop, so every box keeps its designer state.
        If m_AutoOsnapStatus Then
            For j = 0 To Frame_AutoOsnap.Controls.Count - 1
                If TypeOf Frame_AutoOsnap.Controls.Item(j) Is System.Windows.Forms.CheckBox Then
                    i = CShort(CObj(Frame_AutoOsnap.Controls.Item(j)).TabIndex)
                    ' A set bit gives a nonzero result, which counts as True. For example, with a
                    ' mask of 5, the box with TabIndex 2 gives 5 And 4 = 4 and is ticked. A clear
                    ' bit never unticks a box.
                    If (m_AutoOsnapStatus And 2 ^ i) Then
                        CObj(Frame_AutoOsnap.Controls.Item(j)).Checked = True
                    End If
                End If
            Next j
        End If
    End Sub

    Private Sub CalcData()
        Dim j As Integer
        Dim i As Short

        ' Starting from 0 means unticked boxes leave their bits clear. Ticking the boxes with
        ' TabIndex 0 and 3 gives 1 Or 8 = 9.
        m_AutoOsnapStatus = 0
        For j = 0 To Frame_AutoOsnap.Controls.Count - 1
            If TypeOf Frame_AutoOsnap.Controls.Item(j) Is System.Windows.Forms.CheckBox Then
                i = CShort(CObj(Frame_AutoOsnap.Controls.Item(j)).TabIndex)
                If CObj(Frame_AutoOsnap.Controls.Item(j)).Checked = True Then
                    m_AutoOsnapStatus = m_AutoOsnapStatus Or 2 ^ i
                End If
            End If
        Next j
    End Sub
End Class

' A dialog that shows and edits the shared file label and shows the item capacity of the object in
' m_Cyrazo. On load, captions come from g_oTranslator with English fallbacks, then LoadData fills
' the text boxes. Editing the description enables OK and flags the object as changed, and OK
' copies the text back to g_FileLabel.
Option Strict Off
Option Explicit On
Friend Class FRMProperties
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be assigned before the form is shown; while it is Nothing the boxes stay empty and OK
    ''' saves nothing.
    ''' </summary>
    Public m_Cyrazo As Cyrazo.cCyrazo
	
    Private Sub CMD_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Close.Click
        Me.Close()
	End Sub
	
    Private Sub CMD_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OK.Click
        If m_Cyrazo IsNot Nothing Then
            g_FileLabel = TXT_Description.Text
        End If
        Me.Close()
	End Sub
	
    Private Sub FRMProperties_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sTemp As String

        ChangeControlsFont(Me)
        Me.KeyPreview = True

        sTemp = g_oTranslator.GetText("FRMProperties_Caption")
        If sTemp = "" Then
            sTemp = "Properties"
        End If
        Me.Text = sTemp

        sTemp = g_oTranslator.GetText("FRMProperties_OK")
        If sTemp = "" Then
            sTemp = "OK"
        End If
        CMD_OK.Text = sTemp

        sTemp = g_oTranslator.GetText("FRMProperties_Close")
        If sTemp = "" Then
            sTemp = "Close"
        End If
        CMD_Close.Text = sTemp

        sTemp = g_oTranslator.GetText("FRMProperties_LB_Description")
        If sTemp = "" Then
            sTemp = "Description"
        End If
        LB_Description.Text = sTemp

        sTemp = g_oTranslator.GetText("FRMProperties_LB_MaxObjects")
        If sTemp = "" Then
            sTemp = "Max objects"
        End If
        LB_MaxObjects.Text = sTemp

        ' Stays in effect for the rest of this handler, so a failure inside LoadData still lets
        ' the form open.
        On Error Resume Next
        LoadData()

        ' Must follow LoadData, because setting TXT_Description.Text there raises TextChanged,
        ' which enables OK; OK therefore starts disabled until the user edits.
        CMD_OK.Enabled = False

        TXT_Objects.ReadOnly = True

    End Sub
	
    Private Sub LoadData()
        If m_Cyrazo IsNot Nothing Then

            TXT_Description.Text = g_FileLabel

            TXT_Objects.Text = CStr(m_Cyrazo.MaxItems())
            ' Selects the whole loaded label, e.g. "Report" gives a selection length of 6.
            TXT_Description.SelectionLength = Len(TXT_Description.Text)
        End If
    End Sub
	
    Private Sub FRMProperties_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_Cyrazo = Nothing
    End Sub
	
    Private Sub TXT_Description_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Description.TextChanged
        CMD_OK.Enabled = True
        If Not m_Cyrazo Is Nothing Then
            ' Typing the text back to the original value does not clear IsChanged.
            If TXT_Description.Text <> g_FileLabel Then
                m_Cyrazo.IsChanged = True
            End If
        End If
    End Sub
	
    Private Sub FRMProperties_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            ' Escape closes the form; KeyPreview lets the form see it before the focused control,
            ' and a zero code marks it handled.
            Case 27
                KeyAscii = 0
                Me.Close()
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
End Class

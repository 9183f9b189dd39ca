' A dialog that lets the user pick a .BLK block file from a folder, preview it in an embedded
' Cyrazo drawing control with an angle and scale, and hand the choice back through public fields.
' LoadData fills the combo box from the block folder. A change of block, folder, angle or scale
' goes through pShow, which builds the file path and passes it to ShowBlock, which clears the
' preview and re-imports the block through ImportBLK. After the form closes, the caller reads
' m_fOk, m_sBlockFile, m_Angle and m_Scale; cmdOK_Click is the only handler here that sets m_fOk
' to True.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

#Region "frmInsetBlock, Form Class"
Friend Class FrmInsertBlock
	Inherits System.Windows.Forms.Form
    Public m_fOk As Boolean
    Public m_sBlockFile As String
    ''' <summary>
    ''' Folder that pShow joins directly to the block name, so it must end with a separator.
    ''' LoadData fills it from g_BlocksDir only when it is empty, so a caller may preset it.
    ''' </summary>
    Public m_BlockDir As String
    ''' <summary>
    ''' Overwritten by ShowBlock on every preview and again by cmdOK_Click, so it always holds the
    ''' last parsed text box value.
    ''' </summary>
    Public m_Angle As Single
    Public m_Scale As Single

    Private oMath As Cyrazo.avMath.cCyrazoMath

	Private Sub FrmInsertBlock_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		' KeyPreview is set in Load, so the form sees Escape before any control does. Escape acts
		' like Cancel, and setting KeyAscii to zero marks the key as handled.
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		
		Select Case KeyAscii
			Case System.Windows.Forms.Keys.Escape 'Cancel button
				KeyAscii = 0
				m_fOk = False
				Me.Close()
		End Select
		
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
    End Sub

    Private Sub CMB_Blocks_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Blocks.SelectedIndexChanged
        ' The angle and scale are reset whenever another block is chosen, so the previous block's
        ' transform is not carried over to the new preview.
        Me.TXT_Angle.Text = "0.0"
        Me.TXT_Scale.Text = "1.0"
        pShow()
    End Sub


    Private Sub CMD_GetDIR_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_GetDIR.Click
        Dim sTitle As String  'AID_Open
        '**********************
        Dim sFilePath As String
        Dim sFiles() As String
        Dim nCount As Integer
        Dim i As Integer
        '**********************

        sTitle = g_oTranslator.GetText("FrmInsertBlock_BrowseFolders")
        If sTitle = "" Then
            sTitle = "Browse Block Folders"
        End If

        With OpenFileDialog1
            .FileName = ""
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            .Title = sTitle 'AID_Open
            .Filter = "Blocks (*.BLK)|*.BLK"
            .ShowDialog()
        End With

        ' Keeps the folder part of the chosen file, including its trailing backslash, so
        ' "C:\Blocks\DOOR.BLK" gives "C:\Blocks\". If the dialog is cancelled, FileName is empty,
        ' InStrRev returns 0 and nothing changes.
        sFilePath = VB.Left(OpenFileDialog1.FileName, InStrRev(Replace(OpenFileDialog1.FileName, "/", "\"), "\"))
        If sFilePath <> "" Then
            If IsDirectory(sFilePath) Then
                m_BlockDir = sFilePath
                nCount = GetFiles(sFiles, m_BlockDir, "*.BLK") 'cargar todos los files

                '**********************
                Me.CMB_Blocks.Items.Clear()
                For i = 1 To nCount
                    sFiles(i) = UCase(sFiles(i)) 'convierte en Mayusculas
                    ' Upper-casing first lets InStr find ".BLK" whatever the file's case, so
                    ' "door.blk" is listed as "DOOR".
                    Me.CMB_Blocks.Items.Add(Mid$(sFiles(i), 1, InStr(sFiles(i), ".BLK") - 1))
                Next
                '**********************
                If Me.CMB_Blocks.Items.Count > 0 Then Me.CMB_Blocks.SelectedIndex = 0
                pShow()
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_fOk = False
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        'In this place can be put all the procedures for checking
        'the right input data. For this task the boolean variable m_fOk
        'should be used. If all the data have passed the checking
        'procedures successfully then this variable should be TRUE. Otherwise - FALSE

        m_fOk = True
        '======= CONVERSION OF AN 'USER OA FORMAT' TEXT TO NUMBER
        m_Angle = Val(Me.TXT_Angle.Text) 'INS En VB6 val() reconoce decimales con punto y en VB.net los considera raros, se cambia Conversion.val() por Val()
        ' Text that does not start with a number yields 0, and "1,5" yields 1, because Val stops
        ' at the first character it cannot read.
        m_Scale = Val(Me.TXT_Scale.Text) 'INS En VB6 val() reconoce decimales con punto y en VB.net los considera raros, se cambia Conversion.val() por Val()
        Me.Close()
    End Sub

    '===============================================================================
    '                              FORM LOAD (LOADDATA)
    '===============================================================================
    Private Sub FrmInsertBlock_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim tmp As String
		
		ChangeControlsFont(Me)
        Me.KeyPreview = True
        oMath = New Cyrazo.avMath.cCyrazoMath
        '1. TRANSLATE THE FORM
        '1.1 Translate the Caption
		tmp = g_oTranslator.GetText(Me.Tag)
		
		If tmp = "" Then
			Me.Text = "Insert Block"
		Else
			Me.Text = tmp
		End If
		
        '1.2. Translate the OK button
        tmp = g_oTranslator.GetText((CStr(Me.cmdOK.Tag)))
		If Len(tmp) Then
			Me.cmdOK.Text = tmp
		End If
        '1.3. Translate the Cancel Button
        tmp = g_oTranslator.GetText((CStr(Me.cmdCancel.Tag)))
		If Len(tmp) Then
			Me.cmdCancel.Text = tmp
		End If
        '1.4. Translate the Label ANGLE
        tmp = g_oTranslator.GetText((CStr(Me.Label_Angle.Tag)))
		If Len(tmp) Then
			Me.Label_Angle.Text = tmp
		End If
        '1.5. Translate the Label SCALE
        tmp = g_oTranslator.GetText((CStr(Me.Label_Scale.Tag)))
		If Len(tmp) Then
			Me.Label_Scale.Text = tmp
		End If
        '1.6. Translate the LABEL SELECT_DIR
        tmp = g_oTranslator.GetText((CStr(Me.Label_SelectDir.Tag)))
		If Len(tmp) Then
			Me.Label_SelectDir.Text = tmp
		End If

        '2. LOAD INITIAL DATA IN THE FORM
        Call LoadData()

        ' The preview control is sized and placed after LoadData has started it.
        With Me.cCyrazo1
            .Width = 226
            .Height = 185
            .Location = New System.Drawing.Point(2, 2)
            .ScrollBars = Cyrazo.CyrazoScrollBarsStatus.Both
        End With

		Me.Width = 384
		Me.Height = 283
        On Error Resume Next
	End Sub

    '===============================================================================
    '                                IMPORT BLOCK
    '===============================================================================
    '#################################################################################################################
    Private Function ImportBLK(ByRef sBLKFile As String, ByRef mAngle As Single, ByRef mScale As Single) As Boolean

        ' Only element 1 is filled, with the id that Add_Block returns. The whole array is then
        ' given to ScaleItems and RotateItems.
        Dim Layers(1) As Integer
        Dim sDir As String
        Dim sFile As String

        ' A missing file returns False without touching the control. With no block selected, for
        ' example, pShow builds just m_BlockDir & ".BLK".
        If IsFile(sBLKFile) = True Then
            '1. ============= LOAD THE BLOCK DEFINITION
            Me.cCyrazo1.AutoRedraw = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
            ' The control's block folder is set to the file's own folder before Add_Block is given
            ' only the file name.
            Call ParsePath(sBLKFile, sDir, sFile, "")
            Me.cCyrazo1.DirsSet("", "", sDir, "")
            Layers(1) = Me.cCyrazo1.Add_Block(sFile, 0, 0, 0)
            '2. ============= ADD THE DEFAULT INSERTION POINT
            Me.cCyrazo1.Add_Point(0, 0, 0, Nothing, 1, 2, 2, 0)
            '3. ============= SCALE THE BLOCK
            If mScale <> 0 Then
                ' Scales about the origin by the same factor on both axes. A zero factor is
                ' skipped, but ShowBlock already turns zero into 1.
                Me.cCyrazo1.ScaleItems(Layers, 0, 0, mScale, mScale)
            End If
            '4. ============= ROTATE THE BLOCK
            If mAngle <> 0 Then
                ' Rotates about the same origin as the scaling, after scaling.
                Me.cCyrazo1.RotateItems(Layers, 0, 0, mAngle)
            End If
            '5. ============= COMMIT THE BLOCK
            Me.cCyrazo1.Command = Cyrazo.CyrazoCommand.Block_Done
            Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Me.cCyrazo1.AutoRedraw = True
            End Try
            ImportBLK = True
        End If
    End Function
    '#################################################################################################################
    '===============================================================================
    '                              LOAD DATA
    '===============================================================================
    Public Sub LoadData()
        ' Any statement below that fails is skipped and the rest still runs.
        On Error Resume Next
        '========== INITIALIZE TEXT VALUES
        Me.TXT_Scale.Text = "1.0"
        Me.TXT_Angle.Text = "0.0"
        Me.cCyrazo1.StartCyrazo()
        Call InitCyrazoLanguage(Me.cCyrazo1)
        ' The stored background colour is text, so it is read with Val and converted to an OLE
        ' colour.
        Me.cCyrazo1.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(Val(g_CYRAZOBackColor)))

        If m_BlockDir = "" Then
            m_BlockDir = g_BlocksDir
            If Not IsDirectory(m_BlockDir) Then
                ' The default folder is created if it is missing, so GetFiles always has a folder
                ' to search.
                MakeDirectory(m_BlockDir)
            End If
        End If

        Dim sFiles() As String
        Dim nCount As Integer
        nCount = GetFiles(sFiles, m_BlockDir, "*.BLK")

        Dim i As Integer
        Dim nDstCount As Integer
        Dim sDstFiles() As String
        ' The list is 1-based, like the one GetFiles returns, so index 0 stays unused and nCount +
        ' 1 slots fit every kept name.
        ReDim sDstFiles(nCount)
        For i = 1 To nCount
            If InStr(sFiles(i), "@") <> 1 Then 'This block is to exclude xref blocks
                sFiles(i) = UCase(sFiles(i)) 'convierte en Mayusculas
                nDstCount = nDstCount + 1
                sDstFiles(nDstCount) = sFiles(i)
            End If
        Next i
        nCount = nDstCount
        ReDim Preserve sDstFiles(nCount)
        sFiles = New String(nCount) {}
        sFiles = CType(sDstFiles.Clone, String())

        '**********************
        Me.CMB_Blocks.Items.Clear()
        For i = 1 To nCount
            sFiles(i) = UCase(sFiles(i)) 'convierte en Mayusculas
            Me.CMB_Blocks.Items.Add(Mid$(sFiles(i), 1, InStr(sFiles(i), ".BLK") - 1))
        Next i
        '**********************
        If Me.CMB_Blocks.Items.Count > 0 Then
            ' Setting index 0 after Clear raises SelectedIndexChanged, which already calls pShow.
            ' The call below then runs again, also when the list is empty.
            Me.CMB_Blocks.SelectedIndex = 0
        End If
        pShow()
    End Sub

    Private Sub pShow()
        On Error Resume Next
        Dim SelectedBlock As String
        Dim sBlockFile As String

        SelectedBlock = Me.CMB_Blocks.Text
        ' For example, "C:\Blocks\" & "DOOR" & ".BLK" gives the full path; without the trailing
        ' separator the folder and name would run together.
        sBlockFile = m_BlockDir & SelectedBlock & ".BLK"
        ShowBlock(sBlockFile)
    End Sub

    '#################################################################################################################
    Private Sub ShowBlock(ByRef sBlockFile As String)
        ' The old preview is cleared first, otherwise each import would add another block on top.
        Me.cCyrazo1.DeleteAllItems()
        m_Angle = Val(Me.TXT_Angle.Text)
        m_Scale = Val(Me.TXT_Scale.Text)
        ' Zero scale, including text that is not a number, becomes 1 in both the field and the
        ' text box, so the preview and the caller never get a zero scale. A zero angle is left as
        ' it is.
        If m_Scale = 0 Then
            m_Scale = 1
            Me.TXT_Scale.Text = "1.0"
        End If

        'IMPORT THE BLOCK FILE
        m_sBlockFile = sBlockFile
        ' The result is ignored; a missing file simply leaves the preview empty.
        Call ImportBLK(sBlockFile, m_Angle, m_Scale)
    End Sub

    Private Sub FrmInsertBlock_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        oMath = Nothing
        ' Pairs with StartCyrazo in LoadData.
        Me.cCyrazo1.EndCyrazo()
    End Sub

    Private Sub TXT_Angle_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_Angle.Validating
        ' The preview refreshes when focus leaves the box. Cancel is read and written back
        ' unchanged, so this validation never keeps the focus in place.
        Dim Cancel As Boolean = eventArgs.Cancel
        pShow()
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub TXT_Scale_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_Scale.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        pShow()
        eventArgs.Cancel = Cancel
    End Sub
End Class
#End Region

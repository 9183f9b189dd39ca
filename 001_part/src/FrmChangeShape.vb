' A dialog for choosing a predefined shape and previewing it with an angle and scale before the
' caller inserts or changes one. Loading runs LoadData, which reads a shapes file with
' pLoadAVPFile into combo names and the parallel sData array; pShow then parses the selected entry
' into the vertex arrays and ShowShape draws a transformed copy in cCyrazo1. Changing the
' selection or leaving either text box redraws the preview. On OK the caller reads m_fOk, RetXYZ,
' m_Angle and m_Scale, and the preview control started in LoadData is ended in FormClosed.
Imports Microsoft.VisualBasic.Compatibility

Friend Class FrmChangeShape
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Chooses the caption set in Resize: change-shape when True, insert-shape when False.
    ''' </summary>
    Public fToChange As Boolean
    ''' <summary>
    ''' True only when the dialog was closed with OK; Cancel and Escape leave it False.
    ''' </summary>
    Public m_fOk As Boolean
    ''' <summary>
    ''' Set in cmdOK_Click to a four-slot array with slot 0 empty and copies of xV, yV and zV in
    ''' slots 1 to 3.
    ''' </summary>
    Public RetXYZ As Object

    Public m_Angle As Single
    Public m_Scale As Single

    ''' <summary>
    ''' Untransformed vertices of the selected shape; ShowShape transforms copies of them, so angle
    ''' and scale never alter these arrays.
    ''' </summary>
    Private xV() As Single
    Private yV() As Single
    Private zV() As Single

    Private oMath As Cyrazo.avMath.cCyrazoMath
    ''' <summary>
    ''' Raw vertex text per shape, indexed the same as the combo items.
    ''' </summary>
    Private sData() As String

    Private Sub CMB_CyrazoShapes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_CyrazoShapes.SelectedIndexChanged
        'Causes an event to be raised each time you change the selection.
        TXT_Angle.Text = "0.0"
        TXT_Scale.Text = "1.0"
        pShow()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_fOk = False
        Me.Close()
    End Sub

    Private Sub FrmChangeShape_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' KeyPreview, set in Load, lets the form see Escape before the focused control does.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Escape Then
            KeyAscii = 0
            m_fOk = False
            Me.Close()
        End If
        ' Writing back character zero and marking the event handled keeps Escape from reaching the
        ' control.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        m_fOk = True
        ' Returns the raw vertices, not the previewed ones; angle and scale are handed back
        ' separately.
        RetXYZ = VB6.CopyArray(New Object() {Nothing, VB6.CopyArray(xV), VB6.CopyArray(yV), VB6.CopyArray(zV)})

        m_Angle = Val(TXT_Angle.Text)
        m_Scale = Val(TXT_Scale.Text)

        Me.Close()
    End Sub

    Private Sub FrmChangeShape_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sText As String

        ChangeControlsFont(Me)

        Me.KeyPreview = True
        oMath = New Cyrazo.avMath.cCyrazoMath

        ' Each caption is replaced only when the translator returns text, so the designer text
        ' remains the fallback.
        sText = g_oTranslator.GetText(cmdOK.Tag)
        If Len(sText) <> 0 Then cmdOK.Text = sText

        sText = g_oTranslator.GetText(cmdCancel.Tag)
        If Len(sText) <> 0 Then cmdCancel.Text = sText

        sText = g_oTranslator.GetText(Label_Angle.Tag)
        If Len(sText) <> 0 Then Label_Angle.Text = sText

        sText = g_oTranslator.GetText(Label_Scale.Tag)
        If Len(sText) <> 0 Then Label_Scale.Text = sText

        sText = g_oTranslator.GetText(Label_SelectShapeFile.Tag)
        If Len(sText) <> 0 Then Label_SelectShapeFile.Text = sText


        LoadData()

        ' Errors in sizing the preview control are skipped so the form still opens.
        On Error Resume Next
        cCyrazo1.Width = 226
        cCyrazo1.Height = 186
        cCyrazo1.Location = New System.Drawing.Point(2, 2)
        cCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.Both
    End Sub

    Public Sub LoadData()
        TXT_Scale.Text = "1.0"
        TXT_Angle.Text = "0.0"

        ' Paired with EndCyrazo in FormClosed.
        cCyrazo1.StartCyrazo()
        modFunctions.InitCyrazoLanguage(cCyrazo1)
        cCyrazo1.BackColor = System.Drawing.ColorTranslator.FromOle(Val(g_CYRAZOBackColor))

        Dim sShapesFile As String = g_sOptDir & "CyrazoShapes.ash"
        pLoadAVPFile(sShapesFile)

        ' If the file gave a list, setting SelectedIndex in pLoadAVPFile has already drawn it
        ' through SelectedIndexChanged; this covers the other cases.
        pShow()
    End Sub

    Private Sub pShow()
        ' Errors are skipped, so a missing list or malformed entry leaves the previous vertices
        ' and still redraws.
        On Error Resume Next
        Dim sVertx As String
        Dim sTokenDelimiter As String = ","
        Dim sTokenDelimiter2 As String = "|"
        Dim asToken() As String
        Dim nToken As Integer
        Dim i As Integer


        sVertx = sData(CMB_CyrazoShapes.SelectedIndex)
        nToken = GetToken(sVertx, asToken, sTokenDelimiter)

        ' With more than four tokens, tokens 2 up to the count less one are read as "x|y" pairs;
        ' fewer tokens keep the earlier vertices.
        If nToken > 4 Then
            nToken = nToken - 1

            ReDim xV(nToken)
            ReDim yV(nToken)
            ReDim zV(nToken)

            For i = 2 To nToken
                ' For a token "3.5|-2", the text before the bar gives x 3.5 and the text after
                ' gives y -2.
                xV(i - 1) = Val(Mid(asToken(i), 1, InStr(asToken(i), sTokenDelimiter2) - 1))
                yV(i - 1) = Val(Mid(asToken(i), InStr(asToken(i), sTokenDelimiter2) + 1))
            Next
        End If

        ShowShape()
    End Sub

    Private Sub ShowShape()
        Dim dMinX, dMinY, dMaxX, dMaxY As Single
        Dim dX1(), dY1(), dZ1() As Single
        Dim nPointsMax As Short
        Dim matOut(3, 3) As Single

        ' Working on copies keeps xV, yV and zV in their untransformed form for OK.
        dX1 = VB6.CopyArray(xV)
        dY1 = VB6.CopyArray(yV)
        dZ1 = VB6.CopyArray(zV)

        cCyrazo1.DeleteAllItems()

        m_Angle = Val(TXT_Angle.Text)
        m_Scale = Val(TXT_Scale.Text)

        ' A scale of zero, including text that Val cannot read, is treated as 1 and written back
        ' to the box.
        If m_Scale = 0 Then
            m_Scale = 1
            TXT_Scale.Text = "1.0"
        End If

        oMath.VerticesBorder(dX1, dY1, dMinX, dMinY, dMaxX, dMaxY)

        oMath.MATidn(matOut)
        ' The shift by the negated minimums from VerticesBorder puts the shape's lowest x and y at
        ' zero before rotating and scaling about point 0,0.
        oMath.Move2dMat(-dMinX, -dMinY, nPointsMax, matOut)
        oMath.TransformVertices(matOut, dX1, dY1)

        ' Rotation and scaling are applied only when they change something, each as its own matrix
        ' pass.
        If m_Angle <> 0 Then
            oMath.MATidn(matOut)
            oMath.Rot2dMat(m_Angle, 0, 0, nPointsMax, matOut)
            oMath.TransformVertices(matOut, dX1, dY1)
        End If

        If m_Scale <> 1 Then
            oMath.MATidn(matOut)
            oMath.Scale2dMat(m_Scale, m_Scale, 0, 0, nPointsMax, matOut)
            oMath.TransformVertices(matOut, dX1, dY1)
        End If

        cCyrazo1.Add_Shape(dX1, dY1, dZ1, True)
        cCyrazo1.Command = Cyrazo.CyrazoCommand.SmartZoomCommand
    End Sub

    Private Sub pLoadAVPFile(ByRef sShapesFile As String)
        On Error Resume Next

        ' A missing file returns before the combo is cleared, so the current list stays.
        If Not IsFile(sShapesFile) Then
            Exit Sub
        End If

        Dim sIn As String
        Dim nFileNum As Short
        Dim nLine As Short
        Dim nCount As Short
        Dim nPos As Short
        Dim i As Short

        Dim sCyrazoShapes() As String


        nFileNum = FreeFile()
        FileOpen(nFileNum, sShapesFile, OpenMode.Input)

        sIn = LineInput(nFileNum)

        ' Expected layout is a "CYRAZO-SHAPES" header line, then a count line, then one
        ' "name,data" line per shape. Any other header loads nothing.
        If sIn = "CYRAZO-SHAPES" Then
            sIn = LineInput(nFileNum)
            nCount = Val(sIn)

            ' A count of 0 gives empty arrays; a count larger than the lines present leaves the
            ' remaining entries unset because of the EOF check.
            ReDim sCyrazoShapes(nCount - 1)
            ReDim sData(nCount - 1)

            For nLine = 1 To nCount
                If Not EOF(nFileNum) Then
                    sIn = LineInput(nFileNum)
                    nPos = InStr(1, sIn, ",")
                    sCyrazoShapes(nLine - 1) = Mid(sIn, 1, (nPos - 1))
                    sData(nLine - 1) = Mid(sIn, nPos + 1)
                End If
            Next nLine
        End If

        FileClose(nFileNum)

        ' ALen's result is used as the last index to add, and minus one skips filling.
        nCount = ALen(sCyrazoShapes)

        CMB_CyrazoShapes.Items.Clear()

        If nCount > -1 Then

            For i = 0 To nCount
                CMB_CyrazoShapes.Items.Add(sCyrazoShapes(i))
            Next i

            ' Selecting the first shape raises SelectedIndexChanged, which resets angle and scale
            ' and draws it.
            CMB_CyrazoShapes.SelectedIndex = 0
        End If
    End Sub

    Private Sub FrmChangeShape_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next

        Dim sText, sKey As String

        ' The caption is set on every resize; an empty translation falls back to the English text.
        If fToChange Then
            sKey = "FrmChangeShape_Caption"
            sText = g_oTranslator.GetText(sKey)
            If sText = "" Then
                Me.Text = "Change shape"
            Else
                Me.Text = sText
            End If
        Else
            sKey = "FrmShape_Caption"
            sText = g_oTranslator.GetText(sKey)
            If sText = "" Then
                Me.Text = "Insert shape"
            Else
                Me.Text = sText
            End If
        End If
    End Sub

    Private Sub FrmChangeShape_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        oMath = Nothing
        cCyrazo1.EndCyrazo()
    End Sub

    Private Sub TXT_Angle_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_Angle.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        ' Redraws with the new value but keeps the incoming Cancel, so validation never holds
        ' focus in the box.
        pShow()
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub TXT_Scale_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_Scale.Validating
        Dim Cancel As Boolean = eventArgs.Cancel
        pShow()
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub CMD_OpenFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OpenFile.Click
        Dim sFile As String

        ' An empty name means the dialog was cancelled or failed, and the current list is kept.
        sFile = pOpenFile("ASH")
        If sFile = "" Then Exit Sub
        pLoadAVPFile(sFile)

        pShow()
    End Sub

    Private Function pOpenFile(ByRef sExt As String) As String
        On Error GoTo fail
        Dim sFilter, sTitle As String
        With Me.CommonDialog1Open
            ' Clearing FileName first makes a cancelled dialog return an empty name.
            .FileName = ""
            .InitialDirectory = g_sOptDir
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            sTitle = g_oTranslator.GetText("OPEN_FILE")
            If sTitle = "" Then sTitle = "Open File"
            .Title = sTitle & " " & sExt
            sFilter = g_oTranslator.GetText("FILES")
            If sFilter = "" Then sFilter = "Files"
            ' For "ASH" with the default text this yields "ASH Files (*.ASH)|*.ASH".
            .Filter = sExt & " " & sFilter & " (*." & sExt & ")|*." & sExt

            .ShowDialog()
        End With
        pOpenFile = CommonDialog1Open.FileName
        Exit Function
fail:
        ' On an error the function returns Nothing, which the caller's comparison with "" treats
        ' as no file.
        Exit Function

    End Function
End Class

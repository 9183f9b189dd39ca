' Handles several drawing commands and a webcam photo feature for the form, all working through
' the cCyrazo1 drawing control. The font change, block import and dialog commands read values from
' items or modal dialogs and then add, delete, scale or rotate items. Block insertion and arrays
' only store the dialog's values in form fields and start a point selection on cCyrazo1 under an
' id such as "Insert block". Timer1 counts minutes and writes an XML autosave under a free file
' name. The webcam feature keeps its state in mCapHwnd, m_ParentHandle, m_Index and StartCap. A
' first click on a control tagged TAKE_PHOTO_CYRAZO-CAD opens a capture window sized to that
' control, and a second click on the same control turns the last frame into a picture rectangle.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmCyrazo
    Inherits System.Windows.Forms.Form

#Region "   Events and Delegates"
    Public Delegate Sub CancelEventHandler()
    Public Delegate Sub Click_RenamedEventHandler()
    Public Delegate Sub ItemSelectedEventHandler()
    Public Delegate Sub SelectAddOnEventHandler()
    Public Delegate Sub SelectedPointsEventHandler(ByRef SelectId As String, ByRef lPointNumber As Integer, ByRef x1 As System.Array, ByRef y1 As System.Array, ByRef z1 As System.Array)
    Public Delegate Sub _NativeWindowListener_WindowMaximizedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
#End Region

    Public Enum windowStateEnum As Integer
        Maximized = 1
        Minimized = 2
        Normal = 3
    End Enum

    Dim m_bIsLoading As Boolean = True

    ''' <summary>
    ''' Video for Windows capture messages, sent with SendMessage to the window made by
    ''' capCreateCaptureWindow.
    ''' </summary>
    Const WM_CAP_DRIVER_CONNECT As Decimal = &H40A
    Const WM_CAP_DRIVER_DISCONNECT As Decimal = &H40B
    Const WM_CAP_EDIT_COPY As Decimal = &H41E
    Const WM_CAP_SEQUENCE As Decimal = &H43E
    Const WM_CAP_GRAB_FRAME As Decimal = &H43C
    Const WM_CAP_GRAB_FRAME_NOSTOP As Decimal = &H43D
    Const WM_CAP_FILE_SAVEAS As Decimal = &H417
    Const WM_CAP_FILE_SET_CAPTURE_FILE As Decimal = &H414
    Const WM_CAP_FILE_ALLOCATE As Decimal = &H416
    Const WM_CAP_SET_SCALE As Decimal = &H435
    Const WM_CAP_SET_PREVIEWRATE As Decimal = &H434
    Const WM_CAP_SET_PREVIEW As Decimal = &H432
    Const WM_CAP_FILE_SAVEDIB As Decimal = &H419
    ''' <summary>
    ''' Replaces a text item with a copy in font iFont. It reads the item's properties, attributes,
    ''' text attributes and geometry, deletes the item and adds a new one. The new item's handle is
    ''' returned, so callers must drop the old handle.
    ''' </summary>
    Public Function ChangeTextFontNumber(ByVal Handle_Renamed As Integer, ByVal iFont As Short) As Integer
        Dim bSuccess As Integer
        Dim pX, pY, pZ, pWidth As Single
        Dim aFontName As String
        Dim Obj(1) As Integer
        Dim ObjType(1) As Cyrazo.CyrazoItemType
        Dim ObjLayer(1) As Short
        Dim ObjLType(1) As Short
        Dim ObjInherit(1) As Short
        Dim ObjColor(1) As Short
        Dim ObjNx(1) As Single
        Dim ObjNy(1) As Single
        Dim NumObj As Integer
        Dim Text As String
        Dim oPropValues, oPropNames As Object
        Dim oNames() As String
        Dim pAngle, pHeight As Single
        Dim Interletter, InterLine As Single
        Dim pAlign As Boolean
        Dim bBold, bItalic, bFixed As Boolean
        Dim CodePage As Integer

        ' A zero handle returns 0 and changes nothing.
        If Handle_Renamed = 0 Then Exit Function
        ' The one-element arrays are used 1-based, so the single item sits at index 1.
        Obj(1) = Handle_Renamed
        cCyrazo1.GetProperties(Obj, ObjType, oPropValues, oPropNames)
        ' Passed unchanged to Add_Text so the new text keeps the original's entry.
        oNames = oPropValues(1)
        ' The text's Z, at 15 of its data.
        pZ = oPropNames(1)(15)
        cCyrazo1.GetAttributes(Obj, ObjType, ObjLayer, ObjLType, ObjInherit, ObjColor, ObjNx, ObjNy)
        Text = cCyrazo1.GetTextAttributes(Handle_Renamed, aFontName, bBold, bItalic, bFixed, pAlign, CodePage)
        cCyrazo1.GetTextGeometry(Handle_Renamed, pX, pY, pWidth, pHeight, pAngle, NumObj)
        ' When the geometry reports more than one object, carriage returns in the text become
        ' CR+LF before the text is re-added.
        If (NumObj > 1) Then
            modFunctions.Replacement(Text, LibMath.Chr(13), vbCrLf)
        End If
        ' The drawn height becomes the text's size, the scale Add_Text takes.
        pHeight = pHeight / cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.avAutoCadFontHScale)

        ' we now add it
        Dim bIsRecorderOn As Boolean = cCyrazo1.UndoRecorderOn
        ' If the undo recorder was off on entry, it is turned on only for this replacement.
        ' ContinueUndo is set between the delete and the add, and both flags are cleared again
        ' afterwards when the recorder started off.
        If bIsRecorderOn = False Then cCyrazo1.UndoRecorderOn = True
        cCyrazo1.DeleteItems(Obj)
        cCyrazo1.ContinueUndo = True
        ChangeTextFontNumber = cCyrazo1.Add_Text(Text, pX, pY, pZ, oNames, pHeight, iFont, pAngle, ObjLayer(1), ObjLType(1), ObjInherit(1), ObjColor(1), bBold, bItalic, bFixed, pAlign, CodePage)
        If bIsRecorderOn = False Then
            cCyrazo1.ContinueUndo = False
            cCyrazo1.UndoRecorderOn = False
        End If
    End Function

    ''' <summary>
    ''' Searches font slots 1 to NumFonts without regard to case and returns the first match. With
    ''' no match, or no fonts at all, it returns the pen font number.
    ''' </summary>
    Private Function FindFontNumber(ByRef propFont As String, ByRef propCodePage As Integer) As Short
        Dim FontNames() As String
        Dim CodePages() As Integer
        Dim NumFonts As Short
        Dim ii As Short

        NumFonts = cCyrazo1.GetFonts(FontNames, CodePages)
        For ii = 1 To NumFonts
            If UCase(FontNames(ii)) = UCase(propFont) Then
                FindFontNumber = ii
                Exit Function
            End If
        Next
        FindFontNumber = cCyrazo1.PenFontNumber
    End Function

    ''' <summary>
    ''' A cancelled dialog leaves the stored block file, angle and scale untouched and starts no
    ''' selection. The dialog is disposed on both paths.
    ''' </summary>
    Public Sub pInsertBlock()
        Dim oFrm As New FrmInsertBlock
        modFunctions.BeforeLoadForm()
        oFrm.ShowDialog()
        modFunctions.AfterLoadForm()
        If oFrm.m_fOk Then
            m_sBlockFile = oFrm.m_sBlockFile
            m_Angle = oFrm.m_Angle
            m_Scale = oFrm.m_Scale
            cCyrazo1.SelectPoints("Insert block", 1, Nothing, Nothing, Nothing)
        End If
        oFrm.Dispose()
    End Sub
    ''' <summary>
    ''' Returns True only when the file exists; otherwise it does nothing and returns False.
    ''' </summary>
    Private Function ImportBLK(ByRef sBLKFile As String, ByRef mAngle As Single, ByRef mScale As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single) As Boolean
        Dim oBlock(1) As Integer
        Dim FilTitle As String, FilName As String

        If modFunctions.IsFile(sBLKFile) = True Then
            ' mScale is ByRef, so a zero or negative scale is also changed to 1 for the caller.
            If mScale <= 0 Then mScale = 1

            Cursor.Current = Cursors.WaitCursor

            ' The path is split so the folder can be set as the block directory and Add_Block gets
            ' only the name.
            modFunctions.ParsePath(sBLKFile, FilTitle, FilName, "")
            cCyrazo1.DirsSet("", "", FilTitle, "")
            oBlock(1) = cCyrazo1.Add_Block(FilName, x1, y1, z1)
            ' Scaling and rotation both pivot on the insertion point. The default scale 1 and
            ' angle 0 skip these calls.
            If mScale <> 1 Then cCyrazo1.ScaleItems(oBlock, x1, y1, mScale, mScale)
            If mAngle <> 0 Then cCyrazo1.RotateItems(oBlock, x1, y1, mAngle)

            Cursor.Current = Cursors.Default
            ImportBLK = True
        End If
    End Function
    Public Sub pInsertPoint()
        Dim oFrm As New FrmPoint
        Dim PtX, PtY, PtZ As Single
        Dim pLayer, pColor, pStyle As Short
        Dim pLType As Object

        oFrm.m_Cyrazo = cCyrazo1
        modFunctions.BeforeLoadForm()
        oFrm.ShowDialog()
        modFunctions.AfterLoadForm()

        If oFrm.m_fOk Then
            PtX = oFrm.m_x
            PtY = oFrm.m_y
            PtZ = oFrm.m_z
            pStyle = oFrm.m_pStyle
            ' pLType, pLayer and pColor are never assigned, so Add_Point gets Nothing and zeros
            ' for them. Only the coordinates and the style come from the dialog.
            cCyrazo1.Add_Point(PtX, PtY, PtZ, pLType, pLayer, pColor, pStyle, -1)
        End If

        oFrm.Dispose()
    End Sub

    Public Sub pArray()
        Dim oFrm As New FrmArray
        ' With no selection the command ends before any dialog is shown.
        If cCyrazo1.isSelected() = False Then Exit Sub
        oFrm.m_Cx = 2
        oFrm.m_Cy = 2
        modFunctions.BeforeLoadForm()
        oFrm.ShowDialog()
        modFunctions.AfterLoadForm()
        If oFrm.m_fOk Then
            ' A 1 by 1 result is treated as nothing to copy. For example, 3 by 1 stores the counts
            ' and asks for two points.
            If oFrm.m_Cx > 1 Or oFrm.m_Cy > 1 Then
                m_ArrayDx = oFrm.m_Cx
                m_ArrayDy = oFrm.m_Cy
                cCyrazo1.SelectPoints("Array_Copy", 2, Nothing, Nothing, Nothing)
            End If
        End If
        oFrm.Dispose()
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Dim cMsg As String
        Dim cText As String
        Dim mDirXml, mFileXml As String

        ' While another form is loading, the tick is skipped entirely and is not counted.
        If g_StopToLoadOtherForm Then Exit Sub

        ' Counts ticks, one a minute; the save fires on exact equality, so a period of zero or less
        ' never triggers it.
        m_TimerCntMinutes = m_TimerCntMinutes + 1

        ' The counter is reset whenever the period is reached, even when nothing is saved.
        If m_TimerCntMinutes = m_TimerMinutes Then
            fInTimer = True
            m_TimerCntMinutes = 0
            ' Saves only when automatic save is switched on and the drawing has changed since the
            ' last save.
            If VB.Val(g_AutomaticSave) = 1 And CyrazoHasChanged = True Then
                cText = g_oTranslator.GetText("FrmGeneralOptions_AutomaticSave")
                ' Each translated text falls back to English when the translator returns an empty
                ' string.
                If cText = "" Then cText = "Automatic save every"
                cMsg = cMsg & cText
                cText = g_oTranslator.GetText("FrmGeneralOptions_Minutes")
                If cText = "" Then cText = "minutes"
                cMsg = cMsg & Space(1) & g_SaveTime & Space(1) & cText

                Dim i As Integer
                If IsTemporaryFile() Then
                    mDirXml = NormalizePath(g_AutomaticSaveDir) & "@AV" & CurrentFileName()
                Else
                    mDirXml = NormalizePath(g_AutomaticSaveDir) & "@AV" & sTrimFileName(CurrentFileName())
                End If
                i = 0
                mFileXml = mDirXml & ".xml"
                ' Finds the first free name. For example, if "@AVplan.xml" and "@AVplan_1.xml"
                ' exist, the save goes to "@AVplan_2.xml".
                Do Until IsFile(mFileXml) = False
                    i = i + 1
                    mFileXml = mDirXml & "_" & VB6.Format(i) & ".xml"
                Loop
                mDirXml = mFileXml

                cMsg = cMsg & Space(1) & mDirXml & "..."
                If Not m_oPrompt Is Nothing Then m_oPrompt.PrintLine(cMsg)
                cCyrazo1.Command = Cyrazo.CyrazoCommand.AVX_AUTO_SAVE
                ' Control events are paused only while the XML is written.
                cCyrazo1.PauseCyrazoEvents = True
                cCyrazo1.PrintToXML(mDirXml)
                cCyrazo1.PauseCyrazoEvents = False
                ' Cleared so the next period saves only if the drawing changes again.
                CyrazoHasChanged = False
            End If

            fInTimer = False
        End If
    End Sub

    ''' <summary>
    ''' Live preview: each tick grabs a frame, copies it through the clipboard into Picture1 and
    ''' saves it to sPICFile. It then refreshes the controls so the picture box reloads that file.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick
        On Error GoTo ErrorHandler
        If mCapHwnd <> 0 Then
            SendMessage(mCapHwnd, WM_CAP_GRAB_FRAME, 0&, 0&)
            ' The clipboard is cleared first so GetImage cannot return an older image. If no image
            ' arrives, GetImage returns Nothing, Save raises an error, and the handler cancels the
            ' capture.
            My.Computer.Clipboard.Clear()
            SendMessage(mCapHwnd, WM_CAP_EDIT_COPY, 0&, 0&)
            Picture1.Image = My.Computer.Clipboard.GetImage
            Picture1.Image.Save(sPICFile)
            My.Computer.Clipboard.Clear()
            cCyrazo1.CyrazoControlRefreshAll()
        End If
        Exit Sub
ErrorHandler:
        CancelCapture()
    End Sub

    ''' <summary>
    ''' Reads the whole file as bytes and turns each byte into a character. The sound code below
    ''' converts the string back to bytes.
    ''' </summary>
    Private Function GetFData(ByRef FileName As String) As String
        Dim iFile As Integer = FreeFile()
        FileOpen(iFile, FileName, OpenMode.Binary)
        Dim bData(CInt(LOF(iFile) - 1)) As Byte
        FileGet(iFile, bData)
        FileClose(iFile)
        GetFData = modUpgradeFunctions.StrConv(bData, modUpgradeFunctions.Vb6StrConv.vbUnicode)
        bData = Nothing
    End Function

    Private Sub cCyrazo1_CyrazoControlClick(ByRef eType As Cyrazo.CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef ListIndex As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As Cyrazo.CyrazoControlStatus) Handles cCyrazo1.CyrazoControlClick
        ' Only controls carrying this tag take part in the photo feature.
        If sTag <> "TAKE_PHOTO_CYRAZO-CAD" Then Exit Sub

        ' Timer2 is stopped first so a preview tick cannot run while this click is handled.
        Timer2.Enabled = False

        If mCapHwnd <> 0 Then
            ' A click on a different control while capturing abandons the capture. A click on the
            ' same control finishes the photo.
            If m_ParentHandle <> ParentHandle Or m_Index <> Index Then
                CancelCapture()
            Else
                SendMessage(mCapHwnd, WM_CAP_GRAB_FRAME_NOSTOP, 0&, 0&)
                My.Computer.Clipboard.Clear()
                SendMessage(mCapHwnd, WM_CAP_EDIT_COPY, 0&, 0&)
                Picture1.Image = My.Computer.Clipboard.GetImage
                Picture1.Image.Save(sPICFile)
                SendMessage(mCapHwnd, WM_CAP_DRIVER_DISCONNECT, 0&, 0&)
                Dim eTipo As Integer
                Dim eX() As Single
                Dim eY() As Single
                Dim xx1, yy1 As Single
                Dim xx2, yy2 As Single

                eTipo = cCyrazo1.CyrazoControlGetShape(ParentHandle, Index, eX, eY)
                Dim oMath As New Cyrazo.avMath.cCyrazoMath
                ' The control's shape vertices are reduced to their bounding box, which becomes
                ' the picture rectangle.
                oMath.VerticesBorder(eX, eY, xx1, yy1, xx2, yy2)
                cCyrazo1.Add_ShapeRectangle(xx1, yy1, xx2 - xx1, yy2 - yy1, Nothing, 4, Nothing, Nothing, Nothing, sPICFile, Nothing, Nothing, -1, -1, -1, -1)
                Dim HelpArray(1) As Integer
                HelpArray(1) = m_ParentHandle
                ' The control's parent item is deleted, leaving the new picture rectangle in its
                ' place.
                cCyrazo1.DeleteItems(HelpArray)

                DestroyWindow(mCapHwnd)
                If StartCap Then
                    ' Keeps a copy of the final frame in sSourcePICFile and plays photo.wav from
                    ' memory. Flag 4 in PlaySound is SND_MEMORY, so the pointer addresses the
                    ' sound bytes.
                    FileCopy(sPICFile, sSourcePICFile)

                    Dim kk As String = GetFData(g_sOptDir & "photo.wav")
                    Dim B() As Byte = modUpgradeFunctions.StrConv(kk, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
                    Dim pointer As Integer
                    pointer = modUpgradeFunctions.VarPtr(B(0))
                    PlaySound(pointer, VB6.GetHInstance().ToInt32, 4)
                    kk = ""
                    B = Nothing
                End If
                StartCap = False

                ' State is reset so the next tagged click starts a new capture.
                mCapHwnd = 0
                m_ParentHandle = 0
                m_Index = 0
            End If
        Else
            Dim eTipo As Integer
            Dim eX() As Single
            Dim eY() As Single
            Dim xx1, yy1 As Single
            Dim xx2, yy2 As Single

            ' Remembered so the second click can be matched to this control.
            m_ParentHandle = ParentHandle
            m_Index = Index
            eTipo = cCyrazo1.CyrazoControlGetShape(ParentHandle, Index, eX, eY)
            Dim oMath As New Cyrazo.avMath.cCyrazoMath
            oMath.VerticesBorder(eX, eY, xx1, yy1, xx2, yy2)
            Dim xL1, yL1, xL2, yL2 As Integer

            cCyrazo1.SingleToLong(xx1, yy1, xL1, yL1)
            cCyrazo1.SingleToLong(xx2, yy2, xL2, yL2)

            ' The corners are converted with SingleToLong, and their differences give the window
            ' size. For example, corners (100,50) and (420,290) give 320 by 240.
            Capture_Renamed(xL2 - xL1, yL2 - yL1)


        End If

    End Sub
    ''' <summary>
    ''' Returns the driver connect result, which is nonzero on success. It sets StartCap as soon as
    ''' a window exists.
    ''' </summary>
    Private Function Capture_Renamed(ByRef lWidth As Integer, ByRef lHeight As Integer, Optional ByRef bCheckTwice As Boolean = True, Optional ByRef bErrorMsg As Boolean = True) As Integer
        Dim Stat As Integer


        mCapHwnd = capCreateCaptureWindow("WebcamCapture", 0, 0, 0, lWidth, lHeight, Me.Handle.ToInt32, 0)
        If mCapHwnd <> 0 Then StartCap = True

        'create capture window
        System.Windows.Forms.Application.DoEvents()
        Stat = SendMessage(mCapHwnd, WM_CAP_DRIVER_CONNECT, 0&, 0&)

        ' A failed connect is retried once on the same window.
        If Stat = 0 Then
            Stat = SendMessage(mCapHwnd, WM_CAP_DRIVER_CONNECT, 0&, 0&)
        End If

        ' After two failures the window is destroyed and a second window is tried once without
        ' recursion or a message. The outer call then shows the message if that also fails, so
        ' there are at most four connect attempts and one message box.
        If Stat = 0 And bCheckTwice Then
            DestroyWindow(mCapHwnd)
            Stat = Capture_Renamed(lWidth, lHeight, False, False)
        End If

        ' On failure every capture field is cleared, so the click handler treats the next click as
        ' a fresh start.
        If Stat = 0 Then
            StartCap = False
            If mCapHwnd <> 0 Then DestroyWindow(mCapHwnd)
            mCapHwnd = 0
            If bErrorMsg Then
                MsgBox("Could not detect webcam device.")
                cCyrazo1.Regen()
            End If
        End If

        Capture_Renamed = Stat

        System.Windows.Forms.Application.DoEvents()
    End Function


    ''' <summary>
    ''' Grabs and copies one last frame, disconnects the driver, destroys the window and clears all
    ''' capture state.
    ''' </summary>
    Private Sub CancelCapture()
        Dim lRet As Integer

        lRet = SendMessage(mCapHwnd, WM_CAP_GRAB_FRAME_NOSTOP, 0&, 0&)
        lRet = SendMessage(mCapHwnd, WM_CAP_EDIT_COPY, 0&, 0&)
        'disconnect from driver
        lRet = SendMessage(mCapHwnd, WM_CAP_DRIVER_DISCONNECT, 0&, 0&)
        DestroyWindow(mCapHwnd)
        StartCap = False
        mCapHwnd = 0
        cCyrazo1.CyrazoControlRefreshAll()
        m_ParentHandle = 0
        m_Index = 0
    End Sub


    Public Sub TakePhoto()
        cCyrazo1.SelectPoints("Take photo", 2, Nothing, Nothing, Nothing, True, False)
    End Sub

    ''' <summary>
    ''' For picture boxes: while a capture window exists, the live file sPICFile is shown. If
    ''' StartCap is set but no window exists, the saved copy is used. With no capture in progress,
    ''' sPICFile is used.
    ''' </summary>
    Private Sub cCyrazo1_CyrazoControlPictureFile(ByRef eType As Cyrazo.CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As Cyrazo.CyrazoControlStatus, ByRef sPictureFile As String) Handles cCyrazo1.CyrazoControlPictureFile
        If eType = Cyrazo.CyrazoControlType.avPictureBox Then
            If StartCap Then
                If mCapHwnd <> 0 Then
                    sPictureFile = sPICFile
                Else
                    sPictureFile = sSourcePICFile
                End If
            Else
                sPictureFile = sPICFile
            End If
        End If
    End Sub

    Private Sub cCyrazo1_CyrazoControlCaption(ByRef eType As Cyrazo.CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As Cyrazo.CyrazoControlStatus, ByRef sCaption As String) Handles cCyrazo1.CyrazoControlCaption
        If eType = Cyrazo.CyrazoControlType.avButton Then
            ' The caption reads STOP only while a window exists and StartCap is set.
            If mCapHwnd <> 0 And StartCap Then
                sCaption = "Click on cyrazo picture box to STOP"
            Else
                sCaption = "Click on cyrazo picture box to START"
            End If
        End If
    End Sub

    Private Sub FRMMain_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' A delta of zero or less zooms out.
        If e.Delta > 0 Then
            cCyrazo1.ZoomIn()
        Else
            cCyrazo1.ZoomOut()
        End If
    End Sub

End Class

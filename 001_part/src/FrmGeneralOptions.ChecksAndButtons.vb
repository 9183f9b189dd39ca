' Event handlers for an options form, most of which just enable CMD_APPLY so the user can commit
' pending edits. The unit-format combos are different: they write straight into cCyrazo2 and
' redraw its preview through pRedrawCyrazo2. The three Load buttons pick a font, palette or
' line-style file with pOpenFile, load it into cCyrazo1 and remember its path in
' m_File_FNT_ToCopy, m_File_PAL_ToCopy or m_File_LTP_ToCopy. Apply copies each remembered file to
' its global target path, calls SaveData, sets m_fOk and closes the form. Default calls
' InitOptionsData, pushes fixed values to cCyrazo1 and the g_Dim* globals to cCyrazo2, then
' refills the controls with LoadData(True).
Option Strict Off
Option Explicit On

Imports Cyrazo

Partial Friend Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region
    Private WithEvents m_frmPal As frmPalette2
    ''' <summary>
    ''' Each check box handler from here on stores nothing itself; it only marks the form as having
    ''' unapplied changes by enabling Apply.
    ''' </summary>
    Private Sub Check_AutomaticSave_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_AutomaticSave.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_AutoOsnapOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_AutoOsnapOn.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayAxes_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayAxes.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayIconToolbar_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayIconToolbar.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayPaper_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayPaper.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayRulers_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayRulers.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayScreenPixelWidth_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayScreenPixelWidth.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayStatusBar_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayStatusBar.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_Displaycommandline_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_Displaycommandline.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayObjectToolbox_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayObjectToolbox.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayProperties_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayProperties.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_DisplayScrollBars_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_DisplayScrollBars.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_FileAssociate_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_FileAssociate.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_GridLinesOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_GridLinesOn.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_GridOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_GridOn.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_PicturesAllwaysAtBottom_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_PicturesAllwaysAtBottom.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_PrintPrinterPixelWidth_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_PrintPrinterPixelWidth.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Check_SnapOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Check_SnapOn.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub CheckSnap_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CheckSnap.CheckStateChanged
        ' CheckSnap is a control array, so this one handler serves every box in it, and a change
        ' to any of them enables Apply.
        Dim Index As Short = CheckSnap.GetIndex(eventSender)
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub chkHatchBorder_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkHatchBorder.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub chkHatchInside_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkHatchInside.CheckStateChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub CMB_AngularUnitFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_AngularUnitFormat.SelectedIndexChanged
        ' Each format change is applied to cCyrazo2 and redrawn right away, before Apply.
        cCyrazo2.SetCyrazoProperty(CyrazoProp.g_AngularUnitFormat, CMB_AngularUnitFormat.SelectedIndex)
        pRedrawCyrazo2()
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub CMB_DimFractionalTick_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_DimFractionalTick.SelectedIndexChanged
        ' The list index becomes a power of two, so index 0 stores 1, index 2 stores 4 and index 4
        ' stores 16.
        cCyrazo2.SetCyrazoProperty(CyrazoProp.g_DimFracTick, 2 ^ CMB_DimFractionalTick.SelectedIndex)
        pRedrawCyrazo2()
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub CMB_DimUnitFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_DimUnitFormat.SelectedIndexChanged
        ' The selected index is stored as the unit value itself, so the combo's item order must
        ' match the numbering g_DimUnits expects.
        cCyrazo2.SetCyrazoProperty(CyrazoProp.g_DimUnits, CMB_DimUnitFormat.SelectedIndex)
        pRedrawCyrazo2()
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub CMD_Apply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_APPLY.Click

        ' A remembered source file is copied only when its path is non-empty and the file still
        ' exists. If a Load button was never used, or its file was removed in the meantime, that
        ' target is left untouched.
        If m_File_FNT_ToCopy <> "" Then
            If IsFile(m_File_FNT_ToCopy) Then
                FileCopy((m_File_FNT_ToCopy), g_sFontsFile)
            End If
        End If
        If m_File_PAL_ToCopy <> "" Then
            If IsFile(m_File_PAL_ToCopy) Then
                FileCopy((m_File_PAL_ToCopy), g_sPaletteFile)
            End If
        End If
        If Me.m_File_LTP_ToCopy <> "" Then
            If IsFile(m_File_LTP_ToCopy) Then
                FileCopy((m_File_LTP_ToCopy), g_sLineStyles)
            End If
        End If

        ' SaveData runs after the copies, so any file it reads at the global paths is already the
        ' newly loaded one. m_fOk then records that the form closed through Apply rather than some
        ' other way.
        SaveData()

        m_fOk = True
        Me.Close()

    End Sub
    Private Sub CMD_DEFAULT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_DEFAULT.Click
        CMD_Apply.Enabled = True
        ' Order matters here: InitOptionsData runs first, then the fixed cCyrazo1 values and the
        ' g_Dim* globals are pushed, and only after that does LoadData(True) refill the controls.
        InitOptionsData()
        With cCyrazo1
            .SetCyrazoProperty(CyrazoProp.g_UILanguage, 1)
            .SetCyrazoProperty(CyrazoProp.g_DrawingLanguage, 1)
            .SetCyrazoProperty(CyrazoProp.g_snapGrip, False)
            .SetCyrazoProperty(CyrazoProp.g_lPenWidth, 1)
            .SetCyrazoProperty(CyrazoProp.g_AutoSaveInterval, 1)

            .SetCyrazoProperty(CyrazoProp.g_BackupChk, False)
        End With

        ' The CAD Must Have this values by default:

        With cCyrazo2
            ' Each dimension property of the preview control takes the value of its matching
            ' g_Dim* global, and the single redraw after the block shows all of them at once.
            .SetCyrazoProperty(CyrazoProp.g_DimArrowSize, g_DimArrowSize)
            .SetCyrazoProperty(CyrazoProp.g_dimarrowtype, g_DimArrowType)
            .SetCyrazoProperty(CyrazoProp.g_dimdecimal, g_DimDecimal)
            .SetCyrazoProperty(CyrazoProp.g_dimdeftext, g_DimDefText)
            .SetCyrazoProperty(CyrazoProp.g_dimdist, g_DimDist)
            .SetCyrazoProperty(CyrazoProp.g_dimfactor, g_DimFactor)
            .SetCyrazoProperty(CyrazoProp.g_dimininextlines, g_DimInExtLines)
            .SetCyrazoProperty(CyrazoProp.g_dimoutextlines, g_DimOutExtLines)
            .SetCyrazoProperty(CyrazoProp.g_dimscale, g_DimScale)
            .SetCyrazoProperty(CyrazoProp.g_dimtextabove, g_DimTextAbove)
            .SetCyrazoProperty(CyrazoProp.g_dimtextfont, g_DimTextFont)
            .SetCyrazoProperty(CyrazoProp.g_dimtexthorizontal, g_DimTextHorizontal)
            .SetCyrazoProperty(CyrazoProp.g_dimtextscale, g_DimTextScale)
            .SetCyrazoProperty(CyrazoProp.g_dimtextverticaltoline, g_DimTextVerticalToLine)
            .SetCyrazoProperty(CyrazoProp.g_DimTickSize, g_DimTickSize)
        End With

        pRedrawCyrazo2()
        ' Only LoadData is covered by this handler; an error inside it shows its description in a
        ' message box and the sub ends without further steps.
        On Error GoTo errHandler
        Call LoadData(True)
        On Error GoTo 0

        Exit Sub
errHandler:
        MsgBox("Error " & Err.Description, MsgBoxStyle.Information, My.Application.Info.Title)
        Exit Sub

    End Sub
    Private Sub CMD_DeleteBackupFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_DeleteBackupFiles.Click
        Dim f() As String
        Dim n As Integer, i As Integer
        Dim sFile As String

        ' GetFiles fills f with the names matching "@AV*.XML" in g_AutomaticSaveDir and returns
        ' their count, and the loop reads f from 1. For example, three matches give n = 3, and
        ' f(1) to f(3) are each joined to the normalized folder path before deletion. With n = 0
        ' the loop is skipped.
        n = GetFiles(f, g_AutomaticSaveDir, "@AV*.XML")

        Cursor.Current = Cursors.WaitCursor

        For i = 1 To n
            sFile = NormalizePath(g_AutomaticSaveDir) & f(i)
            DeleteFile(sFile)
        Next

        ' The button is disabled after the loop whether or not any file matched.
        CMD_DeleteBackupFiles.Enabled = False
        Cursor.Current = Cursors.Default


    End Sub
    ''' <summary>
    ''' The dialog's caption is taken from the label beside the text box. Cancelling leaves the text
    ''' box unchanged, and so does an empty selected path; the same pattern is used by the next two
    ''' handlers.
    ''' </summary>
    Private Sub CMD_GetAVXDir_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_GetAVXDir.Click
        Dim sPath As String

        With FolderBrowserDialog1
            .Description = Lab_AVXDir.Text
            If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        End With

        sPath = FolderBrowserDialog1.SelectedPath
        If sPath <> "" Then
            TXT_AVXDir.Text = sPath
        End If

    End Sub
    ''' <summary>
    ''' Same flow as the handler above, filling TXT_BlocksDir.
    ''' </summary>
    Private Sub CMD_GetBlocksDir_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_GetBlocksDir.Click
        Dim sPath As String

        With FolderBrowserDialog1
            .Description = Label_BlocksDir.Text
            If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        End With

        sPath = FolderBrowserDialog1.SelectedPath
        If sPath <> "" Then
            TXT_BlocksDir.Text = sPath
        End If

    End Sub
    ''' <summary>
    ''' Same flow again, filling TXT_XMLBackupDir.
    ''' </summary>
    Private Sub CMD_GetXMLBackupDir_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_GetXMLBackupDir.Click
        Dim sPath As String

        With FolderBrowserDialog1
            .Description = Lab_XMLBackupDir.Text
            If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        End With

        sPath = FolderBrowserDialog1.SelectedPath
        If sPath <> "" Then
            TXT_XMLBackupDir.Text = sPath
        End If

    End Sub
    Private Sub Combo_GridType_Change()
        CMD_APPLY.Enabled = True
    End Sub
    Private Sub CMD_LoadFnt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_LoadFnt.Click
        Dim sFile As String
        Dim sID As String
        Dim iFile As Short
        Dim lFonts As Integer
        Dim sFonts() As String
        Dim sFontID() As Integer
        Dim iFont As Integer
        Dim i As Short

        sID = "FNT"
        ' pOpenFile returns an empty name on cancel, so the IsFile test below ends the sub.
        sFile = pOpenFile(sID)

        ' Errors while reading the header are ignored. If LineInput fails, sID keeps its value
        ' "FNT", which fails the header check and ends the sub.
        On Error Resume Next
        If Not IsFile((sFile)) Then Exit Sub
        iFile = FreeFile()
        FileOpen(iFile, sFile, OpenMode.Input)
        sID = LineInput(iFile)
        FileClose(iFile)
        On Error GoTo 0

        ' The first line must read CYRAZO-FONTS in any letter case; for example, "Cyrazo-Fonts"
        ' passes.
        If UCase(sID) <> "CYRAZO-FONTS" Then Exit Sub
        If (cCyrazo1.LoadFonts(sFile)) Then
            m_File_FNT_ToCopy = (sFile)
            CMD_APPLY.Enabled = True
            iFont = 0
            ' GetFonts fills the name and ID arrays and returns the number of slots, which the
            ' loop below walks from 1 to lFonts.
            lFonts = cCyrazo1.GetFonts(sFonts, sFontID)
            Me.CMB_Font.Items.Clear()
            Me.CMB_Font1.Items.Clear()
            For i = 1 To lFonts
                ' The list is 1-based. An empty first entry takes the control's current font name,
                ' and later empty entries are skipped; each item shows its slot number. For example,
                ' "", "A", "", "B" gives "1 (name)", "2 (A)", "4 (B)".
                If Trim(sFonts(i)) = "" And i = 1 Then sFonts(i) = cCyrazo1.Font.Name
                If Trim(sFonts(i)) <> "" Then
                    iFont = iFont + 1
                    Me.CMB_Font.Items.Add(Trim(Str(i)) & " (" & sFonts(i) & ")")
                    Me.CMB_Font1.Items.Add(Trim(Str(i)) & " (" & sFonts(i) & ")")
                End If
            Next i
            ' If no named entry was added, for example when lFonts is 0, both combos get the
            ' control's font name so they are never left empty.
            If iFont = 0 Then
                Me.CMB_Font.Items.Add(cCyrazo1.Font.Name)
                Me.CMB_Font1.Items.Add(cCyrazo1.Font.Name)
            End If
            ' Both combos start on their first item, so the selection is always valid after a
            ' reload.
            If CMB_Font.Items.Count > 0 Then Me.CMB_Font.SelectedIndex = 0
            If CMB_Font1.Items.Count > 0 Then Me.CMB_Font1.SelectedIndex = 0
        End If

    End Sub
    Private Sub CMD_LoadLS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_LoadLS.Click
        Dim sFile As String
        Dim ry As Boolean
        Dim sExt As String

        sExt = "LTP"
        sFile = pOpenFile(sExt)

        ' Resume Next stays in force for the rest of the sub, so a failing statement is skipped
        ' instead of raising an error.
        On Error Resume Next
        If Not IsFile((sFile)) Then Exit Sub
        ry = (cCyrazo1.LoadACADLineStyles(sFile))
        ' The file is first read as an ACAD line-style file and, only if that returns False, as a
        ' native one; the first format that loads wins.
        If ry = False Then ry = (cCyrazo1.LoadLineStyles(sFile))
        If ry Then
            m_File_LTP_ToCopy = (sFile)
            ' After a successful load, the picture list is rebuilt from cCyrazo1 and
            ' LineStylesCombo is refilled from g_picLineStyles. The list then shows at most eight
            ' rows when dropped.
            PrepareLineStyles((cCyrazo1), True)
            FillPictureCombo(Me.LineStylesCombo, g_picLineStyles)
            LineStylesCombo.MaxDropDownItems = 8
            ' Items.Count is used as a Boolean here, so any non-zero count selects the first
            ' style.
            If LineStylesCombo.Items.Count Then LineStylesCombo.SelectedIndex = 0
            CMD_APPLY.Enabled = True
        End If

    End Sub
    Private Sub CMD_LoadPal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_LoadPal.Click
        Dim sFile As String
        Dim sID As String
        Dim iFile As Short

        ' Resume Next covers the whole sub, including the header read, so a failure there simply
        ' lets execution continue to the CYRAZO-PAL check.
        On Error Resume Next

        sID = "PAL"
        sFile = pOpenFile(sID)
        If Not IsFile((sFile)) Then Exit Sub
        iFile = FreeFile()
        FileOpen(iFile, sFile, OpenMode.Input)
        sID = LineInput(iFile)
        FileClose(iFile)
        If UCase(sID) <> "CYRAZO-PAL" Then Exit Sub
        Dim fLoaded As Boolean
        fLoaded = cCyrazo1.LoadPalette(sFile)
        If fLoaded Then
            ' After a new palette loads, the pen is reset to index 0. The swatch, its Tag and
            ' m_BackColor then show that entry, and the label reads the caption, then 0, then the
            ' RGB text.
            cCyrazo1.PenColor = 0
            PColor.Tag = Trim(Str(cCyrazo1.PenColor))
            PColor.BackColor = cCyrazo1.GetPalColor(cCyrazo1.PenColor)
            m_BackColor = PColor.BackColor
            Lb_Colorindex.Text = m_ColorindexCaption & " " & PColor.Tag & " - " & GetRGBString((m_BackColor))
            m_File_PAL_ToCopy = sFile
            CMD_APPLY.Enabled = True
        End If

    End Sub
    Private Function pOpenFile(ByRef sExt As String) As String

        On Error GoTo err_Renamed
        With CommonDialog1Open
            ' FileName is cleared first so that a cancelled dialog returns an empty string rather
            ' than a previous choice.
            .FileName = ""
            .InitialDirectory = g_sOptDir
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            ' Translated captions fall back to English when the translator returns an empty
            ' string.
            Dim sp As String = g_oTranslator.GetText("OPEN_FILE")
            If sp = "" Then sp = "Open File"
            .Title = sp & " " & sExt
            sp = g_oTranslator.GetText("FILES")
            If sp = "" Then sp = "Files"
            ' sExt supplies both the title and the filter; for example, "PAL" gives the filter
            ' "PAL Files (*.PAL)|*.PAL".
            .Filter = sExt & " " & sp & " (*." & sExt & ")|*." & sExt
            .ShowDialog()
        End With

        Return CommonDialog1Open.FileName

' An error jumps here and the function ends without a Return, so it yields Nothing.
err_Renamed:
    End Function
    Private Sub Combo_DrawingLanguage_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo_DrawingLanguage.SelectedIndexChanged
        CMD_APPLY.Enabled = True

    End Sub
    Private Sub Combo_Language_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo_Language.SelectedIndexChanged
        ' Only interface languages 0 and 1 are mapped, to drawing languages 0 and 9 respectively;
        ' any other choice leaves the drawing language as it is. The mapping is skipped entirely
        ' when the drawing combo has no items.
        If Combo_DrawingLanguage.Items.Count > 0 Then
            If Combo_Language.SelectedIndex = 0 Then
                Combo_DrawingLanguage.SelectedIndex = 0
            ElseIf Combo_Language.SelectedIndex = 1 Then
                Combo_DrawingLanguage.SelectedIndex = 9
            End If
        End If
        ' Setting the drawing language index also fires its own SelectedIndexChanged handler,
        ' which enables Apply as well.
        CMD_APPLY.Enabled = True

    End Sub
End Class

' Copies the options dialog's controls into string globals and into the cCyrazo1 control, saves
' cCyrazo1's properties to the XML options file, writes the options data and, if the chosen
' language changed, the ini language. Colour pictures and snap checkboxes do not write the globals
' when clicked. Click handlers keep OLE colour values in fields, and CalcSnapData packs the snap
' checkboxes into the m_AutoOsnapStatus bitmask. SaveData turns both into globals. LoadSnapData
' reverses the packing, setting checkboxes from the bits. The colour handlers also enable the
' Apply button.
#Region "Imports"

Imports Cyrazo
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


#End Region

Partial Friend Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Copies every control on the form into the globals and into cCyrazo1, saves the properties
    ''' to the XML options file, writes the options data, and finally updates the ini language.
    ''' </summary>
    Sub SaveData()

        ' DX and DY are used twice: first for snap spacing from index 0 of the TXT_DX/TXT_DY
        ' arrays, then for grid spacing from index 1.
        Dim DX, DY As Single

#Region "Other"
        ' The globals are strings, so the text is kept as typed, minus leading and trailing
        ' spaces.
        g_ScreenPixelWidth = Trim$(TXT_ScreenPixelWidth.Text)
        g_PrinterPixelWidth = Trim$(TXT_PrinterPixelWidth.Text)


#End Region

#Region "Command"


#End Region

#Region "Screen Options"



        ' Each checkbox becomes "1" only when Checked. An Indeterminate state is saved as "0".
        If Check_DisplayScreenPixelWidth.CheckState = CheckState.Checked Then
            g_DisplayScreenPixelWidth = "1"
        Else
            g_DisplayScreenPixelWidth = "0"
        End If

        If Check_PrintPrinterPixelWidth.CheckState = CheckState.Checked Then
            g_PrintPrinterPixelWidth = "1"
        Else
            g_PrintPrinterPixelWidth = "0"
        End If

        If Check_DisplayScrollBars.CheckState = CheckState.Checked Then
            g_DisplayScrollBars = "1"
        Else
            g_DisplayScrollBars = "0"
        End If


        If Check_DisplayRulers.CheckState = CheckState.Checked Then
            g_DisplayRulers = "1"
        Else
            g_DisplayRulers = "0"
        End If

        If Check_DisplayStatusBar.CheckState = CheckState.Checked Then
            g_DisplayStatusBar = "1"
        Else
            g_DisplayStatusBar = "0"
        End If

        If Check_Displaycommandline.CheckState = CheckState.Checked Then
            g_DisplayCommandLine = "1"
        Else
            g_DisplayCommandLine = "0"
        End If

        If Check_DisplayObjectToolbox.CheckState = CheckState.Checked Then
            g_DisplayObjectToolbox = "1"
        Else
            g_DisplayObjectToolbox = "0"
        End If


        If Check_DisplayProperties.CheckState = CheckState.Checked Then
            g_DisplayProperties = "1"
        Else
            g_DisplayProperties = "0"
        End If

        If Check_DisplayIconToolbar.CheckState = CheckState.Checked Then
            g_DisplayIconToolbar = "1"
        Else
            g_DisplayIconToolbar = "0"
        End If

        ' The main window's ribbon is minimized on every save, whatever the checkbox values are.
        Dim I As MDIFormMain = MDIFormMain.Instance()
        I.MinimizeRibbon()

        If Check_DisplayAxes.CheckState = CheckState.Checked Then
            g_DisplayAxes = "1"
        Else
            g_DisplayAxes = "0"
        End If

        If Check_PicturesAllwaysAtBottom.CheckState = CheckState.Checked Then
            g_PicturesAllwaysAtBottom = "1"
        Else
            g_PicturesAllwaysAtBottom = "0"
        End If


        If Check_DisplayPaper.CheckState = CheckState.Checked Then
            g_DisplayPaper = "1"
        Else
            g_DisplayPaper = "0"
        End If

#End Region

#Region "Screen Color Options"

        ' cCyrazo1_BackColor is an OLE colour set by Picture_BackColor_Click. Str$ adds a leading
        ' space for non-negative numbers, so 16777215 becomes " 16777215" and Trim$ makes it
        ' "16777215". The string is then parsed back so cCyrazo1 shows the new colour at once.
        g_CYRAZOBackColor = Trim$(Str$(cCyrazo1_BackColor))
        cCyrazo1.BackColor = ColorTranslator.FromOle(CInt(Val(g_CYRAZOBackColor)))

        ' These fields hold OLE values set by the picker handlers. Here they are only stored as
        ' strings in the globals.
        g_RulerBackColor = Trim$(Str$(m_RulerBackColor))
        g_RulerForeColor = Trim$(Str$(m_RulerForeColor))

        g_PromptBackColor = Trim$(Str$(m_PromptBackColor))
        g_PromptForeColor = Trim$(Str$(m_PromptForeColor))

        g_BMPBackColor = Trim$(Str$(m_BMPBackColor))

#End Region

#Region "Automatic Save options"

        If Check_AutomaticSave.CheckState = CheckState.Checked Then
            g_AutomaticSave = "1"
        Else
            g_AutomaticSave = "0"
        End If
        ' Val of an empty or non-numeric string is 0. So a spin value of 0 or less gives "10", and
        ' 15 stays "15".
        g_SaveTime = VB6.Format(Me.UDMinutes.Value)
        If Val(g_SaveTime) <= 0 Then g_SaveTime = "10"

        ' If the chosen folder does not exist, the normalized temp folder is saved instead.
        g_AutomaticSaveDir = Me.TXT_XMLBackupDir.Text
        If Not g_AutomaticSaveDir Is Nothing Then
            If IsDirectory(g_AutomaticSaveDir) = False Then
                Dim sTempDir As String = NormalizePath(GetTempDir)
                g_AutomaticSaveDir = sTempDir
            End If
        End If

#End Region


#Region "Colors Pencil(CurrentlayerNum)s Linetypes Point Styles"

        ' SelectedIndex -1 means nothing is selected, and the pen property keeps its current
        ' value.
        If CMB_Layers.SelectedIndex > -1 Then
            cCyrazo1.PenLayer = CMB_Layers.SelectedIndex
        End If
        cCyrazo1.PenColor = Val(PColor.Tag)
        If CMB_Width.SelectedIndex > -1 Then
            ' Entries count from zero while widths start at 1, so the third entry (index 2) gives
            ' pen width 3.
            cCyrazo1.PenWidth = CMB_Width.SelectedIndex + 1
        End If
        If LineStylesCombo.SelectedIndex > -1 Then
            cCyrazo1.PenLineStyle = LineStylesCombo.SelectedIndex
        End If
        If PointStylesCombo.SelectedIndex > -1 Then
            cCyrazo1.PenPointStyle = PointStylesCombo.SelectedIndex
        End If

        ' Val reads only the leading number and uses "." as the decimal point whatever the locale.
        ' "2.5mm" gives 2.5, and "abc" gives 0.
        cCyrazo1.Pen3DElevetion = Val(TXT_3dElevation.Text)
        cCyrazo1.Pen3DHeight = Val(TXT_3dHeight.Text)

        ' The font number is read from the start of the combo's text, not from SelectedIndex.
        cCyrazo1.PenFontNumber = Val(Me.CMB_Font.Text)
        cCyrazo1.PenFontScale = Val(TXT_fontheight.Text)
        cCyrazo1.PenLineStyleScale = Val(TXT_Linestylescale.Text)
        cCyrazo1.PenPointRadius = Val(TXT_Pointradius.Text)

#End Region


#Region "Snap Options"

        ' This must run before m_AutoOsnapStatus is read on the next line. Otherwise the global
        ' would get the value from before the user's edits.
        CalcSnapData()
        g_AutoOsnapStatus = CStr(m_AutoOsnapStatus)

        If Check_AutoOsnapOn.CheckState = CheckState.Checked Then
            g_AutoOsnapOn = "1"
        Else
            g_AutoOsnapOn = "0"
        End If
        DX = Val(TXT_DX(0).Text)
        DY = Val(TXT_DY(0).Text)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.SnapDX, DX)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.SnapDY, DY)

        If Check_SnapOn.CheckState = CheckState.Checked Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.SnapOn, True)
        Else
            cCyrazo1.SetCyrazoProperty(CyrazoProp.SnapOn, False)
        End If

        DX = Val(TXT_DX(1).Text)
        DY = Val(TXT_DY(1).Text)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.GridDX, DX)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.GridDY, DY)
        If Check_GridOn.CheckState = CheckState.Checked Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.GridOn, True)
        Else
            cCyrazo1.SetCyrazoProperty(CyrazoProp.GridOn, False)
        End If
        If Check_GridLinesOn.CheckState = CheckState.Checked Then
            g_GridLines = "1"
        Else
            g_GridLines = "0"
        End If

        cCyrazo1.SetCyrazoProperty(CyrazoProp.GridLinesOn, g_GridLines = "1")
        ' The grid colour is chosen only for pure black or pure white backgrounds. On black it is
        ' 8289918 with grid lines on and white with them off; on white it is black. Any other
        ' background leaves the grid colour unchanged.
        If Val(g_CYRAZOBackColor) = ColorTranslator.ToOle(Color.Black) Then
            If g_GridLines = "1" Then
                cCyrazo1.SetCyrazoProperty(CyrazoProp.GridColor, 8289918)
            Else
                cCyrazo1.SetCyrazoProperty(CyrazoProp.GridColor, ColorTranslator.ToOle(Color.White))
            End If
        ElseIf Val(g_CYRAZOBackColor) = ColorTranslator.ToOle(Color.White) Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.GridColor, ColorTranslator.ToOle(Color.Black))
        End If


#End Region


#Region "Web Images"

        ' A non-positive or non-numeric entry falls back to 640 by 320. Valid text is kept exactly
        ' as typed.
        g_ExportPicturePixWidth = Me.TXT_ExportPicturePixWidth.Text
        If Val(g_ExportPicturePixWidth) <= 0 Then
            g_ExportPicturePixWidth = "640"
        End If

        g_ExportPicturePixHeight = Me.TXT_ExportPicturePixHeight.Text
        If Val(g_ExportPicturePixHeight) <= 0 Then
            g_ExportPicturePixHeight = "320"
        End If

#End Region


#Region "Directory Options"


        ' A folder that does not exist is replaced by the documents folder, and the textbox is
        ' updated to show what was saved.
        g_AVXDir = Me.TXT_AVXDir.Text
        If IsDirectory(g_AVXDir) = False Then
            g_AVXDir = CyrazoDocumentsDir()
            Me.TXT_AVXDir.Text = g_AVXDir
        End If


        g_BlocksDir = Me.TXT_BlocksDir.Text
        If IsDirectory(g_BlocksDir) = False Then
            ' The fallback is appended directly, so it relies on g_AVXDir ending in a backslash.
            g_BlocksDir = g_AVXDir & "Blocks\"
            Me.TXT_BlocksDir.Text = g_BlocksDir
        End If

        ' This is checked again because the fallback Blocks folder may not exist either. DirsSet
        ' is called only with an existing folder.
        If IsDirectory(g_BlocksDir) Then
            cCyrazo1.DirsSet("", "", g_BlocksDir, "")
        End If

        If Check_FileAssociate.CheckState = CheckState.Checked Then
            g_Associate = "1"
        Else
            g_Associate = "0"
        End If
#End Region

#Region "Drawing Language"
        ' The combo text is saved whole, and its leading number is used as the font charset on the
        ' next line.
        g_DrawingLanguage = Combo_DrawingLanguage.Text

        ' After the charset is set, each language-dependent setting below is copied from
        ' cCyrazo2 into cCyrazo1.
        cCyrazo1.FontCharset = Val(g_DrawingLanguage)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.FontCharset, cCyrazo2.GetCyrazoProperty(CyrazoProp.FontCharset))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.UnderScoreCharacters, cCyrazo2.GetCyrazoProperty(CyrazoProp.UnderScoreCharacters))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.NumericKeypadCharacter, cCyrazo2.GetCyrazoProperty(CyrazoProp.NumericKeypadCharacter))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.NumericKeypadPasswordCharacter, cCyrazo2.GetCyrazoProperty(CyrazoProp.NumericKeypadPasswordCharacter))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.ConfirmYes, cCyrazo2.GetCyrazoProperty(CyrazoProp.ConfirmYes))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.ConfirmYesDefault, cCyrazo2.GetCyrazoProperty(CyrazoProp.ConfirmYesDefault))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.RealNumberDefaultCharacter, cCyrazo2.GetCyrazoProperty(CyrazoProp.RealNumberDefaultCharacter))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.IntegerNumberDefaultCharacter, cCyrazo2.GetCyrazoProperty(CyrazoProp.IntegerNumberDefaultCharacter))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DefaultFont, cCyrazo2.GetCyrazoProperty(CyrazoProp.DefaultFont))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DimHorizontalText, cCyrazo2.GetCyrazoProperty(CyrazoProp.DimHorizontalText))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DimVerticalText, cCyrazo2.GetCyrazoProperty(CyrazoProp.DimVerticalText))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PointDescriptionHorizontalText, cCyrazo2.GetCyrazoProperty(CyrazoProp.PointDescriptionHorizontalText))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PointDescriptionVerticalText, cCyrazo2.GetCyrazoProperty(CyrazoProp.PointDescriptionVerticalText))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DecimalSeparator, cCyrazo2.GetCyrazoProperty(CyrazoProp.DecimalSeparator))
        cCyrazo1.SetCyrazoProperty(CyrazoProp.XYZDescriptions, cCyrazo2.GetCyrazoProperty(CyrazoProp.XYZDescriptions))

        ' These print, hatch, transform, touch and cursor settings come from globals, not from
        ' this form's controls. They are pushed into cCyrazo1 so the XML file saved below contains
        ' them.
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PrintAllBlack, g_PrintAllBlackOn)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PrintAll, g_PrintAllOn)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.Extends, g_PrintExtendsOn)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PrintLandScape, g_PrintLandScapeOn)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PrintFactorX, g_PrintFactorX)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PrintFactorY, g_PrintFactorY)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.MarginXY_MM, g_PrintPaperMarginXY_MM)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.ColorRGBCyrazoBackColor, g_PrintPaperRGBColor)

        ' Only when both sizes are zero do they default to 210 by 297 mm. If just one is zero,
        ' both are passed on unchanged.
        If g_PrintPaperX_MM = 0 And g_PrintPaperY_MM = 0 Then
            g_PrintPaperX_MM = 210
            g_PrintPaperY_MM = 297
        End If
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PaperWidth, g_PrintPaperX_MM)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.PaperHeight, g_PrintPaperY_MM)

        cCyrazo1.SetCyrazoProperty(CyrazoProp.PrintUnit, g_PrintUnit_MM)

        cCyrazo1.SetCyrazoProperty(CyrazoProp.HatchInside, g_HatchInside)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.HatchBorder, g_HatchBorder)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.HatchAngle, g_HatchAngle)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.HatchDistance, g_HatchDistance)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.HatchUserMask, g_HatchMask)

        cCyrazo1.SetCyrazoProperty(CyrazoProp.MirrorStay, g_MirrorStay)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.ScaleStay, g_ScaleStay)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.RotateStay, g_RotateStay)

        cCyrazo1.SetCyrazoProperty(CyrazoProp.TouchScreenOn, g_TouchScreenOn)

        cCyrazo1.SetCyrazoProperty(CyrazoProp.SelectCursorSize, g_SelectCursorSize)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.CrossCircleSize, g_CrossCircleSize)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.CircleSectors, g_CircleSectors)
#End Region


#Region "Dimensioning"

        'Length Unit Format
        If CMB_DimUnitFormat.SelectedIndex > -1 Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.DimLengthUnitFormat, CMB_DimUnitFormat.SelectedIndex)
        End If
        If CMB_DimFractionalTick.SelectedIndex > -1 Then
            ' The tick is stored as a power of two: index 0 gives 1 and index 3 gives 2^3 = 8.
            cCyrazo1.SetCyrazoProperty(CyrazoProp.DimFractionalTick, 2 ^ CMB_DimFractionalTick.SelectedIndex)
        End If

        'Angular Unit Format
        If CMB_AngularUnitFormat.SelectedIndex > -1 Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.DimAngularUnitFormat, CMB_AngularUnitFormat.SelectedIndex)
        End If

        ' The tab's values, which its handlers keep in the globals and show on cCyrazo2.
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMASZ, g_DimArrowSize)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMBLK, g_DimArrowType)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMDEC, g_DimDecimal)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMDLI, g_DimDist)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMLFAC, g_DimFactor)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMEXE, g_DimInExtLines)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMEXO, g_DimOutExtLines)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMSCALE, g_DimScale)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMTAD, g_DimTextAbove)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMTXTSTY, g_DimTextFont)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMTIH, g_DimTextHorizontal)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMTXT, g_DimTextScale)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMTIX, g_DimTextVerticalToLine)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMTSZ, g_DimTickSize)
        cCyrazo1.SetCyrazoProperty(CyrazoProp.DIMPOST, g_DimDefText)


#End Region

        ' This is taken after every SetCyrazoProperty call above, so the file holds the values
        ' just set. Moving it earlier would save stale settings.
        oXMLDocument = cCyrazo1.SaveCyrazoPropertiesToXML()

        ' The old file is deleted first so the new document replaces it entirely.
        DeleteFile(g_sCyrazoXMLOptions)
        oXMLDocument.Save(g_sCyrazoXMLOptions)

        ' This runs after the XML save and writes the string globals set above.
        WriteOptionsData()


        ' Language entries 0, 1 and 2 map to "ENG", "GRE" and "GER". m_fReset keeps the result of
        ' WriteLanguageToIni, which is called only when the code differs from the current
        ' g_Language.
        Dim sOldLanguage As String = g_Language
        Dim sNewLanguage As String
        If Combo_Language.SelectedIndex > -1 Then
            Select Case Combo_Language.SelectedIndex
                Case 0
                    sNewLanguage = "ENG"
                Case 1
                    sNewLanguage = "GRE"
                Case 2
                    sNewLanguage = "GER"
            End Select
        End If

        If sOldLanguage <> sNewLanguage Then
            m_fReset = WriteLanguageToIni(sNewLanguage)
        End If
    End Sub



    Private Sub LoadSnapData()
        Dim I As Integer

        If m_AutoOsnapStatus = 0 Then Exit Sub
        For I = 0 To CheckSnap.Count - 1
            If (m_AutoOsnapStatus And 2 ^ I) = 2 ^ I Then CheckSnap(I).CheckState = CheckState.Checked
        Next

    End Sub

    Private Sub CalcSnapData()

        Dim I As Integer

        m_AutoOsnapStatus = 0

        For I = 0 To CheckSnap.Count - 1
            If CheckSnap(I).CheckState = CheckState.Checked Then m_AutoOsnapStatus = m_AutoOsnapStatus Or 2 ^ I
        Next
    End Sub


    ''' <summary>
    ''' Closes without calling SaveData, so none of the edits reach the globals, cCyrazo1 or the
    ''' files.
    ''' </summary>
    Private Sub CMD_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_Cancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' The picker starts from the swatch's current colour. Its result goes to the swatch, the label
    ''' and cCyrazo1_BackColor as an OLE value, which SaveData later turns into g_CYRAZOBackColor.
    ''' </summary>
    Private Sub Picture_BackColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_BackColor.Click
        With cColorPicker1
            .Color = Me.Picture_BackColor.BackColor
            .ShowDialog()
        End With
        Me.Picture_BackColor.BackColor = cColorPicker1.Color
        Me.Label_CYRAZOBackColor.Text = m_ColorCaption1 & vbCrLf & GetRGBString(ColorTranslator.ToOle(cColorPicker1.Color))

        cCyrazo1_BackColor = ColorTranslator.ToOle(cColorPicker1.Color)
        CMD_APPLY.Enabled = True
    End Sub


    ''' <summary>
    ''' Same flow as the background colour, but the OLE value goes to m_BMPBackColor, which SaveData
    ''' stores in g_BMPBackColor.
    ''' </summary>
    Private Sub Picture_BMPBackColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_BMPBackColor.Click
        With cColorPicker1
            .Color = Me.Picture_BMPBackColor.BackColor
            .ShowDialog()
        End With
        Me.Picture_BMPBackColor.BackColor = cColorPicker1.Color
        Me.Label_ExportPictureBackColor.Text = m_ColorCaption6 & vbCrLf & GetRGBString(ColorTranslator.ToOle(cColorPicker1.Color))

        m_BMPBackColor = ColorTranslator.ToOle(cColorPicker1.Color)
        CMD_APPLY.Enabled = True
    End Sub


    ''' <summary>
    ''' Unlike the other colours, this one is written straight to its global. SaveData then passes
    ''' g_PrintPaperRGBColor to cCyrazo1 as ColorRGBCyrazoBackColor.
    ''' </summary>
    Private Sub Picture_PrintPaperRGBColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_PrintPaperRGBColor.Click
        With cColorPicker1
            .Color = Me.Picture_PrintPaperRGBColor.BackColor
            .ShowDialog()
        End With
        Me.Picture_PrintPaperRGBColor.BackColor = cColorPicker1.Color
        g_PrintPaperRGBColor = ColorTranslator.ToOle(cColorPicker1.Color)
        CMD_APPLY.Enabled = True
    End Sub


    ''' <summary>
    ''' The chosen colour is kept in m_PromptBackColor as an OLE value until SaveData copies it to
    ''' g_PromptBackColor.
    ''' </summary>
    Private Sub Picture_PromptBackColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture_PromptBackColor.Click
        With cColorPicker1
            .Color = Me.Picture_PromptBackColor.BackColor
            .ShowDialog()
        End With
        Me.Picture_PromptBackColor.BackColor = cColorPicker1.Color
        Me.Label_PromptBackColor.Text = m_ColorCaption4 & vbCrLf & GetRGBString(ColorTranslator.ToOle(cColorPicker1.Color))
        m_PromptBackColor = ColorTranslator.ToOle(cColorPicker1.Color)
        CMD_APPLY.Enabled = True
    End Sub
End Class

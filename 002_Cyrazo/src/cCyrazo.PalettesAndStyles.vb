' Exposes palette, line-style and font operations on the control, plus a magnifier overlay, a
' command dispatcher and event forwarding for the embedded combo box and text boxes. Each palette,
' style and font method calls SetIndex first and then delegates to oPropC, or to prgSxd4 with
' avIndex for file operations; setters that change the drawing then redraw through ExecCommand and
' set oDimC.IsChanged, but only when fStart is set and the control is Enabled. StartMagnify loads
' a new PicControl element, RefreshPicControlPicture fills it with two snapshots, and EndMagnify
' hides or unloads it; ExecCommand calls EndMagnify before most commands. The input-control
' handlers forward to Cyrazo events only while a current parent handle is set, and set
' bControlEventOn around each event raised through a forwarded value.
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

#Region "Cyrazo Events"
    '##ModelId=3B805A7A0253
    '##ModelId=3B853C6400ED
    '##ModelId=3B805A83022A
    '##ModelId=3BCFDC1B03DB
    '##ModelId=3CE71AC8022B
    '##ModelId=3CE71AD102AC
    '##ModelId=3DACDF210141
#End Region

#Region "CyrazoForms Accessible Classes"
    '##ModelId=3E25CBD5027B
    '##ModelId=3DE812420192
    '##ModelId=3E25CC090376
#End Region

#Region "Private"
    '##ModelId=3F04B29D0196
    '##ModelId=3F04B2A2028E
    '##ModelId=3D61CE8802BC
    ''' <summary>
    ''' Re-entry guard for RefreshPicControlPicture.
    ''' </summary>
    Private ao As Boolean
#End Region

#Region "Control References"
#End Region

#Region "Cyrazo Control Functions  -----------------------------------------------------------------------"
    '##ModelId=3F04B2A20222
    Public Function SavePalette(ByRef sPalFile As String) As Boolean
        ' SetIndex runs before avIndex is read and passed on with the file name, the same order
        ' every delegating method here follows.
        SetIndex()
        SavePalette = prgSxd4.SaveCurrentPalette(sPalFile, avIndex)
    End Function

    '##ModelId=3F04B2A20226
    Public Function LoadPalette(ByRef sCYRAZOPalFile As String) As Boolean
        SetIndex()
        Dim ClrPalette() As Integer

        ' If the file cannot be read, SetPalette is never called: the palette stays as it was, no
        ' redraw happens, and the function returns the Boolean default False.
        If ReadCYRAZOPalFile(sCYRAZOPalFile, ClrPalette) Then
            LoadPalette = SetPalette(ClrPalette)
        End If

    End Function

    '##ModelId=3F04B2A202A1
    Public Function SetSVGPalette() As Boolean
        SetIndex()
        Dim oSVG As New cSVG
        Dim ClrPalette() As Integer
        ' Same pattern as LoadPalette: the palette comes from a new cSVG, and a failed GetPalette
        ' returns False with nothing applied.
        If oSVG.GetPalette(ClrPalette) Then
            SetSVGPalette = SetPalette(ClrPalette)
        End If
    End Function

    '##ModelId=3F04B2A202A5
    Public Function SetPalColor(ByVal index0 As Short, ByVal clr As Integer) As Boolean
        SetIndex()
        SetPalColor = oPropC.SetPalColor(index0, clr)
        ' Redraw and the change flag apply only once fStart is set and the control is Enabled;
        ' before that the value is stored but nothing repaints. Redraw_c is not exempt in
        ' ExecCommand, so this also ends an active magnifier.
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A202B0
    Public Function GetPalColor(ByVal index0 As Short) As Integer
        SetIndex()
        GetPalColor = oPropC.GetPalColor(index0)
    End Function

    '##ModelId=3F04B2A300B9
    Public Function SetPalette(ByRef ClrPalette() As Integer) As Boolean
        SetIndex()
        SetPalette = oPropC.SetPalette(ClrPalette)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A300BF
    Public Function GetPalette(ByRef ClrPalette() As Integer) As Short
        SetIndex()
        ' The palette is returned through the ByRef array, and the Short result is whatever
        ' oPropC.GetPalette reports.
        GetPalette = oPropC.GetPalette(ClrPalette)
    End Function

    '##ModelId=3F04B2A300C3
    Public Function NearestPaletteIndexColor(ByRef RGBColor As Integer) As Short
        SetIndex()
        NearestPaletteIndexColor = oPropC.NearestPaletteIndexColor(RGBColor)
    End Function

    '##ModelId=3F04B2A302C8
    Public Function SaveLineStyles(ByRef sCYRAZOLinFile As String) As Boolean
        SetIndex()
        SaveLineStyles = prgSxd4.SaveCurrentLineStyles(sCYRAZOLinFile, avIndex)
    End Function

    '##ModelId=3F04B2A302CC
    Public Function LoadLineStyles(ByRef sCYRAZOLinFile As String) As Boolean
        SetIndex()
        ' Reading and applying happen in one prgSxd4 call. Unlike LoadPalette, the redraw below
        ' runs even when this returns False.
        LoadLineStyles = prgSxd4.SetCYRAZOLineStyles(sCYRAZOLinFile, avIndex)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A302DB
    Public Function LoadACADLineStyles(ByRef sACADLinFile As String) As Boolean
        SetIndex()
        ' As with LoadLineStyles, the redraw and IsChanged follow whether or not the AutoCAD file
        ' was applied.
        LoadACADLineStyles = prgSxd4.SetACADLineStyles(sACADLinFile, avIndex)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A302E0
    Public Function GetLineStyleNames(ByRef sLineStyleNames() As String) As Short
        SetIndex()
        GetLineStyleNames = oPropC.GetLineStyleNames(sLineStyleNames)
    End Function

    '##ModelId=3F04B2A302E4
    Public Function LineStyleIndexByName(ByRef sLineStyleName As String) As Short
        SetIndex()
        LineStyleIndexByName = oPropC.LineStyleIndexByName(sLineStyleName)
    End Function

    '##ModelId=3F04B2A302EE
    Public Function SetLineStyle(ByVal Index As Short, ByVal sLineStyle As String) As Boolean
        SetIndex()
        ' The redraw runs even if oPropC rejects the index or style and returns False.
        SetLineStyle = oPropC.SetLineStyle(Index, sLineStyle)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A402CA
    Public Function GetLineStyle(ByVal Index As Short) As String
        SetIndex()
        GetLineStyle = oPropC.GetLineStyle(Index)
    End Function

    '##ModelId=3F04B2A402CE
    Public Function SetLineStyles(ByRef sLineStyles() As String) As Boolean
        SetIndex()
        SetLineStyles = oPropC.SetLineStyles(sLineStyles)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A400C2
    Public Function GetLineStyles(ByRef sLineStyles() As String) As Integer
        SetIndex()
        GetLineStyles = oPropC.GetLineStyles(sLineStyles)
    End Function

    '##ModelId=3F04B2A400C6
    Public Function CreateACADLineStyleString(ByRef sStyleFile As String, ByRef sStyleName As String) As String
        SetIndex()
        ' Only builds and returns the style string; nothing is applied, so there is no redraw.
        CreateACADLineStyleString = prgSxd4.sACADLineStyleString(sStyleFile, sStyleName)
    End Function

    '##ModelId=3F04B2A500ED
    Public Function SaveFonts(ByRef sFontFile As String) As Boolean
        SetIndex()
        SaveFonts = prgSxd4.SaveCurrentFonts(sFontFile, avIndex)
    End Function

    '##ModelId=3F04B2A500F0
    Public Function LoadFonts(ByRef sFontFile As String) As Boolean
        SetIndex()
        ' The redraw and change flag do not depend on whether the font file was applied.
        LoadFonts = prgSxd4.SetCYRAZOFonts(sFontFile, avIndex)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A50109
    Public Sub SetFontName(ByVal Index As Short, ByVal sFontName As String)
        ' -1 is the marker for the control's own FontCharset. For example, SetFontName(3, "Arial")
        ' calls the three-argument overload, which replaces -1 with FontCharset.
        Dim lFontSet As Integer = -1
        SetFontName(Index, sFontName, lFontSet)
    End Sub

    '##ModelId=3F04B2A5010C
    Public Sub SetFontName(ByVal Index As Short, ByVal sFontName As String, ByVal lFontSet As Integer)
        SetIndex()
        ' Only -1 is replaced; any other charset, including 0, is passed through unchanged, and an
        ' explicit -1 from a caller gets the same default.
        If lFontSet = -1 Then
            lFontSet = FontCharset
        End If
        oPropC.SetFontName(Index, sFontName, lFontSet)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Sub

    '##ModelId=3F04B2A502E5
    Public Sub GetFontName(ByVal Index As Short, ByRef sFontName As String, ByRef lFontSet As Integer)
        SetIndex()
        oPropC.GetFontName(Index, sFontName, lFontSet)
    End Sub

    '##ModelId=3F04B2A502F6
    Public Function SetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Boolean
        SetIndex()
        ' Names and charsets go through as given. There is no -1 default substitution here, unlike
        ' SetFontName.
        SetFonts = oPropC.SetFonts(sFonts, lFontsSet)
        If fStart And Me.Enabled Then
            ExecCommand(CyrazoCommand.Redraw_c)
            oDimC.IsChanged = True
        End If
    End Function

    '##ModelId=3F04B2A50103
    Public Function GetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Short
        SetIndex()
        GetFonts = oPropC.GetFonts(sFonts, lFontsSet)
    End Function

    '##ModelId=3F04B2A5011D
    Private Sub StartMagnify()
        SetIndex()
        ' When called before start, the method returns silently after SetIndex and no magnifier
        ' element is created.
        If Not fStart Then
            Return
        End If
        ' Errors in the following steps are skipped and execution continues, so the Visible
        ' toggles and refresh still run even if Load fails.
        On Error Resume Next
        ' ZoomMagnify_c is one of the commands ExecCommand does not end magnify for, so this call
        ' does not tear down an existing magnifier.
        ExecCommand(CyrazoCommand.ZoomMagnify_c)
        oDimC.MagnifyOn = True
        ' The current Count becomes the new element's index. RefreshPicControlPicture and
        ' EndMagnify both treat index 0 specially.
        oDimC.PicControlIndex = PicControl.Count()
        PicControl.Load(CShort(oDimC.PicControlIndex))
        ' The element stays hidden while its pictures are built and is shown only after
        ' RefreshPicControlPicture returns.
        PicControl.Item(CShort(oDimC.PicControlIndex)).Visible = False
        RefreshPicControlPicture(oDimC.PicControlIndex)
        PicControl.Item(CShort(oDimC.PicControlIndex)).Visible = True
    End Sub

    '##ModelId=3F04B2A50123
    Private Sub RefreshPicControlPicture(ByVal mIndex As Integer)
        Dim Left As Single
        Dim Top As Single
        Dim Width As Single
        Dim Height As Single
        ' Element 0 is never repainted by this routine, and nothing happens while magnify is off.
        If Not oDimC.MagnifyOn Or mIndex = 0 Then Return
        On Error GoTo HandleErr
        ' Because HandleErr resumes at the next statement, an error partway through still runs on
        ' to ao = False at the end.
        If ao Then Return
        ao = True
        ' qs is 2300 divided by the larger client dimension, never below 1. For example, a
        ' 1000×500 client gives 2.3 and 4.6, so qs = 2.3; a 3000×2000 client gives about 0.77,
        ' which is raised to 1. A zero dimension gives an infinite Single ratio, so the other
        ' dimension decides.
        Dim qsWidth As Single = 2300 / (Me.ClientRectangle.Width)
        Dim qsHeight As Single = 2300 / (Me.ClientRectangle.Height)
        Dim qs As Single

        If qsWidth < qsHeight Then
            qs = qsWidth
        Else
            qs = qsHeight
        End If
        If qs < 1 Then
            qs = 1
        End If

        ' oPropC holds qs only while the bitmaps are rendered; it is set back to 1 after the
        ' scaled pass.
        oPropC.MagnifyQualityScale = qs


        ' First pass: render the current view at client size into Pic_Temp. A clone is stored as
        ' the element's PicAll so that reusing Pic_Temp later does not change it.
        Pic_Temp.BackColor = Me.BackColor
        Pic_Temp.Left = 0
        Pic_Temp.Top = 0
        Pic_Temp.Width = Me.ClientRectangle.Width
        Pic_Temp.Height = Me.ClientRectangle.Height
        InitPictureboxImage(Pic_Temp)

        oBmpScreenC.SaveToPicture(Pic_Temp)
        Me.PicControl.Item(mIndex).PicAll = CType(Pic_Temp.Image.Clone, Image)
        ' PicTemp, a separate box from Pic_Temp, is laid over the whole control with the same
        ' snapshot for the duration of the scaled pass, and is hidden again at the end.
        PicTemp.BorderStyle = 0
        PicTemp.Top = 0
        PicTemp.Left = 0
        PicTemp.Width = Me.Width
        PicTemp.Height = Me.Height
        PicTemp.BackColor = Me.BackColor
        PicTemp.Image = CType(Pic_Temp.Image.Clone, Image)
        PicTemp.Visible = True
        ClearTempPic()
        ' The zoom bounds are captured before ScaleWidth/ScaleHeight change, so SetBoundsZoom can
        ' reapply the same view rectangle at both scales.
        GetBoundsZoom(Left, Top, Width, Height)
        Me.PicControl.Item(mIndex).MagnifyQualityScale = qs
        Me.PicControl.Item(mIndex).Top = -1
        Me.PicControl.Item(mIndex).Left = -1
        Me.PicControl.Item(mIndex).Width = Me.Width
        Me.PicControl.Item(mIndex).Height = Me.Height
        Me.PicControl.Item(mIndex).BackColor = Me.BackColor
        ' When qs > 1, the drawing scale is multiplied by qs and the bounds are reapplied, so the
        ' same view renders into a larger bitmap. For example, a 1000×500 element with qs = 2.3
        ' gets a 2300×1150 Pic_Temp. Scroll-position updates are paused meanwhile.
        If qs <> 1 Then
            fPauseScrollPositions = True
            oCyrazoC.ScaleWidth = oCyrazoC.ScaleWidth * qs
            oCyrazoC.ScaleHeight = oCyrazoC.ScaleHeight * qs
            SetBoundsZoom(Left, Top, Width, Height)
        End If
        Me.PicControl.Item(mIndex).MousePointer = Me.Cursor
        Me.PicControl.Item(mIndex).Magnify = oPropC.MagnifyScale
        Me.PicControl.Item(mIndex).LenzSize = oPropC.MagnifyLensSize
        ' The element's size comes from Me.Width/Height (set above), not the client size,
        ' multiplied by qs.
        Pic_Temp.Width = Me.PicControl.Item(mIndex).Width() * qs
        Pic_Temp.Height = Me.PicControl.Item(mIndex).Height() * qs
        InitPictureboxImage(Pic_Temp)
        oBmpScreenC.SaveToPicture(Pic_Temp)
        Me.PicControl.Item(mIndex).Picture = Pic_Temp.Image

        ' Undo in reverse: reset the quality scale, divide by the same qs, reapply the saved
        ' bounds, and resume scroll positions. The result matches the earlier scale up to Single
        ' rounding.
        oPropC.MagnifyQualityScale = 1.0!
        If qs <> 1 Then
            oCyrazoC.ScaleWidth = oCyrazoC.ScaleWidth / qs
            oCyrazoC.ScaleHeight = oCyrazoC.ScaleHeight / qs
            SetBoundsZoom(Left, Top, Width, Height)
            fPauseScrollPositions = False
        End If
        ClearTempPic()
        PicTemp.Visible = False
        PicTemp.Width = 1
        PicTemp.Height = 1
        ' Only PicTemp's own image is disposed; it was a clone, so Pic_Temp's image, now the
        ' element's Picture, is not this object.
        PicTemp.Image.Dispose()
        ao = False
        Return
HandleErr:
        ' Every error in this routine resumes at the following statement rather than aborting.
        Resume Next
    End Sub

    '##ModelId=3F04B2A50127
    Private Sub EndMagnify()

        ' Failures while unloading or erasing are skipped, so MagnifyOn is still cleared.
        On Error Resume Next
        SetIndex()

        ' The quality scale is reset even when magnify was not on.
        Me.oPropC.MagnifyQualityScale = 1.0!
        If oDimC.MagnifyOn Then
            Me.PicControl.Item(CShort(oDimC.PicControlIndex)).Visible = False
            ' Element 0 is only hidden, never unloaded; any other magnifier element is unloaded.
            If oDimC.PicControlIndex <> 0 Then
                Me.PicControl.Unload(CShort(oDimC.PicControlIndex))
            End If
        End If
        oDimC.MagnifyOn = False
        EraseZoomFiles()
    End Sub

    '##ModelId=3E2A1FED0023
    Private Sub ExecCommand(ByVal iCommand As CyrazoCommand)
        ' Every command except ZoomMagnify_c, ZoomPrevious_c and Resize_c first ends an active
        ' magnifier, so any setter that redraws also closes it.
        If oDimC.MagnifyOn AndAlso (iCommand <> CyrazoCommand.ZoomMagnify_c And iCommand <> CyrazoCommand.ZoomPrevious_c And iCommand <> CyrazoCommand.Resize_c) Then
            EndMagnify()
        End If
        Select Case iCommand
            Case CyrazoCommand.AutoLimits_c
                ' The zoom bitmap and zoom files are discarded before AutoLimits_c reaches
                ' oCyrazoC.
                oBmpScreenC.DeleteZoomBitmap()
                EraseZoomFiles()
                oCyrazoC.Command = iCommand
                Return
            Case CyrazoCommand.Dim_c
                Dim sel() As Integer
                Dim Type() As CyrazoItemType
                Dim iLayer() As Short
                Dim iColor() As Short
                Dim iLinType() As Short
                Dim iLinWide() As Short
                Dim ScaleLinType() As Single
                Dim ScaleText() As Single
                ' AndAlso means Type(1) is read only after a non-empty selection and a successful
                ' GetAttributes. Only the element at index 1 decides: if it is an ellipse, text or
                ' block, Dim_c becomes Cancel_c.
                If GetSelectedHandlesArr(sel) > 0 AndAlso GetAttributes(sel, Type, iLayer, iColor, iLinType, iLinWide, ScaleLinType, ScaleText) AndAlso (Type(1) = CyrazoItemType.Ellipse_i Or Type(1) = CyrazoItemType.Text_i Or Type(1) = CyrazoItemType.Block_i) Then
                    iCommand = CyrazoCommand.Cancel_c
                End If
                oCyrazoC.Command = iCommand
                Return

            Case CyrazoCommand.Redraw_c
                ' The zoom files are erased so the redraw does not reuse them.
                EraseZoomFiles()
                oCyrazoC.Command = iCommand

                Return
            Case CyrazoCommand.Copy_Win
                ' The selection is cleared with Unselect_c only when the copy succeeded; if
                ' nothing was selected, no command is sent.
                If Copy_Win() Then
                    oCyrazoC.Command = CyrazoCommand.Unselect_c
                End If
                Exit Select
            Case CyrazoCommand.Paste_Win
                ' The active command is cancelled while keeping the selection, then one point is
                ' requested under the "@_Paste_Win" tag.
                oCyrazoC.Command = CyrazoCommand.Cancel_Keep_Select_c
                Dim xpnt() As Single
                Dim ypnt() As Single
                Dim rot() As Single

                SelectPoints("@_Paste_Win" & Chr(0), 1, xpnt, ypnt, rot)

            Case CyrazoCommand.Print_c
                ' With PrintAllOn set, printing starts at once using PrintUnit_MM, cancelling the
                ' current command but keeping the selection if one exists. Otherwise two points
                ' are requested under the "@_Print" tag.
                If oPropC.PrintAllOn Then
                    Dim Keep_Select As Boolean
                    If isSelected() Then
                        oCyrazoC.Command = CyrazoCommand.Cancel_Keep_Select_c
                        Keep_Select = True
                    Else
                        oCyrazoC.Command = CyrazoCommand.Cancel_c
                        Keep_Select = False
                    End If
                    Dim sCunit As Single = oPropC.PrintUnit_MM
                    PrintToPrinter(Nothing, 0, sCunit, 0, 0, 0, 0, Keep_Select, False, oPropC.PrintExtendsOn, True)
                Else
                    oCyrazoC.Command = CyrazoCommand.Cancel_Keep_Select_c
                    Dim xpnt() As Single
                    Dim ypnt() As Single
                    Dim rot() As Single

                    SelectPoints("@_Print" & Chr(0), 2, xpnt, ypnt, rot, True, True)
                End If
            Case CyrazoCommand.Cut_Win

                ' Erase_c is issued only if the copy to the clipboard succeeded, so a failed copy
                ' never deletes the selection.
                If Copy_Win() Then
                    oCyrazoC.Command = CyrazoCommand.Erase_c
                End If
                Exit Select

            Case CyrazoCommand.Save_c, CyrazoCommand.Save_Load_c, CyrazoCommand.Save_As_c
                ' Cancel_c is sent first, so whatever command is active is cancelled before the
                ' save command is set.
                oCyrazoC.Command = CyrazoCommand.Cancel_c
                oCyrazoC.Command = iCommand
            Case Else
                oCyrazoC.Command = iCommand
                Exit Select
        End Select
    End Sub

    Private Function Copy_Win() As Boolean
        ' With nothing selected, the function returns the default False and nothing is copied.
        If isSelected() Then
            Dim scale As Single = oPropC.PrintUnit_MM
            ' A zero or negative print unit falls back to 10.
            If scale <= 0 Then
                scale = 10!
            End If
            Dim fSelected As Boolean = True
            Dim sScale As Single = 1.0!
            Dim aCorr As Single = 1.0321
            Dim xLeft, yTop, zMin, xRight, yBot, zMax As Single
            oCyrazoC.BoundsSelectedItems_Get(xLeft, yTop, zMin, xRight, yBot, zMax)
            SwapSingle(xLeft, yTop, xRight, yBot)

            ' Pixel size = CInt(2.54 × 1.0321 × twips-per-pixel × extent × scale). For example, 15
            ' twips per pixel, an extent of 10 and a scale of 10 give about 3932.3, so dx = 3932.
            ' A product outside the Integer range makes CInt throw, and no handler here catches
            ' it.
            Dim dx As Integer = CInt(2.54 * aCorr * Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelX() * (xRight - xLeft) * scale)
            Dim dy As Integer = CInt(2.54 * aCorr * Microsoft.VisualBasic.Compatibility.VB6.TwipsPerPixelY() * (yBot - yTop) * scale)
            Copy_Win = CopyToClipboard(dx, dy, fSelected, xLeft, yTop, xRight, yBot, sScale)
        End If
    End Function

    Private Function Paste_Win(ByRef xBase As Single, ByRef yBase As Single) As Integer
        ' The base point comes back through xBase/yBase, and the remaining PasteFromClipboard
        ' arguments are fixed.
        Paste_Win = PasteFromClipboard(xBase, yBase, 0, 0, 0, Nothing, -1, 8)
    End Function

#End Region

#Region "Control Events Handlers"
    Private Sub CyrazoComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoComboBox.Click
        SetIndex()
        ' The parent handle is used as a condition, so a zero handle suppresses the event; the
        ' same test guards every handler below.
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlClick(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, 0, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub

    Private Sub CyrazoComboBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CyrazoComboBox.TextChanged
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            Dim ChangeText As String = CyrazoComboBox.Text
            Dim sText As String = ChangeText
            bControlEventOn = True
            ' If a handler changes ChangeText, the comparison with the saved sText detects it.
            ' Writing the new text back fires TextChanged again, and the repeats stop once a
            ' handler leaves the text unchanged.
            RaiseEvent CyrazoControlChange(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, ChangeText)
            bControlEventOn = False
            If ChangeText <> sText Then
                oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
                CyrazoComboBox.Text = ChangeText
            End If
        End If
    End Sub

    Private Sub CyrazoComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoComboBox.SelectedIndexChanged
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            ' The validated text is compared with the control's stored text, not with the text
            ' before the event. Any difference clears the controls zoom bitmap, refreshes the
            ' stored text, erases the zoom files and regenerates the bitmap, in that order.
            Dim cControlCnt As Integer = oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)
            Dim sControlText As String = oAvControlsC.GetControlText(cControlCnt)
            Dim sChangeText As String = CyrazoComboBox.Text
            Dim cControlDecimals As Short = oAvControlsC.ControlDecimals(cControlCnt)
            bControlEventOn = True
            RaiseEvent CyrazoControlValidate(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, cControlDecimals, sChangeText)
            bControlEventOn = False
            If sChangeText <> sControlText Then
                oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
                oAvControlsC.RefreshText(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, sChangeText)
                EraseZoomFiles()
                RegenControlsZoomBitmap()
            End If
        End If

    End Sub

    Private Sub CyrazoComboBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoComboBox.GotFocus
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlGotFocus(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub

    Private Sub CyrazoTextBoxSimple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxSimple.Click
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlClick(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, 0, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub

    Private Sub CyrazoTextBoxSimple_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxSimple.DoubleClick
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlDblClick(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, 0, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub


    Private Sub CyrazoTextBoxMultiline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxMultiline.Click
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlClick(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, 0, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub

    Private Sub CyrazoTextBoxMultiline_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxMultiline.DoubleClick
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlDblClick(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, 0, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub


    Private Sub CyrazoTextBoxSimple_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxSimple.GotFocus
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlGotFocus(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub

    Private Sub CyrazoTextBoxMultiline_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CyrazoTextBoxMultiline.GotFocus
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            RaiseEvent CyrazoControlGotFocus(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus)
        End If
    End Sub

    Private Sub CyrazoComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CyrazoComboBox.KeyDown
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            Dim cControlCnt As Integer = oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)
            bControlEventOn = True
            ' CShort(e.Shift) turns the Boolean into -1 when Shift is held and 0 otherwise; that
            ' is the value handlers receive.
            RaiseEvent CyrazoControlKeyDown(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, CShort(e.KeyCode), CShort(e.Shift))
            bControlEventOn = False
        End If
        ' Return hides the control even when no parent handle is set, because this test is outside
        ' the If.
        If e.KeyCode = Keys.Return Then
            HideCyrazoControl()
        End If
    End Sub

    Private Sub CyrazoComboBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CyrazoComboBox.KeyPress
        SetIndex()
        If oAvControlsC.CurrentCyrazoControlParentHandle Then
            Dim cControlCnt As Integer = oAvControlsC.ControlCntByHandle(oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex)
            bControlEventOn = True
            ' The typed character is passed as its character code converted to Short.
            RaiseEvent CyrazoControlKeyPress(oAvControlsC.CurrentCyrazoControlType, oAvControlsC.CurrentCyrazoControlParentHandle, oAvControlsC.CurrentCyrazoControlIndex, oAvControlsC.CurrentCyrazoControlName, oAvControlsC.CurrentCyrazoControlTag, oAvControlsC.CurrentCyrazoControlStatus, CShort(Asc(e.KeyChar)))
            bControlEventOn = False
        End If
    End Sub
#End Region
End Class

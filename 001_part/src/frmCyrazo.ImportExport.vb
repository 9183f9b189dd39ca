' Brings external files into the drawing held by the cCyrazo1 control and writes the drawing out
' to other formats. ImportFromFile and ExportToFile build a file-type filter, show an open or save
' dialog, and pick an Import or Export function from the chosen file's extension. Each import
' checks that the file exists, reads the current drawing bounds, turns AutoRedraw off and shows
' the wait cursor, calls the control's matching Add_ method, and zooms to extents only when that
' call succeeds. The raster exports shown switch the control's BackColor to the configured export
' colour for the print call and then switch it back. AutoRedraw, the cursor and BackColor are the
' shared state that the two dispatchers' error handlers put back if an error escapes.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmCyrazo
    Inherits System.Windows.Forms.Form
#Region "Friend"
#End Region

    Private f As String

    ''' <summary>
    ''' Returns True only when Add_SHP reports success; every import below follows the same sequence
    ''' and differs only in the Add_ call and its arguments. No import has an error handler of its
    ''' own, so an error inside it skips the cursor and AutoRedraw reset at its end and goes to the
    ''' caller.
    ''' </summary>
    Public Function ImportSHP(ByRef sSHPFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        Dim lRecords As Integer
        ' A missing file ends the function before anything on the control changes, so the result
        ' is the default False.
        If Not IsFile(sSHPFile) Then Exit Function
        ' The bounds are recalculated first so that the values read back on the next line reflect
        ' the drawing as it is now, not as it was at an earlier calculation.
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        ' Redraw stays off while the shapes are added and comes back on only at the end, on both
        ' the success and the failure path.
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim values As String()
        ' The first three values read from GetBoundsDrawing are handed on, so what Add_SHP
        ' receives depends on the drawing already loaded. lRecords, values and the remaining
        ' literal arguments are passed in as they stand; nothing here reads them after the call.
        If cCyrazo1.Add_SHP(sSHPFile, sngMinX, sngMinY, sngMaxX, values, 0, lRecords, 0, 0, Nothing, 0, 0, -1, -1, -1, -1, Nothing) Then
            ImportSHP = True
            ' Zoom to extents runs only after a successful add, so a failed import leaves the view
            ' where it was.
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP, using Add_RTF; the result is True only when Add_RTF reports
    ''' success.
    ''' </summary>
    Public Function ImportRTF(ByRef sRTFFile As String) As Boolean
        Dim sngMinX As Single, sngMinY As Single, sngMinPY As Single, sngMaxX As Single, sngMaxY As Single, sngMaxPY As Single
        If Not IsFile(sRTFFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim values As String()
        If cCyrazo1.Add_RTF(sRTFFile, sngMinX, sngMinY, sngMaxX, values, -1, Nothing) Then
            ImportRTF = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP. Add_PLT gets only the file and the first three bound values and
    ''' no output arguments.
    ''' </summary>
    Public Function ImportPLT(ByRef sPLTFile As String) As Boolean
        Dim sngMinX As Single, sngMinY As Single, sngMinPY As Single, sngMaxX As Single, sngMaxY As Single, sngMaxPY As Single
        If Not IsFile(sPLTFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_PLT(sPLTFile, sngMinX, sngMinY, sngMaxX) Then
            ImportPLT = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP, except that success is judged from the handle Add_PCX returns
    ''' rather than from a Boolean.
    ''' </summary>
    Public Function ImportPCX(ByRef sPCXFile As String) As Boolean
        Dim sngMinX As Single, sngMinY As Single, sngMinPY As Single, sngMaxX As Single, sngMaxY As Single, sngMaxPY As Single
        If Not IsFile(sPCXFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Add_PCX returns the new picture's handle, 0 when nothing was added.
        If cCyrazo1.Add_PCX(sPCXFile, sngMinX, sngMinY) <> 0 Then
            ImportPCX = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP. Unlike the other imports, it sets the wait cursor before turning
    ''' AutoRedraw off.
    ''' </summary>
    Public Function ImportDXF(ByRef sDXFFile As String) As Boolean
        Dim sngMinX As Single, sngMinY As Single, sngMinPY As Single, sngMaxX As Single, sngMaxY As Single, sngMaxPY As Single
        If Not IsFile(sDXFFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        cCyrazo1.AutoRedraw = False
        ' These two properties are set before Add_DXF and are not reset here, so they stay on for
        ' everything done with cCyrazo1 afterwards.
        cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.doublePenWidth, True)
        cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.SingleLineFont, True)
        Dim values As String()
        ' The second argument is an empty string and the three flags are False; the first three
        ' bound values are passed as in the other imports.
        If cCyrazo1.Add_DXF(sDXFFile, "", sngMinX, sngMinY, sngMaxX, values, False, False, False, Nothing) Then
            ImportDXF = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP, using Add_XML with the file and the first three bound values.
    ''' </summary>
    Public Function ImportXML(ByRef sXmlFile As String) As Boolean
        Dim sngMinX As Single, sngMinY As Single, sngMinPY As Single, sngMaxX As Single, sngMaxY As Single, sngMaxPY As Single
        If Not IsFile(sXmlFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_XML(sXmlFile, sngMinX, sngMinY, sngMaxX) Then
            ImportXML = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP. Add_SVG is also given a values array and an svgElements object,
    ''' and the result comes only from its Boolean return.
    ''' </summary>
    Public Function ImportSVG(ByRef sSVGFile As String) As Boolean
        Dim sngMinX As Single, sngMinY As Single, sngMinPY As Single, sngMaxX As Single, sngMaxY As Single, sngMaxPY As Single
        If Not IsFile(sSVGFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim values As String()
        Dim svgElements As Object
        If cCyrazo1.Add_SVG(sSVGFile, sngMinX, sngMinY, sngMaxX, values, svgElements) Then
            ImportSVG = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP, for a plain text file.
    ''' </summary>
    Public Function ImportTXT(ByRef sTXTFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        If Not IsFile(sTXTFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim values As String()
        ' Add_TextFile returns the new text's handle. The file is added with the control's current
        ' PenFontScale and PenFontNumber, so the result follows whatever pen font settings are
        ' active when this runs.
        If cCyrazo1.Add_TextFile(sTXTFile, sngMinX, sngMinY, sngMaxX, cCyrazo1.PenFontScale, cCyrazo1.PenFontNumber, 0, values, 0, 0, 1, -1) <> 0 Then
            ImportTXT = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same sequence as ImportSHP, for a video file. Its success test is a non-zero handle, as in
    ''' ImportPCX.
    ''' </summary>
    Public Function ImportAVI(ByRef sAVIFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        If Not IsFile(sAVIFile) Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim values As String()
        ' Add_AVI gets the fixed numbers 5, 5, 15, 15 instead of the bounds fetched above, so its
        ' arguments do not depend on the existing drawing. It returns the new item's handle.
        If cCyrazo1.Add_AVI(sAVIFile, 5, 5, 15, 15, 0, values, 0) <> 0 Then
            ImportAVI = True
            Call CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoZoomExtents)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Returns the result of the import that handles the chosen file. It returns False when the
    ''' dialog is cancelled, when the extension has no matching case, or when an error is caught.
    ''' </summary>
    Public Function ImportFromFile(Optional ByRef sExtension As String = "") As Boolean
        Dim sFilter As String
        Dim sFile As String, sExt As String, sMsg As String
        ' Errors raised inside the Import functions called below end up in this handler, because
        ' those functions have no handler of their own.
        On Error GoTo ErrorHandler
        sMsg = g_oTranslator.GetText("IMPORTFROMFILE")
        ' When the translator has no text for the key, the English title is used instead.
        If sMsg = "" Then sMsg = "Import File..."
        ' A caller that passes "DXF", in any letter case, gets a dialog that lists only DXF files.
        If sExtension <> "" Then
            Select Case VB.UCase(sExtension)
                Case "DXF"
                    sFilter = "ACAD drawing (*.DXF)|*.DXF"
            End Select
        Else
            ' Each description|pattern pair ends with a separator so that the next pair can be
            ' joined straight on. Only the final "All files" pair has no trailing bar, which keeps
            ' the filter string in well-formed pairs.
            sFilter = "ACAD drawing (*.DXF)|*.DXF|"
            ' The DWG entry appears only when ODX.DLL is present in the system directory.
            If IsFile(NormalizePath(SystemDirectory) & "ODX.DLL") Then
                sFilter = sFilter & "ACAD drawing (*.DWG)|*.DWG|"
            End If
            sFilter = sFilter & "CYRAZO drawing (*.AVX)|*.AVX|"
            sFilter = sFilter & "CYRAZO XML drawing (*.XML)|*.XML|"
            sFilter = sFilter & "SVG drawing (*.SVG)|*.SVG|"
            sFilter = sFilter & "SHP drawing (*.SHP)|*.SHP|"
            sFilter = sFilter & "PLT drawing (*.PLT)|*.PLT|"
            sFilter = sFilter & "Windows Metafile (*.WMF)|*.WMF|"
            sFilter = sFilter & "RTF Word Document (*.RTF)|*.RTF|"
            sFilter = sFilter & "AVI video files (*.AVI)|*.AVI|"
            sFilter = sFilter & "Picture (*.BMP)|*.BMP|"
            sFilter = sFilter & "Picture (*.JPG)|*.JPG|"
            sFilter = sFilter & "Picture (*.GIF)|*.GIF|"
            sFilter = sFilter & "Picture (*.ICO)|*.ICO|"
            sFilter = sFilter & "Picture (*.PCX)|*.PCX|"
            sFilter = sFilter & "Picture (*.PNG)|*.PNG|"
            sFilter = sFilter & "Text file (*.TXT)|*.TXT|"
            sFilter = sFilter & "All files (*.*)|*.*"
        End If
        With CommonDialog1Open
            .InitialDirectory = g_AVXDir
            ' The file name is cleared before the dialog opens. If the user cancels, the name is
            ' still empty, and the check below treats that as nothing chosen.
            .FileName = ""
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            .Title = sMsg
            .Filter = sFilter
            ' The dialog's return value is not checked; the choice is judged only from FileName
            ' afterwards.
            Call .ShowDialog()
        End With
        If CommonDialog1Open.FileName <> "" Then
            sFile = CommonDialog1Open.FileName
            sExt = FParseExt(sFile)
            ' The extension is upper-cased before the match, so "plan.dxf" and "PLAN.DXF" both go
            ' to ImportDXF.
            Select Case VB.UCase(sExt)
                Case "AVX"
                    ImportFromFile = ImportAVX(sFile)
                Case "DXF"
                    ImportFromFile = ImportDXF(sFile)
                Case "SHP"
                    ImportFromFile = ImportSHP(sFile)
                Case "PLT"
                    ImportFromFile = ImportPLT(sFile)
                Case "PCX"
                    ImportFromFile = ImportPCX(sFile)
                ' All six of these picture and metafile types share the single ImportPicture path.
                Case "WMF", "BMP", "JPG", "GIF", "ICO", "PNG"
                    ImportFromFile = ImportPicture(sFile)
                Case "RTF"
                    ImportFromFile = ImportRTF(sFile)
                Case "XML"
                    ImportFromFile = ImportXML(sFile)
                Case "SVG"
                    ImportFromFile = ImportSVG(sFile)
                Case "AVI"
                    ImportFromFile = ImportAVI(sFile)
                Case "TXT"
                    ImportFromFile = ImportTXT(sFile)
                ' An extension with no case here, such as one picked under "All files", ends the
                ' function with False and imports nothing.
                Case Else
                    Exit Function
            End Select
        End If
        Exit Function
' This puts back the cursor and redraw state that an import left behind when it failed partway,
' and then returns False.
ErrorHandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
        Exit Function
    End Function
    ''' <summary>
    ''' Returns the result of the export that matches the chosen extension. It returns False on
    ''' cancel, on an unmatched extension, or on a caught error.
    ''' </summary>
    Public Function ExportToFile(Optional ByRef sExtension As String = "") As Boolean
        Dim sFilter As String, sTitle As String
        Dim sFile As String, sExt As String
        ' The colour is captured before any export runs, so the handler can put it back if an
        ' export fails while its temporary export background is still set.
        Dim oBackColor As Object = cCyrazo1.BackColor
        On Error GoTo ErrorHandler
        sTitle = g_oTranslator.GetText("EXPORTTOFILE")
        If sTitle = "" Then sTitle = "Export File..."
        ' A preset extension narrows the dialog to the DXF, BMP, PLT or PIC entry.
        If sExtension <> "" Then
            Select Case VB.UCase(sExtension)
                Case "DXF"
                    sFilter = "ACAD drawing (*.DXF)|*.DXF"
                Case "BMP"
                    sFilter = "Picture (*.BMP)|*.BMP"
                Case "PLT"
                    sFilter = "PLT drawing (*.PLT)|*.PLT"
                Case "PIC"
                    sFilter = "Picture (*.PIC)|*.PIC"
            End Select
        Else
            ' The list is joined with the same trailing-bar rule as the import filter, and the DWG
            ' entry again depends on ODX.DLL.
            sFilter = "ACAD drawing (*.DXF)|*.DXF|"
            If IsFile(NormalizePath(SystemDirectory) & "ODX.DLL") Then
                sFilter = sFilter & "ACAD drawing (*.DWG)|*.DWG|"
            End If
            sFilter = sFilter & "Scalable Vector Graphics SVG (*.SVG)|*.SVG|"
            sFilter = sFilter & "Windows Metafile (*.WMF)|*.WMF|"
            sFilter = sFilter & "Portable Document Format (*.PDF)|*.PDF|"
            sFilter = sFilter & "RTF Word Document (*.RTF)|*.RTF|"
            sFilter = sFilter & "PLT drawing (*.PLT)|*.PLT|"
            sFilter = sFilter & "Picture (*.BMP)|*.BMP|"
            sFilter = sFilter & "Picture (*.PIC)|*.PIC|"
            sFilter = sFilter & "Picture (*.JPG)|*.JPG|"
            sFilter = sFilter & "Picture (*.PNG)|*.PNG|"
            sFilter = sFilter & "Picture (*.GIF)|*.GIF|"
            sFilter = sFilter & "Picture (*.TIF)|*.TIF|"
            sFilter = sFilter & "CYRAZO XML drawing (*.XML)|*.XML|"
            sFilter = sFilter & "All files (*.*)|*.*"
        End If
        With CommonDialog1Save
            .InitialDirectory = g_AVXDir
            .FileName = ""
            On Error GoTo ErrorHandler
            .Title = sTitle
            .Filter = sFilter
            ' With OverwritePrompt on, the dialog itself asks the user before an existing file is
            ' chosen.
            .OverwritePrompt = True
            Call .ShowDialog()
            sFile = .FileName
        End With
        ' An empty name after the dialog means it was cancelled, and the function returns False.
        If sFile = "" Then Exit Function
        sExt = FParseExt(sFile)
        ' The upper-cased extension picks the writer, so "Out.Png" goes to ExportPNGFile.
        Select Case VB.UCase(sExt)
            Case "DXF"
                ExportToFile = ExportDXFFile(sFile)
            Case "WMF"
                ExportToFile = ExportWMFFile(sFile)
            Case "BMP"
                ExportToFile = ExportBMPFile(sFile)
            Case "SVG"
                ExportToFile = ExportSVGFile(sFile)
            Case "PIC"
                ExportToFile = ExportPICFile(sFile)
            Case "PLT"
                ExportToFile = ExportPLTFile(sFile)
            Case "JPG"
                ExportToFile = ExportJPGFile(sFile)
            Case "PNG"
                ExportToFile = ExportPNGFile(sFile)
            Case "GIF"
                ExportToFile = ExportGIFFile(sFile)
            Case "TIF"
                ExportToFile = ExportTIFFile(sFile)
            Case "PDF"
                ExportToFile = ExportPDFFile(sFile)
            Case "XML"
                ExportToFile = ExportXMLFile(sFile)
            Case "RTF"
                ExportToFile = ExportRTFFile(sFile)
            Case Else
                Exit Function
        End Select
        Exit Function
' The exporters swap BackColor around their print call. An error escaping from one of them skips
' its own restore, so the colour captured at entry is put back here.
ErrorHandler:
        cCyrazo1.BackColor = oBackColor
        Exit Function
    End Function
    ''' <summary>
    ''' Renders to a bitmap at the configured pixel size on the export background colour, and
    ''' returns whatever PrintToBMP returns.
    ''' </summary>
    Public Function ExportBMPFile(ByRef sBMPFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        Dim PixWidth As Integer, PixHeight As Integer
        ' An empty name returns False without touching the control; the target file is not
        ' required to exist.
        If sBMPFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMinPY, sngMaxX, sngMaxY, sngMaxPY)
        ' Val reads the leading number of the setting. "800px" gives 800 and "abc" gives 0, and a
        ' fraction is rounded when it is stored in the Integer.
        PixWidth = Val(g_ExportPicturePixWidth)
        PixHeight = Val(g_ExportPicturePixHeight)
        ' A zero or negative size, including a setting that cannot be read as a number, falls back
        ' to 300 pixels.
        If PixWidth <= 0 Then PixWidth = 300
        If PixHeight <= 0 Then PixHeight = 300
        Dim g_OleBackColor As Integer
        ' The current background is kept as an integer colour in a local variable so that it can
        ' be restored after printing.
        g_OleBackColor = LibApi.TranslateColor(cCyrazo1.BackColor)
        ' For the duration of the print, the background becomes the colour number held in
        ' g_BMPBackColor.
        cCyrazo1.BackColor = VB6.TranslateColor(Val(g_BMPBackColor))
        ' The bounds go in as MinX, MinY, MaxX, MaxY.
        ExportBMPFile = cCyrazo1.PrintToBMP(sBMPFile, PixWidth, PixHeight, cCyrazo1.isSelected, sngMinX, sngMinY, sngMaxX, sngMaxY, 1)
        ' This restores the saved background, but only on the normal path. If an error occurs,
        ' ExportToFile's handler restores the colour instead.
        cCyrazo1.BackColor = VB6.TranslateColor(g_OleBackColor)
    End Function
    ''' <summary>
    ''' Follows the same steps as ExportBMPFile and writes through PrintToJPG.
    ''' </summary>
    Public Function ExportJPGFile(ByRef sJPGFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        Dim PixWidth As Integer, PixHeight As Integer
        If sJPGFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMinPY, sngMaxX, sngMaxY, sngMaxPY)
        PixWidth = Val(g_ExportPicturePixWidth)
        PixHeight = Val(g_ExportPicturePixHeight)
        If PixWidth <= 0 Then PixWidth = 300
        If PixHeight <= 0 Then PixHeight = 300
        Dim g_OleBackColor As Integer
        g_OleBackColor = LibApi.TranslateColor(cCyrazo1.BackColor)
        cCyrazo1.BackColor = VB6.TranslateColor(Val(g_BMPBackColor))
        ' The quality property is set to 100 and is not reset here, so it stays on the control
        ' after the export.
        cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.intGraphicQuality, 100)
        ExportJPGFile = cCyrazo1.PrintToJPG(sJPGFile, PixWidth, PixHeight, cCyrazo1.isSelected, sngMinX, sngMinY, sngMaxX, sngMaxY, 1)
        cCyrazo1.BackColor = VB6.TranslateColor(g_OleBackColor)
    End Function
    ''' <summary>
    ''' Follows the same size and background handling as ExportBMPFile. PrintToPNG is given only the
    ''' file name and the pixel size.
    ''' </summary>
    Public Function ExportPNGFile(ByRef sPNGFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        Dim PixWidth As Integer, PixHeight As Integer
        If sPNGFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMaxX, sngMaxPY, sngMaxY, sngMinPY)
        PixWidth = Val(g_ExportPicturePixWidth)
        PixHeight = Val(g_ExportPicturePixHeight)
        If PixWidth <= 0 Then PixWidth = 300
        If PixHeight <= 0 Then PixHeight = 300
        Dim g_OleBackColor As Integer
        g_OleBackColor = LibApi.TranslateColor(cCyrazo1.BackColor)
        cCyrazo1.BackColor = VB6.TranslateColor(Val(g_BMPBackColor))
        ExportPNGFile = cCyrazo1.PrintToPNG(sPNGFile, PixWidth, PixHeight)
        cCyrazo1.BackColor = VB6.TranslateColor(g_OleBackColor)
    End Function
    ''' <summary>
    ''' Follows the same steps as ExportBMPFile and writes through PrintToGIF with the same
    ''' arguments.
    ''' </summary>
    Public Function ExportGIFFile(ByRef sGIFFile As String) As Boolean
        Dim sngMaxX As Single, sngMinX As Single, sngMinY As Single, sngMaxY As Single
        Dim sngMinPY As Single, sngMaxPY As Single
        Dim PixWidth As Integer, PixHeight As Integer
        If sGIFFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(sngMinX, sngMinY, sngMinPY, sngMaxX, sngMaxY, sngMaxPY)
        PixWidth = Val(g_ExportPicturePixWidth)
        PixHeight = Val(g_ExportPicturePixHeight)
        If PixWidth <= 0 Then PixWidth = 300
        If PixHeight <= 0 Then PixHeight = 300
        Dim g_OleBackColor As Integer
        g_OleBackColor = LibApi.TranslateColor(cCyrazo1.BackColor)
        cCyrazo1.BackColor = VB6.TranslateColor(Val(g_BMPBackColor))
        ExportGIFFile = cCyrazo1.PrintToGIF(sGIFFile, PixWidth, PixHeight, cCyrazo1.isSelected, sngMinX, sngMinY, sngMaxX, sngMaxY, 1)
        cCyrazo1.BackColor = VB6.TranslateColor(g_OleBackColor)
    End Function

End Class

' Exports the drawing held by cCyrazo1 to picture, plotter, vector, document, XML and CAD files,
' runs print preview, reports a few status flags, and reacts to point-picking events to place
' imported files, shapes, blocks, array copies, webcam photos and text. The file-based exports
' other than XML and PDF call CalcBoundsDrawing, read the result with GetBoundsDrawing, and pass
' those bounds to the matching PrintTo method on the control. Point-driven actions run in two
' steps: a caller such as ImportLibrary stores the file, angle and scale in form fields and calls
' SelectPoints with an id string. cCyrazo1_SelectedPoints later dispatches on that id and reads
' those fields. The m_bImportFromLib flag set during that dispatch is read and cleared by
' cCyrazo1_NewUserItems.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports Cyrazo
Imports Cyrazo.avMath
Imports Cyrazo.avGeom
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Friend Class frmCyrazo
    Inherits System.Windows.Forms.Form

    'SAVE FUNCTIONS
#Region "Export PIC File"
    ''' <summary>
    ''' Returns False without writing anything when the path is empty; otherwise the result is what
    ''' PrintToTIF reports. The control's isSelected() result is passed through as the fifth
    ''' argument.
    ''' </summary>
    Function ExportTIFFile(ByRef sTIFFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single
        Dim nOLEBackcolor As Integer

        If sTIFFile = "" Then Exit Function
        ' CalcBoundsDrawing runs first so that GetBoundsDrawing returns bounds for the drawing's
        ' current contents; the same pair is used by every bounded export below.
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

        ' Val turns a blank or non-numeric setting into 0, which the next two lines replace with
        ' 300. For example, "640" gives 640 and "" gives 300.
        Dim nW As Integer = Val(g_ExportPicturePixWidth)
        Dim nH As Integer = Val(g_ExportPicturePixHeight)
        If nW <= 0 Then nW = 300
        If nH <= 0 Then nH = 300

        ' The current background is saved as an OLE colour integer so it can be put back after the
        ' export, which is drawn on the g_BMPBackColor background.
        nOLEBackcolor = ColorTranslator.ToOle(cCyrazo1.BackColor)
        cCyrazo1.BackColor = ColorTranslator.FromOle(Val(g_BMPBackColor))
        ExportTIFFile = cCyrazo1.PrintToTIF(sTIFFile, nW, nH, cCyrazo1.isSelected(), LLeft, tTop, PicWidth, PicHeight, 1)
        cCyrazo1.BackColor = ColorTranslator.FromOle(nOLEBackcolor)
    End Function

    ''' <summary>
    ''' The PDF is produced by a temporary frmPrintPreview. Printer pixel-width settings are applied
    ''' before the export and screen settings after it, in the same sequence PrintPreview uses.
    ''' </summary>
    Function ExportPDFFile(ByRef sPDFFile As String) As Boolean

        If sPDFFile = "" Then Exit Function

        ' The printer width is applied only when the setting evaluates to exactly 1; any other
        ' value, including a blank one, turns cDoForsPrinter off.
        If Val(g_PrintPrinterPixelWidth) = 1 Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, True)
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoPrinterPixelWidth, CSng(Val(g_PrinterPixelWidth)))
        Else
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, False)
        End If

        Dim myForm As New frmPrintPreview
        ExportPDFFile = myForm.ExportToPDF(cCyrazo1, sPDFFile)

        myForm.Close()
        myForm.Dispose()

        ' Screen settings are chosen the same way, from g_DisplayScreenPixelWidth and
        ' g_ScreenPixelWidth.
        If Val(g_DisplayScreenPixelWidth) = 1 Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, True)
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoPrinterPixelWidth, CSng(Val(g_ScreenPixelWidth)))
        Else
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, False)
        End If
        ' Like PrintPreview, this ends by setting Command to cPrintPreview after the screen
        ' settings are back in place.
        cCyrazo1.Command = Cyrazo.CyrazoCommand.cPrintPreview
    End Function

    ''' <summary>
    ''' Applies printer pixel-width settings, renders once to a throwaway bitmap, shows the modal
    ''' preview, then reapplies the screen settings.
    ''' </summary>
    Sub PrintPreview()
        Dim myForm As New frmPrintPreview
        Dim sFileName As String = GetTempFile()

        If Val(g_PrintPrinterPixelWidth) = 1 Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, True)
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoPrinterPixelWidth, CSng(Val(g_PrinterPixelWidth)))
        Else
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, False)
        End If
        'Latest change:
        'We need to goet the chage: action messed up in MDIChildDeactivate when
        'showing the avaxproperties dialog (or print preview)
        'Filly draw twice to be sure, the WMFClip from the RecDC is still valid
        'We could improve this by just validating the WMFClip
        'but we only create it again when switching between MDI childeren 
        'or when the drawing is changed (the setwmfclip (ona sneed to draw again...)
        'We have to examine what gives the best performance
        cCyrazo1.PrintToBMP(sFileName, 100, 100)
        ' The bitmap file itself is not needed. Only the render matters, so the temporary file is
        ' deleted straight away.
        DeleteFile(sFileName)

        myForm.Setup(cCyrazo1)
        ' BeforeLoadForm and AfterLoadForm bracket the modal dialog. ShowDialog blocks until the
        ' preview closes, so the settings below are restored only after the user is done.
        BeforeLoadForm()
        myForm.ShowDialog()
        AfterLoadForm()
        myForm.Close()
        myForm.Dispose()

        If Val(g_DisplayScreenPixelWidth) = 1 Then
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, True)
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoPrinterPixelWidth, CSng(Val(g_ScreenPixelWidth)))
        Else
            cCyrazo1.SetCyrazoProperty(CyrazoProp.cDoForsPrinter, False)
        End If
        cCyrazo1.Command = Cyrazo.CyrazoCommand.cPrintPreview
    End Sub

    ''' <summary>
    ''' Saves the control's XMLDoc to the given path. The result is True only when a document
    ''' exists; a Nothing document or an empty path returns False and writes nothing.
    ''' </summary>
    Function ExportXMLFile(ByRef sXmlFile As String) As Boolean

        If sXmlFile = "" Then Exit Function

        Dim myXMLDoc As Xml.XmlDocument = cCyrazo1.XMLDoc

        If Not myXMLDoc Is Nothing Then
            myXMLDoc.Save(sXmlFile)
            ExportXMLFile = True
        End If
        myXMLDoc = Nothing

    End Function

    ''' <summary>
    ''' The plotter export takes only the drawing bounds; no pixel size or background colour is
    ''' involved.
    ''' </summary>
    Function ExportPLTFile(ByRef sPLTFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single

        If sPLTFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

        ExportPLTFile = cCyrazo1.PrintToPLT(sPLTFile, LLeft, tTop, PicWidth, PicHeight)
    End Function
    ''' <summary>
    ''' Same steps as the plotter export, passing the bounds to PrintToPIC.
    ''' </summary>
    Function ExportPICFile(ByRef sPICFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single

        If sPICFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

        ExportPICFile = cCyrazo1.PrintToPIC(sPICFile, LLeft, tTop, PicWidth, PicHeight)
    End Function
    ''' <summary>
    ''' Follows the TIF export, but the pixel size is ten times the setting. For example, 300 gives
    ''' 3000, and a blank or non-positive setting gives the 3000 default.
    ''' </summary>
    Function ExportWMFFile(ByRef sWMFFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single
        Dim nOLEBackcolor As Integer
        Dim nA As Integer
        Dim nB As Integer

        If sWMFFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

        ' Because 0 * 10 is still 0, a missing setting falls through to the defaults on the next
        ' two lines.
        Dim nW As Integer = Val(g_ExportPicturePixWidth) * 10
        Dim nH As Integer = Val(g_ExportPicturePixHeight) * 10
        If nW <= 0 Then nW = 3000
        If nH <= 0 Then nH = 3000

        nOLEBackcolor = ColorTranslator.ToOle(cCyrazo1.BackColor)
        cCyrazo1.BackColor = ColorTranslator.FromOle(Val(g_BMPBackColor))
        ExportWMFFile = cCyrazo1.PrintToWMF(sWMFFile, nW, nH, cCyrazo1.isSelected(), LLeft, tTop, PicWidth, PicHeight, 1)
        cCyrazo1.BackColor = ColorTranslator.FromOle(nOLEBackcolor)
    End Function
    ''' <summary>
    ''' Same size rule and background swap as the WMF export; PrintToRTF receives an extra final
    ''' True argument.
    ''' </summary>
    Function ExportRTFFile(ByRef sRTFFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single
        Dim nOLEBackcolor As Integer
        Dim nA As Integer
        Dim nB As Integer

        If sRTFFile = "" Then Exit Function
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

        Dim nW As Integer = Val(g_ExportPicturePixWidth) * 10
        Dim nH As Integer = Val(g_ExportPicturePixHeight) * 10
        If nW <= 0 Then nW = 3000
        If nH <= 0 Then nH = 3000

        nOLEBackcolor = ColorTranslator.ToOle(cCyrazo1.BackColor)
        cCyrazo1.BackColor = ColorTranslator.FromOle(Val(g_BMPBackColor))
        ExportRTFFile = cCyrazo1.PrintToRTF(sRTFFile, nW, nH, cCyrazo1.isSelected(), LLeft, tTop, PicWidth, PicHeight, 1, True)
        cCyrazo1.BackColor = ColorTranslator.FromOle(nOLEBackcolor)

    End Function
    ''' <summary>
    ''' In demo mode a translated message is shown and False is returned without writing. Otherwise
    ''' the output size comes from SVGWidthCM and SVGHeightCM, with no fallback for zero.
    ''' </summary>
    Function ExportSVGFile(ByRef sSVGFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single

        If sSVGFile = "" Then Exit Function
        If g_DemoMode = True Then
            MsgBox(g_oTranslator.GetText("NOT_WORKING_IN_DEMOMODE"), MsgBoxStyle.Information)
            ExportSVGFile = False
        Else
            cCyrazo1.CalcBoundsDrawing()
            cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

            ' CInt rounds to the nearest integer, with halves going to the even neighbour. For
            ' example, 20.6 gives 21 and 20.5 gives 20.
            Dim nW As Integer = CInt(SVGWidthCM)
            Dim nH As Integer = CInt(SVGHeightCM)

            ExportSVGFile = cCyrazo1.PrintToSVG(sSVGFile, nW, nH, cCyrazo1.isSelected(), LLeft, tTop, PicWidth, PicHeight)
        End If
    End Function
    ''' <summary>
    ''' Has the same demo-mode guard as the SVG export. Unlike the other exports, it passes the
    ''' left, top and right bounds rather than width and height, and fixes the output version to
    ''' ACAD2000.
    ''' </summary>
    Function ExportDXFFile(ByRef sDXFFile As String) As Boolean
        Dim LLeft As Single
        Dim tTop As Single
        Dim RRight As Single
        Dim BBottom As Single
        Dim PicWidth As Single
        Dim PicHeight As Single
        Dim sgRotation As Single
        Dim sgScale As Single
        Dim nSelect As Integer
        Dim nOnlySelected As Boolean

        If sDXFFile = "" Then Exit Function

        If g_DemoMode = True Then
            MsgBox(g_oTranslator.GetText("NOT_WORKING_IN_DEMOMODE"), MsgBoxStyle.Information)
            ExportDXFFile = False
        Else
            cCyrazo1.CalcBoundsDrawing()
            cCyrazo1.GetBoundsDrawing(LLeft, tTop, RRight, PicWidth, PicHeight, sgRotation)

            nOnlySelected = cCyrazo1.isSelected()
            ExportDXFFile = cCyrazo1.PrintToDXF(sDXFFile, nOnlySelected, LLeft, tTop, RRight, CyrazoACADVersion.ACAD2000)
        End If

    End Function
#End Region

    ''' <summary>
    ''' Rotates the current selection about the centre of its common border. Returns False and
    ''' changes nothing when the angle is 0 or nothing is selected.
    ''' </summary>
    Function RotateSelectedItemsFromCenter(ByVal angle As Single) As Boolean

        If angle = 0 Then Exit Function

        Dim nrHandles As Integer
        Dim [handles]() As Integer
        Dim bLeave As Boolean
        nrHandles = cCyrazo1.GetSelectedHandlesArr([handles])

        ' The jump goes to the label at the end, so the function returns its default False.
        If nrHandles = 0 Then GoTo errhandl
        ' The cDoLeaveSelection property is read here and passed to RotateItems as its last
        ' argument.
        bLeave = cCyrazo1.GetCyrazoProperty(CyrazoProp.cDoLeaveSelection)
        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim ZLevel As Single
        Dim ZLevel2 As Single
        cCyrazo1.GetBorder([handles], x1, y1, ZLevel, x2, y2, ZLevel2)

        Dim MyMath As New cCyrazoMath
        Dim AX As Single
        Dim AY As Single
        ' The pivot is whatever LineCenter returns for the border's two corner points, ignoring
        ' the Z levels.
        MyMath.LineCenter(x1, y1, x2, y2, AX, AY)

        RotateSelectedItemsFromCenter = cCyrazo1.RotateItems([handles], AX, AY, angle, bLeave)
        MyMath = Nothing
errhandl:
    End Function

#Region "Function2Form modCode functions"
    ''' <summary>
    ''' Reads the full control status and returns True only when the third value reported,
    ''' nEditMode, is exactly 1.
    ''' </summary>
    Function RotateOn() As Boolean
        Dim nWorkMode As Short
        Dim nEditMode As Short
        Dim nSelection As Short
        Dim nMode As Short
        Dim nDigPointer As Short
        Dim nDigPicture As Short
        Dim nAutoRedraw As Short
        Dim nScreenOrg As Short
        Dim nLineType As Short
        Dim nPenWidth As Short
        Dim nPenColor As Short
        Dim nFillStyle As Short
        Dim nOrthoStatus As Short
        Dim nGridStatus As Short
        Dim nXhairStatus As Short
        Dim nLayerMode As Short
        cCyrazo1.GetCyrazoStatus(nWorkMode, nSelection, nEditMode, nMode, nDigPointer, nDigPicture, nAutoRedraw, nScreenOrg, nLineType, _
        nPenWidth, nPenColor, nFillStyle, nOrthoStatus, nGridStatus, nXhairStatus, nLayerMode)
        If nEditMode = 1 Then RotateOn = True
    End Function
    ''' <summary>
    ''' The call passes nPenColor in the third slot and nEditMode in the eleventh. So the value
    ''' tested below is the eleventh reported one, the slot RotateOn reads into nPenColor.
    ''' </summary>
    Function SelectedVerticesOn() As Boolean
        Dim nWorkMode As Short
        Dim nEditMode As Short
        Dim nSelection As Short
        Dim nMode As Short
        Dim nDigPointer As Short
        Dim nDigPicture As Short
        Dim nAutoRedraw As Short
        Dim nScreenOrg As Short
        Dim nLineType As Short
        Dim nPenWidth As Short
        Dim nPenColor As Short
        Dim nFillStyle As Short
        Dim nOrthoStatus As Short
        Dim nGridStatus As Short
        Dim nXhairStatus As Short
        Dim nLayerMode As Short
        cCyrazo1.GetCyrazoStatus(nWorkMode, nSelection, nPenColor, nMode, nDigPointer, nDigPicture, nAutoRedraw, nScreenOrg, nLineType, _
        nPenWidth, nEditMode, nFillStyle, nOrthoStatus, nGridStatus, nXhairStatus, nLayerMode)
        If nEditMode = 1 Then SelectedVerticesOn = True
    End Function
    ''' <summary>
    ''' True only when the reported ortho value is exactly 1; any other value gives False.
    ''' </summary>
    Function OrthoStatus() As Boolean
        Dim nWorkMode As Short
        Dim nEditMode As Short
        Dim nSelection As Short
        Dim nMode As Short
        Dim nDigPointer As Short
        Dim nDigPicture As Short
        Dim nAutoRedraw As Short
        Dim nScreenOrg As Short
        Dim nLineType As Short
        Dim nPenWidth As Short
        Dim nPenColor As Short
        Dim nFillStyle As Short
        Dim nOrthoStatus As Short
        Dim nGridStatus As Short
        Dim nXhairStatus As Short
        Dim nLayerMode As Short
        cCyrazo1.GetCyrazoStatus(nWorkMode, nSelection, nEditMode, nMode, nDigPointer, nDigPicture, nAutoRedraw, nScreenOrg, nLineType, _
        nPenWidth, nPenColor, nFillStyle, nOrthoStatus, nGridStatus, nXhairStatus, nLayerMode)
        If nOrthoStatus = 1 Then OrthoStatus = True
    End Function
    ''' <summary>
    ''' True only when the reported grid value is exactly 1; any other value gives False.
    ''' </summary>
    Function GridStatus() As Boolean
        Dim nWorkMode As Short
        Dim nEditMode As Short
        Dim nSelection As Short
        Dim nMode As Short
        Dim nDigPointer As Short
        Dim nDigPicture As Short
        Dim nAutoRedraw As Short
        Dim nScreenOrg As Short
        Dim nLineType As Short
        Dim nPenWidth As Short
        Dim nPenColor As Short
        Dim nFillStyle As Short
        Dim nOrthoStatus As Short
        Dim nGridStatus As Short
        Dim nXhairStatus As Short
        Dim nLayerMode As Short

        cCyrazo1.GetCyrazoStatus(nWorkMode, nSelection, nEditMode, nMode, nDigPointer, nDigPicture, nAutoRedraw, nScreenOrg, nLineType, _
        nPenWidth, nPenColor, nFillStyle, nOrthoStatus, nGridStatus, nXhairStatus, nLayerMode)
        If nGridStatus = 1 Then GridStatus = True
    End Function
#End Region

#Region "Global Import / Add Picture at point functions "

    ''' <summary>
    ''' Dispatches on the id string given to SelectPoints. Most branches act only once the expected
    ''' number of points has arrived, read from lPointNumber.
    ''' </summary>
    Private Sub cCyrazo1_SelectedPoints(ByVal Sender As System.Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles cCyrazo1.SelectedPoints
        ' An id starting with this prefix carries a file name in double quotes. For example,
        ' Add_On_SelectPoint:"a.xml" has its quotes at positions 20 and 26, so Mid takes 5
        ' characters from 21, giving a.xml.
        If InStr(e.SelectId, "Add_On_SelectPoint:") = 1 And e.lPointNumber = 1 Then
            Dim i1 As Integer = InStr(e.SelectId, Chr(34))
            Dim i2 As Integer = InStr(i1 + 1, e.SelectId, Chr(34))
            Dim sfile As String = Trim$(Mid$(e.SelectId, i1 + 1, i2 - i1 - 1))
            ' The temporary file is deleted only when Add_XML reports success; on failure it stays
            ' on disk.
            If cCyrazo1.Add_XML(sfile, e.x1(1), e.y1(1), e.z1(1)) = True Then
                DeleteFile(sfile)
            End If
        Else
            If e.SelectId = "Import Library" Then
                Dim lLastHandle As Integer
                Dim lHandle As Integer
                Dim mLast As Integer
                ' The last handle is recorded before importing, so that items created by the
                ' import are exactly those with handles above it.
                lLastHandle = cCyrazo1.LastHandle
                Dim x As Single
                Dim y As Single
                ' When this event is not for the first point, x and y stay 0 and the import lands
                ' at the origin.
                If e.lPointNumber = 1 Then
                    x = e.x1(1)
                    y = e.y1(1)
                End If
                ' The type is taken from the last three characters, upper-cased. A name ending in
                ' ".jpeg" yields "PEG", matches no case, and imports nothing.
                Dim sExt As String = Microsoft.VisualBasic.Right(m_sFileToImport, 3)
                Select Case UCase$(sExt)
                    Case "BMP", "WMF", "JPG"
                        m_bImportFromLib = True
                        ImportPictureAtPoint(m_sFileToImport, x, y)
                    Case "XML"
                        m_bImportFromLib = True
                        ImportXMLAtPoint(m_sFileToImport, x, y)
                    Case "DXF"
                        m_bImportFromLib = True
                        ImportDXFAtPoint(m_sFileToImport, x, y)
                    Case "AVX"
                        m_bImportFromLib = True
                        ' For AVX files, the start of the new-handle range comes from
                        ' ImportAVXAtPoint's return value instead of the LastHandle read earlier.
                        lLastHandle = ImportAVXAtPoint(m_sFileToImport, x, y)
                    Case "BLK"
                        m_bImportFromLib = True
                        Dim sPath As String
                        Dim sFile As String
                        ' The folder part is handed to DirsSet in its third slot before Add_Block,
                        ' which receives only the bare file name and a Z of 0.
                        ParsePath(m_sFileToImport, sPath, sFile, "")
                        cCyrazo1.DirsSet("", "", sPath, "")
                        cCyrazo1.Add_Block(sFile, x, y, 0)
                    Case "SVG"
                        m_bImportFromLib = True
                        ImportSVGAtPoint(m_sFileToImport, x, y)
                    Case "PLT"
                        m_bImportFromLib = True
                        ImportPLTAtPoint(m_sFileToImport, x, y)
                    Case "PCX"
                        m_bImportFromLib = True
                        ImportPCXAtPoint(m_sFileToImport, x, y)
                    Case "AVI"
                        m_bImportFromLib = True
                        ImportAVIAtPoint(m_sFileToImport, x, y)
                End Select
                mLast = cCyrazo1.LastHandle
                ' New items exist only if LastHandle grew during the import.
                If mLast > lLastHandle Then
                    ' The array runs from 0 to mLast - lLastHandle and is filled from index 1,
                    ' leaving index 0 at 0. For example, 10 before and 13 after gives slots 1 to 3
                    ' holding 11, 12 and 13.
                    Dim nHandlesPict(mLast - lLastHandle) As Integer
                    Dim x1 As Single
                    Dim x2 As Single
                    Dim y1 As Single
                    Dim y2 As Single
                    Dim ZLevel As Single
                    Dim ZLevel2 As Single
                    Dim i As Integer
                    i = 0
                    For lHandle = lLastHandle + 1 To mLast
                        i = i + 1
                        nHandlesPict(i) = lHandle
                    Next lHandle
                    ' The first corner of the new items' border is the pivot for both scaling and
                    ' rotation.
                    cCyrazo1.GetBorder(nHandlesPict, x1, y1, ZLevel, x2, y2, ZLevel2)
                    ' Scaling is skipped at 1 and rotation is skipped at 0. When both apply,
                    ' scaling happens first, about the same point.
                    If m_Scale <> 1 Then cCyrazo1.ScaleItems(nHandlesPict, x1, y1, m_Scale, m_Scale)
                    If m_Angle <> 0 Then cCyrazo1.RotateItems(nHandlesPict, x1, y1, m_Angle)
                    cCyrazo1.SelectItems(nHandlesPict)
                End If

            ElseIf e.SelectId = "Insert shape" Then

                ' The shape arrays are transformed by the stored angle and scale, then each vertex
                ' from index 1 is shifted by the picked point. For example, vertex (2,3) with a
                ' pick at (100,50) becomes (102,53). The arrays stay shifted after the call.
                If e.lPointNumber = 1 Then
                    pTransformShape(xV, yV, zV, m_Angle, m_Scale)
                    Dim i As Integer
                    For i = 1 To UBound(xV)
                        xV(i) = xV(i) + e.x1(1)
                        yV(i) = yV(i) + e.y1(1)
                    Next i
                    cCyrazo1.Add_Shape(xV, yV, zV, True)
                End If

            ElseIf e.SelectId = "Insert block" Then

                If e.lPointNumber = 1 Then
                    ' Places the stored block file at the picked point, using the stored angle and
                    ' scale.
                    ImportBLK(m_sBlockFile, m_Angle, m_Scale, e.x1(1), e.y1(1), e.z1(1))
                End If

            ElseIf e.SelectId = "Array_Copy" Then
                ' The two points give the spacing. Copies fill an m_ArrayDx by m_ArrayDy grid,
                ' skipping cell (1,1), which the originals occupy. For example, points (0,0) and
                ' (10,5) with 3 by 2 make five copies, at offsets (0,5), (10,0), (10,5), (20,0)
                ' and (20,5).
                If e.lPointNumber = 2 Then
                    Dim rDeltaX2 As Single
                    Dim rDeltaY2 As Single
                    Dim i As Integer
                    Dim j As Integer
                    rDeltaX2 = e.x1(2) - e.x1(1)
                    rDeltaY2 = e.y1(2) - e.y1(1)

                    Dim nrHandles As Integer
                    Dim [handles]() As Integer
                    nrHandles = cCyrazo1.GetSelectedHandlesArr([handles])
                    'make copy arrays
                    If nrHandles > 0 Then
                        ' ContinueUndo is set after each copy so that later copies extend the same
                        ' undo recording; both flags are cleared after the loops. When either
                        ' count is 0, no copy is made, but the flags are still toggled.
                        cCyrazo1.UndoRecorderOn = True 'first undo record
                        For i = 1 To m_ArrayDx
                            For j = 1 To m_ArrayDy
                                If Not (i = 1 And j = 1) Then
                                    cCyrazo1.CopyItems([handles], (i - 1) * rDeltaX2, (j - 1) * rDeltaY2)
                                    cCyrazo1.ContinueUndo = True
                                End If
                            Next j
                        Next i
                        cCyrazo1.ContinueUndo = False
                        cCyrazo1.UndoRecorderOn = False
                    End If
                End If

            ElseIf e.SelectId = "Take photo" Then
                ' The two points span the picture box the camera fills.
                If e.lPointNumber = 2 Then pTakePhoto(e.x1(1), e.y1(1), e.x1(2) - e.x1(1), e.y1(2) - e.y1(1))
                ' The capture starts only on the second point, but this block runs on every event
                ' with this id and acts only when g_PhotoFile exists.
                Dim sFiles(1) As String
                Dim lHandle As Long = 0
                If IsFile(g_PhotoFile) = True Then

                    Dim nW As Single
                    Dim nH As Single
                    ' The picture is placed at the first point at its own size, and only when
                    ' GetPictureSize succeeds. The photo file is deleted below whenever it
                    ' existed, whether or not it was placed.
                    If cCyrazo1.GetPictureSize(g_PhotoFile, nW, nH) Then
                        Dim X0 As Single = e.x1(1)
                        Dim y0 As Single = e.y1(1)
                        Dim oQuery As Object
                        Dim nPicOption As Short

                        sFiles(1) = g_PhotoFile
                        ' Redraw is suspended and a wait cursor shown while the picture is added;
                        ' both are restored afterwards.
                        cCyrazo1.AutoRedraw = False
                        Me.Cursor = Cursors.WaitCursor
                        'changed 2013-05-23
                        If cCyrazo1.Add_Picture(sFiles, X0, y0, X0 + nW, y0 + nH, 0, oQuery, nPicOption, 8) <> 0 Then
                            cCyrazo1.Command = Cyrazo.CyrazoCommand.cObjectProperties
                        End If
                        Me.Cursor = Cursors.Default
                        cCyrazo1.AutoRedraw = True
                    End If
                    File.Delete(g_PhotoFile)
                End If

            ElseIf e.SelectId = "Add Text" Then
                ' The text comes from g_propText and uses the current pen font scale and number
                ' plus the form's bold, italic, underline and strike flags.
                If e.lPointNumber = 1 Then
                    Dim nHandle As Integer
                    Dim nFontScale As Single = cCyrazo1.PenFontScale
                    Dim nFontNumber As Short = cCyrazo1.PenFontNumber
                    Dim nDitheri As Short
                    Dim nLenFont As Short
                    Dim nDitherTransparent As Object
                    Dim nOffset As Single
                    Dim nAltBKColor As Short
                    Dim nLockSize As Short

                    cCyrazo1.Add_Text(g_propText, e.x1(1), e.y1(1), e.z1(1), nDitherTransparent, nFontScale, nFontNumber, _
                        nOffset, nDitheri, nLenFont, nAltBKColor, nLockSize, m_C_Bold, m_C_Italic, m_C_Underline, m_C_Strike, nHandle)
                    ' g_propText is cleared so the next text insertion starts empty, and the
                    ' control is then switched to the cAddPoint command.
                    g_propText = String.Empty
                    'changed 2013-05-23
                    cCyrazo1.Command = Cyrazo.CyrazoCommand.cAddPoint

                End If
            End If
        End If
    End Sub
#End Region
#Region "Take photo"
    'Take photo with webcam

    Private Sub pTakePhoto(ByRef x0 As Single, ByRef y0 As Single, ByRef nWidth As Single, ByRef nHeight As Single)
        ' Copies Empty.jpg from the options folder to sPICFile, adds a tagged rectangle whose
        ' handle is kept in m_ParentHandle, then starts a capture sized to the rectangle and
        ' enables Timer2.
        FileCopy(g_sOptDir & "Empty.jpg", sPICFile)

        Dim sQuery() As String
        Dim nDigPicture As Byte
        Dim nDig As Integer
        Dim nLineType As Short
        Dim nPenWidth As Short
        Dim sProp As String
        Dim nPenColor As Integer
        Dim nMacroControl As Integer
        Dim nScreenOrigin As Integer
        Dim lActionPen As Integer
        Dim nScale As Short
        Dim lHandle As Integer
        Dim nLayer As Short
        Dim nSnapPenWidth As Short
        Dim nSnapPenColor As Short
        nScale = 1
        nDigPicture = 9
        nMacroControl = 0
        sProp = "<picturebox><Tag|TAKE_PHOTO_CYRAZO-CAD></picturebox>"
        Me.m_ParentHandle = cCyrazo1.Add_ShapeRectangle(x0, y0, nWidth, nHeight, sQuery, nDigPicture, nDig, nLineType, _
            nPenWidth, sProp, nPenColor, nMacroControl, nSnapPenWidth, nScale, nLayer, nSnapPenColor)
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        ' Both corners are converted with SingleToLong, so the capture width and height are
        ' measured in the control's integer units rather than drawing units.
        cCyrazo1.SingleToLong(x0, y0, x1, y1)
        cCyrazo1.SingleToLong(x0 + nWidth, y0 + nHeight, x2, y2)
        Dim nW As Integer = x2 - x1
        Dim nH As Integer = y2 - y1

        Capture_Renamed(nW, nH, True, True)
        Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' Acts only while m_bImportFromLib is set. It selects the handles just created and clears the
    ''' flag, so later new items are not selected automatically.
    ''' </summary>
    Private Sub cCyrazo1_NewUserItems(ByVal Sender As System.Object, ByVal e As Cyrazo.cCyrazo.NewUserItemsEventArgs) Handles cCyrazo1.NewUserItems
        If m_bImportFromLib Then
            cCyrazo1.SelectItems(e.NewHandles)
            cCyrazo1.SelectItems(e.NewHandles)
            m_bImportFromLib = False
        End If
    End Sub

    ''' <summary>
    ''' A non-positive scale becomes 1; for example, -2 is stored as 1. The file, angle and scale
    ''' are kept in form fields, and one point is requested; the import itself happens in
    ''' cCyrazo1_SelectedPoints under the "Import Library" id.
    ''' </summary>
    Sub ImportLibrary(ByVal sFileName As String, ByVal mAngle As Single, ByVal mScale As Single)
        If mScale <= 0 Then mScale = 1
        m_Angle = mAngle
        m_Scale = mScale
        m_sFileToImport = sFileName
        cCyrazo1.SelectPoints("Import Library", 1, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns True only when the file exists, its size can be read, and Add_Picture returns
    ''' nonzero. The picture spans (X,Y) to (X+width, Y+height); for example, (10,20) with a 50 by
    ''' 30 picture ends at (60,50).
    ''' </summary>
    Function ImportPictureAtPoint(ByRef sPictureFile As String, ByRef X As Single, ByRef y As Single) As Boolean
        Dim nPicHandle As Integer
        Dim sQuery() As String
        Dim sFiles(1) As String
        Dim nWidth As Single
        Dim nHeight As Single
        nPicHandle = 0
        If IsFile(sPictureFile) = True Then
            If cCyrazo1.GetPictureSize(sPictureFile, nWidth, nHeight) Then
                sFiles(1) = sPictureFile
                cCyrazo1.AutoRedraw = False
                'changed 2013-05-23
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                If cCyrazo1.Add_Picture(sFiles, X, y, X + nWidth, y + nHeight, nPicHandle, sQuery, 0, 8) <> 0 Then
                    ImportPictureAtPoint = True
                    'changed 2013-05-23
                    CyrazoCommand(Cyrazo.CyrazoCommand.cObjectProperties)
                End If
                'set default cursor
                System.Windows.Forms.Cursor.Current = Cursors.Default
                cCyrazo1.AutoRedraw = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Adds the XML content at (X, y) with Z 0, returning True only when the file exists and
    ''' Add_XML succeeds. Redraw and the cursor are restored either way.
    ''' </summary>
    Function ImportXMLAtPoint(ByRef sXmlFile As String, ByRef X As Single, ByRef y As Single) As Boolean

        If IsFile(sXmlFile) = True Then
            cCyrazo1.AutoRedraw = False
            'changed 2013-05-23
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If cCyrazo1.Add_XML(sXmlFile, X, y, 0) Then
                ImportXMLAtPoint = True
                'changed 2013-05-23
                CyrazoCommand(Cyrazo.CyrazoCommand.cObjectProperties)
            End If
            'set default cursor
            System.Windows.Forms.Cursor.Current = Cursors.Default
            cCyrazo1.AutoRedraw = True
        End If

    End Function

#End Region

End Class

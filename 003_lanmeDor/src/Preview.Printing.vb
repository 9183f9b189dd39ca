' This is the printing side of the Preview control. Setup either adopts the caller's drawing
' object or copies it into a form-hosted instance by way of a temporary AVX file and an XML
' snapshot of its properties. BuiltPages then asks that instance for a page count and for one
' image per page, and hangs the images on Page objects. CountPages, PrintCYRAZO and PrintToPDF use
' the same protocol through PrintToPrinter: a keyword plus Chr(1)-separated fields goes in, and
' the page count is read back from the command string with Val. When both custom page dimensions
' are nonzero they are written into the drawing before each call. PrintToPDF finishes by calling
' BuiltPages again.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Cyrazo
Imports System.Xml
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl

    Private d As Short

    '#######################################################
    ''' <summary>
    ''' Setup preview wokspace
    ''' </summary>
    Public Function Setup(ByRef oCyrazo As cCyrazo) As Boolean
        ' Errors in any step are passed over and the remaining steps still run.
        On Error Resume Next

        Dim XMLDoc As XmlDocument
        fVB6 = VB6_(oCyrazo)
        If fVB6 = True Then
            m_Cyrazo = oCyrazo
        Else

            Init()

            Setup = Not oCyrazo Is Nothing

            ' The last three characters of the temporary name are replaced with AVX; for example,
            ' "x.tmp" has length 5, Mid keeps "x." and the result is "x.AVX".
            sAVXFile = GetTempFile("")
            sAVXFile = Mid(sAVXFile, 1, Len(sAVXFile) - 3) & "AVX"

            ' Dropping the previous form and drawing references means each Setup call replaces the
            ' hosted instance instead of adding to it.
            If Not oFrm Is Nothing Then
                oFrm = Nothing
            End If

            If Not m_Cyrazo Is Nothing Then
                m_Cyrazo = Nothing
            End If

            m_Cyrazo = oCyrazo
            ' The caller's drawing is written to the temporary file, and StartCyrazo loads it into
            ' the new form's instance.
            m_Cyrazo.SaveAs(sAVXFile)


            XMLDoc = m_Cyrazo.SaveCyrazoPropertiesToXML()
            oFrm = New FrmCyrazo
            ' From here m_Cyrazo is the form's own CCyrazo1, not the caller's object, so the drawing
            ' file and the property XML must both be saved from oCyrazo before this line. Later
            ' changes to the caller's drawing do not reach the preview until Setup runs again.
            m_Cyrazo = CType(oFrm, FrmCyrazo).CCyrazo1
            m_Cyrazo.StartCyrazo(sAVXFile)
            ' Properties are loaded after StartCyrazo, so the caller's values from the XML win
            ' over whatever loading the file set.
            m_Cyrazo.LoadCyrazoPropertiesFromXML(XMLDoc)

            XMLDoc = Nothing
        End If

        ' BuiltPages later converts MarginLeft and sizes images from picPrint, so the margins and
        ' layout are refreshed before the pages are built.
        MarginMM = m_Cyrazo.GetCyrazoProperty(AVP_PAGE_MARGIN)

        Call pUpdatePageMargins()
        Call picWorkspace_Resize(Me.picWorkspace, New System.EventArgs())

        Call BuiltPages()

    End Function


    ''' <summary>
    ''' Works in two passes: COUNTPAGES returns a count, and PRINTIMAGE returns image paths in
    ''' sImages starting at index 1. A count of zero returns True with no images; a failed image
    ''' pass leaves the result False.
    ''' </summary>
    Public Function BuiltPages() As Boolean


        Dim sImages() As String

        Err.Clear()

        ' Without a drawing the function returns its default, False.
        If m_Cyrazo Is Nothing Then Exit Function

        Dim fLandscape As Boolean
        Dim oP As Page
        Dim cr As Cursor
        Dim TestUnitMM As Boolean
        Dim lPage As Short
        Dim sCmd As String
        Dim lCount As Integer
        Dim sPrinter As String

        'DefaultValues

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then

            ' Both custom dimensions must be nonzero; if only one is set it is ignored and the
            ' chosen paper size stays.
            m_enum_PaperSize = PaperSizeConstants.psUser

        ElseIf (m_enum_PaperSize = 0) Then

            ' With no paper size chosen yet, the default printer's paper kind is taken. PrintCYRAZO
            ' falls back to A4 in this case instead.
            Dim p As New Printing.PrintDocument
            m_enum_PaperSize = CType(p.DefaultPageSettings.PaperSize.RawKind, PaperSizeConstants)

            p.Dispose()
        End If

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            fLandscape = CustomPageLandscape
        Else
            fLandscape = Me.PageLandscape
        End If

        cr = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' From here on, errors jump to err_, which shows the message and restores the cursor.
        On Error GoTo err_

        ' The flag is True only when UnitMM is zero, and it is passed to PrintToPrinter alongside
        ' the unit itself.
        If (UnitMM = 0) Then TestUnitMM = True Else TestUnitMM = False

        ' oPages.Item(1) is taken below without a count check, so the fresh document must supply a
        ' first page.
        Call StartNewDocment()

        sCmd = "COUNTPAGES:" & Chr(1)
        If PrinterName = Nothing Then
            With New Printing.PrintDocument
                sPrinter = .DefaultPageSettings.PrinterSettings.PrinterName
                .Dispose()
            End With
        Else
            sPrinter = PrinterName
        End If
        sCmd = sCmd & sPrinter
        avPaperSize = m_enum_PaperSize

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_WIDTH, CustomPageWidthMM)
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_HEIGHT, CustomPageHeightMM)
        End If

        ' The left margin is divided by twips per inch and multiplied by millimetres per inch,
        ' giving the millimetre value the drawing expects.
        Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_MARGIN, MarginLeft / m_cint_TwipsPerInch * m_cint_MMPerInch)
        Call m_Cyrazo.PrintToPrinter(sCmd, avPaperSize, UnitMM, xMin, yMin, xMax, yMax, fSelected, fLandscape, TestUnitMM, False)
        ' Val reads the leading number, so "12" gives 12, while text with no leading digits gives
        ' 0 and takes the early exit.
        lCount = Val(sCmd)

        If lCount = 0 Then
            BuiltPages = True
            Cursor.Current = cr
            Exit Function
        End If
        sCmd = "PRINTIMAGE:" & Chr(1)
        sCmd = sCmd & sPrinter & Chr(1)
        ' Each dimension is sent one pixel larger than the client area; a 600 by 800 area is sent
        ' as "601" and "801".
        sCmd = sCmd & VB6.Format(Me.picPrint.ClientRectangle.Width + 1) & Chr(1)
        sCmd = sCmd & VB6.Format(Me.picPrint.ClientRectangle.Height + 1)
        oP = oPages.Item(1)
        'CyrazoPaperSize
        avPaperSize = m_enum_PaperSize

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_WIDTH, CustomPageWidthMM)
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_HEIGHT, CustomPageHeightMM)
        End If
        ' The displayed image is disposed before the images are regenerated.
        If Not Me.picPrint.Image Is Nothing Then
            Me.picPrint.Image.Dispose()
            Me.picPrint.Image = Nothing
        End If
        If m_Cyrazo.PrintToPrinter(sCmd, avPaperSize, UnitMM, xMin, yMin, xMax, yMax, fSelected, fLandscape, TestUnitMM, False, sImages) Then

            ' Converting the count to Short raises an overflow above 32767, which lands in err_.
            For lPage = 1 To CType(lCount, Short)
                oP.Picture = sImages(lPage)

                ' The first image goes to the existing first page, and a new page is added only
                ' between images; with a count of 3, page 1 gets image 1 and NewPage runs twice.
                If lPage <> lCount Then
                    oP = Me.NewPage()
                End If
            Next

            BuiltPages = True
        End If

        Cursor.Current = cr
        Call Me.EndDoc()

        Exit Function
err_:
        ' After the message box, the function returns whatever result had been set before the
        ' error.
        If Err.Number Then MsgBox(Err.Description)
        Cursor.Current = cr
        Exit Function
    End Function

    ''' <summary>
    ''' Unlike BuiltPages, this uses the passed unit, PageLandscape regardless of the custom
    ''' orientation, and leaves the margin property untouched. It returns 0 when there is no drawing
    ''' or an error occurs.
    ''' </summary>
    Public Function CountPages(ByRef TestUnitMM As Single) As Integer
        Dim sCmd As String

        Dim bTest As Boolean


        If m_Cyrazo Is Nothing Then Exit Function

        Dim cr As Cursor
        cr = Cursor.Current

        On Error GoTo err_
        Cursor.Current = Cursors.WaitCursor
        Dim sPrinter As String
        If PrinterName = Nothing Then
            With New Printing.PrintDocument
                sPrinter = .DefaultPageSettings.PrinterSettings.PrinterName
                .Dispose()
            End With
        Else
            sPrinter = PrinterName
        End If

        ' As in BuiltPages, a zero unit sets the test flag.
        If (TestUnitMM = 0) Then bTest = True Else bTest = False

        'DefaultValues

        sCmd = "COUNTPAGES:" & Chr(1)
        sCmd = sCmd & sPrinter
        avPaperSize = m_enum_PaperSize

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_WIDTH, CustomPageWidthMM)
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_HEIGHT, CustomPageHeightMM)
        End If


        Call m_Cyrazo.PrintToPrinter(sCmd, avPaperSize, TestUnitMM, xMin, yMin, xMax, yMax, fSelected, PageLandscape, bTest, False)
        CountPages = Val(sCmd)

        Cursor.Current = cr

        Exit Function
err_:
        Cursor.Current = cr
        Exit Function
    End Function
    ''' <summary>
    ''' A page range is printed only when both arguments are nonzero; otherwise the whole document
    ''' goes to the printer with a command made of just the printer name.
    ''' </summary>
    Public Function PrintCYRAZO(Optional ByVal FromPage As Integer = 0, Optional ByVal ToPage As Integer = 0) As Boolean

        Dim sCmd As String
        Dim lCount As Integer

        Dim bTest As Boolean
        Dim fLandscape As Boolean

        If m_Cyrazo Is Nothing Then Exit Function

        Dim cr As Cursor
        cr = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        On Error GoTo err_

        'DefaultValues
        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then

            m_enum_PaperSize = PaperSizeConstants.psUser

        ElseIf m_enum_PaperSize = 0 Then

            ' With no paper size chosen, A4 is used here rather than the printer's default.
            m_enum_PaperSize = PaperSizeConstants.psA4

        End If


        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            fLandscape = CustomPageLandscape
        Else
            fLandscape = Me.PageLandscape
        End If

        If (UnitMM = 0) Then bTest = True Else bTest = False

        Dim sPrinter As String
        If PrinterName = Nothing Then
            With New Printing.PrintDocument
                sPrinter = .DefaultPageSettings.PrinterSettings.PrinterName
                .Dispose()
            End With
        Else
            sPrinter = PrinterName
        End If

        If FromPage <> 0 And ToPage <> 0 Then

            ' The page count is taken before clamping. For FromPage 5 and ToPage 2 on four pages,
            ' the swap gives 2 to 5 and the clamp gives 2 to 4. For 7 to 9, ToPage becomes 4, then
            ' FromPage 7 exceeds 4, both become 0 and the whole document prints.
            lCount = CountPages(UnitMM)

            If ToPage < FromPage Then
                Call Swap(FromPage, ToPage)
            End If
            If ToPage > lCount Then ToPage = lCount
            If FromPage > lCount Then
                FromPage = 0
                ToPage = 0
            End If
        End If

        If FromPage <> 0 And ToPage <> 0 Then
            sCmd = "PRINT:" & Chr(1)
            sCmd = sCmd & sPrinter & Chr(1)
            sCmd = sCmd & VB6.Format(FromPage) & Chr(1) & VB6.Format(ToPage)
        Else
            ' Without a range, no keyword or separator is added.
            sCmd = sPrinter
        End If


        avPaperSize = m_enum_PaperSize

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_WIDTH, CustomPageWidthMM)
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_HEIGHT, CustomPageHeightMM)
        End If

        Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_MARGIN, MarginLeft / m_cint_TwipsPerInch * m_cint_MMPerInch)


        ' The result is PrintToPrinter's own return value.
        PrintCYRAZO = m_Cyrazo.PrintToPrinter(sCmd, avPaperSize, UnitMM, xMin, yMin, xMax, yMax, fSelected, fLandscape, bTest, False)

        Cursor.Current = cr
        Exit Function
err_:
        Cursor.Current = cr
        Exit Function
    End Function


    ''' <summary>
    ''' Needs a nonempty path, a drawing and at least one preview page. The function deletes any
    ''' existing PDF, converts each page image to a JPEG in the temp directory, writes the PDF
    ''' through cPDF, then deletes the JPEGs and rebuilds the preview.
    ''' </summary>
    Public Function PrintToPDF(ByRef sPDFFile As String) As Boolean

        Dim sTmpImageFile As String

        Dim sImages() As String
        If sPDFFile = Nothing Then Exit Function
        If m_Cyrazo Is Nothing Then Exit Function
        If Me.oPages.Count = 0 Then Exit Function

        Call Deletefile(sPDFFile)

        Dim oPDF As New cPDF

        Dim sImageFile As String
        Dim i As Integer
        Dim cr As Cursor
        Dim lWidth As Single, lHeight As Single
        Dim sTitle As String, sAuthor As String, sCreator As String, sSubject As String, sKeywords As String
        Dim sCustomFont As String
        Dim lRes As Integer
        Dim lPaperWidth As Integer, lPaperHeight As Integer

        cr = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        On Error GoTo EndPreviewToImage

        Dim fLandscape As Boolean
        Dim TestUnitMM As Boolean
        Dim lCount As Integer
        Dim sCmd As String, sPrinterName As String


        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            fLandscape = CustomPageLandscape
        Else
            fLandscape = Me.PageLandscape
        End If

        If (UnitMM = 0) Then
            TestUnitMM = True
        Else
            TestUnitMM = False
        End If

        If PrinterName = Nothing Then
            With New Printing.PrintDocument
                sPrinterName = .DefaultPageSettings.PrinterSettings.PrinterName
                .Dispose()
            End With
        Else
            sPrinterName = PrinterName
        End If


        sTmpImageFile = LibGen.GetTempDir & "~gvTemp"

        ' Paper dimensions from m_pageSettings serve both as the PRINTIMAGE image size and as
        ' OpenPDF's paper size.
        lPaperWidth = Me.m_pageSettings.PaperSize.Width
        lPaperHeight = Me.m_pageSettings.PaperSize.Height

        'Count Pages

        sCmd = "COUNTPAGES:" & Chr(1)
        sCmd = sCmd & sPrinterName

        avPaperSize = m_enum_PaperSize

        If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_WIDTH, CustomPageWidthMM)
            Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_HEIGHT, CustomPageHeightMM)
        End If

        ' The counting pass matches BuiltPages except that the margin property is not set here.
        m_Cyrazo.PrintToPrinter(sCmd, avPaperSize, UnitMM, xMin, yMin, xMax, yMax, fSelected, fLandscape, TestUnitMM, False)

        lCount = Val(sCmd)
        #Region "SET IMAGE"

        'Set Image from avaxdoc

        If lCount Then
            sCmd = "PRINTIMAGE:" & Chr(1)
            sCmd = sCmd & sPrinterName & Chr(1)
            sCmd = sCmd & VB6.Format(lPaperWidth) & Chr(1)
            sCmd = sCmd & VB6.Format(lPaperHeight)

            avPaperSize = m_enum_PaperSize

            If (CustomPageWidthMM <> 0) And (CustomPageHeightMM <> 0) Then
                Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_WIDTH, CustomPageWidthMM)
                Call m_Cyrazo.SetCyrazoProperty(AVP_PAGE_HEIGHT, CustomPageHeightMM)
            End If
            If Not Me.picPrint.Image Is Nothing Then
                Me.picPrint.Image.Dispose()
                Me.picPrint.Image = Nothing
            End If
            If m_Cyrazo.PrintToPrinter(sCmd, avPaperSize, UnitMM, xMin, yMin, xMax, yMax, fSelected, fLandscape, TestUnitMM, False, sImages) Then
                For i = 1 To lCount
                    ' Page 3, for example, becomes the temp directory followed by "~gvTemp-3.jpg".
                    sImageFile = sTmpImageFile & "-" & VB6.Format(i) & ".jpg"
                    ' Missing image files are skipped; a failed conversion jumps straight to
                    ' cleanup with the result still False.
                    If IsFile(sImages(i)) Then
                        Call Deletefile(sImageFile)
                        If Not New cImageX().BMP2JPG(sImages(i), sImageFile, o_index) Then
                            GoTo EndPreviewToImage
                        End If
                    End If
                Next
            End If
        End If
        #End Region

        sTitle = "PriveVex - http://www.drawing-tools.example/"
        sAuthor = "Print Preview"
        sCreator = vbNullString
        sSubject = "Export CYRAZO drawing to PDF"
        sKeywords = "Print Preview as PDF"
        ' FontSize is stored in an Integer, so a fractional size is rounded.
        sCustomFont = m_Cyrazo.FontName
        lRes = m_Cyrazo.FontSize
        ' PaperSize sizes are in hundredths of an inch, so an A4 width of 827 becomes 8.27 inches.
        lWidth = m_pageSettings.PaperSize.Width / 100
        lHeight = m_pageSettings.PaperSize.Height / 100

        ' OpenPDF is given the preview's page count, not lCount, and a False result falls through
        ' to cleanup without writing.
        If oPDF.OpenPDF(sPDFFile, _
                        Me.oPages.Count, _
                        sAuthor, _
                        sCreator, _
                        sKeywords, _
                        sSubject, _
                        sTitle, _
                        sCustomFont, _
                        lRes, 0, _
                        lWidth, lHeight, _
                        lPaperWidth, lPaperHeight) = False Then
        Else

            oPDF.WritePreview()
            oPDF.ClosePDF()
            oPDF = Nothing
            PrintToPDF = IsFile(sPDFFile)
        End If
' Cleanup is reached on success, on a failed conversion and on any error, and Resume Next lets
' every deletion be attempted.
EndPreviewToImage:
        On Error Resume Next

        For i = 1 To Me.oPages.Count
            Call LibFileIO.Deletefile(sTmpImageFile & "-" & VB6.Format(i) & ".jpg")
        Next

        ' The PRINTIMAGE pass here used paper dimensions and disposed picPrint's image, so
        ' BuiltPages afterwards regenerates the preview at picPrint's size.
        If oPDF Is Nothing = False Then
            oPDF = Nothing
        End If

        'BuiltPages
        Call BuiltPages()

        Cursor.Current = cr
    End Function


    ''' <summary>
    ''' Paints a solid GDI fill over an area one pixel larger than the image, and returns True when
    ''' FillRect reports success. A missing image returns False.
    ''' </summary>
    Public Function ColorCls(ByVal pic As Object, ByRef crColor As Color) As Boolean

        Dim i As Integer
        Dim hDC As Integer   '  /* 32-bit handle to device context */
        Dim hBrush As Integer   '  /* 32-bit handle to new brush */
        Dim hOldBrush As Integer   '  /* 32-bit handle to old brush */
        Dim lColor As Integer
        Dim RetVal As Integer
        Dim oRect As Win.RECT

        'return if no image. nothing to clear up
        If pic.Image Is Nothing Then Exit Function

        'work with the device context of the image
        'and not with the picture background

        Dim g As Graphics = pic.CreateGraphics
        ' The handle from GetHdc must be released with ReleaseHdc before g is disposed, which
        ' happens after the fill. It comes from CreateGraphics, so the fill lands on the control's
        ' drawing surface and the Image bitmap is unchanged.
        hDC = g.GetHdc.ToInt32()

        If hDC Then

            ' ToOle yields the GDI color order, so Color.Red becomes 255.
            lColor = ColorTranslator.ToOle(crColor)
            hBrush = LibApi.CreateSolidBrush(lColor)
            ' The previous brush is kept so it can be selected back before DeleteObject, because a
            ' brush still selected into a DC should not be deleted.
            hOldBrush = LibApi.SelectObject(hDC, hBrush)

            '  /* Set up a standard RECT lRect */
            oRect.Top = 0
            oRect.Left = 0
            ' FillRect excludes the right and bottom edges, so adding 1 covers through the image's
            ' last pixel.
            oRect.Right = pic.Image.Width + 1
            oRect.Bottom = pic.Image.Height + 1

            '  /* Fill the rectangle. */
            RetVal = LibApi.FillRect(hDC, oRect, hBrush)

            '  /* Clean up. */
            i = LibApi.SelectObject(hDC, hOldBrush)
            i = LibApi.DeleteObject(hBrush)
            hBrush = 0

            If RetVal <> 0 Then ColorCls = True

        End If
        g.ReleaseHdc()
        g.Dispose()

    End Function

    ''' <summary>
    ''' Carries the current and the total page number. The ByRef arguments are Integers copied into
    ''' the fields, so later changes to the caller's variables do not reach these arguments. ProgId
    ''' names the type for COM.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("PrintingPageEventArgs_NET.PrintingPageEventArgs")>
    Public NotInheritable Class PrintingPageEventArgs
        Inherits System.EventArgs

        Public lNowPage As Integer
        Public lMaxPage As Integer

        Public Sub New(ByRef lNowPage As Integer, ByRef lMaxPage As Integer)
            Me.lNowPage = lNowPage
            Me.lMaxPage = lMaxPage
        End Sub
    End Class

    ''' <summary>
    ''' Holds the captions and the screen position for an abort window.
    ''' </summary>
    Public Structure ABORTWINDOWTYPE
        Public str_WindowCaption As String
        Public str_ButtonCaption As String
        Public str_DeviceNameCaption As String
        Public str_PageCaption As String
        Public enum_WindowPosition As AbortWindowPositionConstants
    End Structure

    ''' <summary>
    ''' Parameterless notification handlers, one per changed setting.
    ''' </summary>
    Public Delegate Sub AbortWindowChangeEventHandler()

    Public Enum AbortWindowPositionConstants As Integer
        awpAppWindow = 0
        awpScreenCenter = 1
    End Enum

    Public Delegate Sub AbortWindowSettingsChangeEventHandler()
    Public Delegate Sub AppearanceChangeEventHandler()

    Public Enum AppearanceConstants As Integer
        apFlat = 0
        ap3D = 1
    End Enum

    Public Delegate Sub BackColorChangeEventHandler()
    Public Delegate Sub BorderStyleChangeEventHandler()

    Public Enum BorderStyleConstants As Integer
        bsNone = 0
        bsSingle = 1
        ''' <summary>
        ''' vbBSFixedSingle is an alias with the same value as bsSingle, so both names compare
        ''' equal.
        ''' </summary>
        vbBSFixedSingle = bsSingle
    End Enum

    Public Delegate Sub CollateChangeEventHandler()

    Public Enum CollateConstants As Integer
        colFalse = 0
        colTrue = 1
    End Enum

    Public Delegate Sub ColorModeChangeEventHandler()

    Public Enum ColorModeConstants As Integer
        ''' <summary>
        ''' Values start at 1, so a zero-initialized field holds no named member.
        ''' </summary>
        cmMonochrome = 1
        cmColor = 2
    End Enum

    Public Delegate Sub CopiesChangeEventHandler()
    Public Delegate Sub DefaultDeviceChangeEventHandler()
    Public Delegate Sub DeviceNameChangeEventHandler()
    Public Delegate Sub DevicePortChangeEventHandler()
    Public Delegate Sub DrawStyleChangeEventHandler()

    Public Enum DrawStyleConstants As Integer
        dsSolid = 0
        dsDash = 1
        dsDot = 2
        dsDashDot = 3
        dsDashDotDot = 4
        dsInvisible = 5
        dsInsideSolid = 6
    End Enum

    Public Delegate Sub DrawWidthChangeEventHandler()
    Public Delegate Sub DuplexChangeEventHandler()
    Public Delegate Sub EnabledChangeEventHandler()
    Public Delegate Sub FileNameChangeEventHandler()
    Public Delegate Sub FillColorChangeEventHandler()
    Public Delegate Sub FillStyleChangeEventHandler()

    Public Enum FillStyleConstants As Integer
        fsSolid = 0
        fsTransparent = 1
        fsHorizontalLine = 2
        fsVerticalLine = 3
        fsUpwardDiagonal = 4
        fsDownwardDiagonal = 5
        fsCross = 6
        fsDiagonalCross = 7
        ''' <summary>
        ''' vbFSSolid aliases fsSolid, value 0.
        ''' </summary>
        vbFSSolid = fsSolid
    End Enum

    Public Delegate Sub FontBoldChangeEventHandler()
    Public Delegate Sub FontChangeEventHandler()
    Public Delegate Sub FontItalicChangeEventHandler()
    Public Delegate Sub FontNameChangeEventHandler()
    Public Delegate Sub FontSizeChangeEventHandler()
    Public Delegate Sub FontStrikethruChangeEventHandler()
    Public Delegate Sub FontTransparentChangeEventHandler()
    Public Delegate Sub FontUnderlineChangeEventHandler()
    Public Delegate Sub ForeColorChangeEventHandler()
    Public Delegate Sub MarginBottomChangeEventHandler()
    Public Delegate Sub MarginLeftChangeEventHandler()
    Public Delegate Sub MarginRightChangeEventHandler()
    Public Delegate Sub MarginTopChangeEventHandler()
    Public Delegate Sub MouseIconChangeEventHandler()
    Public Delegate Sub MousePointerChangeEventHandler()

    Public Enum MousePointerConstants As Integer
        mpDefault = 0
        mpArrow = 1
        mpCrosshair = 2
        mpIbeam = 3
        mpIconPointer = 4
        mpSizePointer = 5
        mpSizeNESW = 6
        mpSizeNS = 7
        mpSizeNWSE = 8
        mpSizeWE = 9
        mpUpArrow = 10
        mpHourglass = 11
        mpNoDrop = 12
        mpArrowHourglass = 13
        mpArrowQuestion = 14
        mpSizeAll = 15
        ''' <summary>
        ''' mpCustom sits apart at 99, outside the 0 to 15 run.
        ''' </summary>
        mpCustom = 99
        vbArrow = mpArrow
    End Enum

    Public Delegate Sub MouseZoomChangeEventHandler()

    Public Enum MouseZoomConstants As Integer
        mzNone = 0
        mzSimple = 1
        mzExtended = 2
    End Enum

    Public Delegate Sub OrientationChangeEventHandler()

    Public Enum OrientationConstants As Integer
        orPortrait = 1
        orLandscape = 2
        ''' <summary>
        ''' The vb names alias the or names, giving 1 for portrait and 2 for landscape.
        ''' </summary>
        vbPortrait = orPortrait
        vbLandscape = orLandscape
    End Enum

    Public Delegate Sub PageBorderChangeEventHandler()

    Public Enum PageBorderConstants As Integer
        pbNone = 0
        pbBottom = 1
        pbTop = 2
        pbTopBottom = 3
        pbBox = 4
        ''' <summary>
        ''' vbPBNone aliases pbNone, value 0.
        ''' </summary>
        vbPBNone = pbNone
    End Enum

    Public Delegate Sub PageHeightChangeEventHandler()
    Public Delegate Sub PageWidthChangeEventHandler()
    Public Delegate Sub PaperBinChangeEventHandler()

    Public Enum PaperBinConstants As Integer
        pbUpper = 1
        pbLower = 2
        pbMiddle = 3
        pbManual = 4
        pbEnvelope = 5
        pbEnvManual = 6
        pbAuto = 7
        pbTractor = 8
        pbSmallFmt = 9
        pbLargeFmt = 10
        pbLargeCapacity = 11
        ''' <summary>
        ''' Values 12 and 13 are not defined, so pbCassette jumps to 14, and vbPRBNAuto aliases
        ''' pbAuto, value 7.
        ''' </summary>
        pbCassette = 14
        vbPRBNAuto = pbAuto
    End Enum

    Public Delegate Sub PaperBorderColorChangeEventHandler()
    Public Delegate Sub PaperBorderWidthChangeEventHandler()
    Public Delegate Sub PaperHeightChangeEventHandler()
    Public Delegate Sub PaperShadowBorderStyleChangeEventHandler()

End Class

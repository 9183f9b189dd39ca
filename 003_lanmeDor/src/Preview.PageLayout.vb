' Lays out the print preview: the paper size is held in twips, taken from the printer page
' settings or from a custom size in millimetres. The resize handler scales the page to fit the
' workspace, or shows it at actual size, and hands the bounds to pMovePage. pMovePage moves the
' page, its shadow and its border, then stretches picPrint over the border. Mouse clicks on the
' page change the zoom scale and rerun the resize handler directly, and painting reloads the
' current page's picture file into picPrint. The paper, page and margin fields are shared by the
' sizing, margin and layout routines.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

#End Region

Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl

#Region "Private Functions"

    Private Sub picPage_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picPage.MouseUp
        ' Maps the .NET button flag to its VB6 value: Left gives 1 and Right gives 2.
        Dim Button As Short = eventArgs.Button \ &H100000

        On Error GoTo 0

        ' A left click switches to actual size. A right click switches to whole page only when the
        ' current zoom scale has a nonzero value. Any other button does nothing. Both branches lay
        ' out again at once by calling the resize handler directly.
        If Button = 1 Then
            m_enum_CurrentZoomScale = ZoomScaleConstants.zs100
            picWorkspace_Resize(picWorkspace, New System.EventArgs())
            Exit Sub

        ElseIf Button = 2 And CBool(m_enum_CurrentZoomScale) Then
            m_enum_CurrentZoomScale = ZoomScaleConstants.zsWholePage
            picWorkspace_Resize(picWorkspace, New System.EventArgs())
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Guard flag for picPage_Paint: a call that arrives while it is 1 returns at once, so the
    ''' image reload below cannot nest. The Finally block always puts it back to 0.
    ''' </summary>
    Dim PaintBusy As Byte
    Private Sub picPage_Paint(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles picPage.Paint
        If PaintBusy = 1 Then
            Exit Sub
        End If
        PaintBusy = 1

        Try


            'check first if prev was set
            If Not m_bool_AuthorMode Then
                If Not m_Cyrazo Is Nothing Then
                    ' The image is reloaded from the current page's Picture file on every paint of
                    ' picPage. It is reloaded only outside author mode, when m_Cyrazo is set and
                    ' the path names an existing file.
                    If IsFile(oPages.Item(m_int_CurrentPage).Picture) Then
                        If Not picPrint.Image Is Nothing Then
                            picPrint.Image.Dispose()
                            picPrint.Image = Nothing
                        End If

                        ' The image loaded from disk is cloned and disposed straight away, so
                        ' picPrint holds only the copy. The previous image is disposed first, so
                        ' each repaint does not leave an old bitmap behind.
                        Dim img As Image = Image.FromFile(oPages.Item(m_int_CurrentPage).Picture)
                        picPrint.Image = CType(CType(img, ICloneable).Clone, Image)
                        img.Dispose()
                        picPrint.Refresh()

                    End If
                End If

            End If
        Catch ex As Exception

        Finally
            PaintBusy = 0
        End Try
    End Sub

    Private Sub picWorkspace_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles picWorkspace.Resize

On Error Resume Next

Dim lngNewHeight As Int32
Dim lngNewWidth As Int32

    ' Without a paper size there is nothing to scale, so nothing moves. This exit comes before the
    ' landscape swap, so the fields are left as they were.
    If m_lng_PaperWidth = 0 Or m_lng_PaperHeight = 0 Then Exit Sub

    ' A custom size overwrites the paper fields for good, not only for this layout.
    If CustomPageWidthMM <> 0 And CustomPageHeightMM <> 0 Then
        m_lng_PaperHeight = pConvertMillimetersToTwips(CustomPageHeightMM)
        m_lng_PaperWidth = pConvertMillimetersToTwips(CustomPageWidthMM)
    End If

    ' In landscape, width and height are swapped only while the layout is computed. The swap at
    ' the end of the method puts them back. Under Resume Next that closing swap runs even after an
    ' error, but an early Exit Sub added between the two swaps would leave the fields swapped.
    If Me.PageLandscape Then
        LibMath.Swap(m_lng_PaperHeight, m_lng_PaperWidth)
    End If


    If Me.m_printers.Length > 0 Then

        Select Case m_enum_CurrentZoomScale
            ' Whole page: here lngNewHeight ends up as the page's pixel width and lngNewWidth as
            ' its pixel height. The usable height is the client height less the shadow offset and
            ' a 14 pixel margin. Example: client 500 high, offset 20, paper 12240 by 15840 twips
            ' gives 466 high and 466 × 12240 / 15840 ≈ 360 wide.
            Case ZoomScaleConstants.zsWholePage
                If Me.PageLandscape Then
                    ''lngNewHeight is width
                    lngNewHeight = ((picWorkspace.ClientRectangle.Height - m_int_PaperShadowOffset - 14) * m_lng_PaperWidth) / m_lng_PaperHeight
                    If picWorkspace.ClientRectangle.Height - m_int_PaperShadowOffset - 14 > lngNewHeight And m_lng_PaperHeight > m_lng_PaperWidth Then
                        lngNewHeight = ((picWorkspace.ClientRectangle.Height - m_int_PaperShadowOffset - 14) * m_lng_PaperHeight) / m_lng_PaperWidth
                    End If
                Else
                    lngNewHeight = ((picWorkspace.ClientRectangle.Height - m_int_PaperShadowOffset - 14) * m_lng_PaperWidth) / m_lng_PaperHeight
                End If

                ' If the width from the height fit is within the client width less 14, the page is
                ' centred horizontally at top 7. Otherwise it is fitted to the width instead and
                ' centred vertically at left 7.
                If lngNewHeight <= picWorkspace.ClientRectangle.Width - 14 Then
                    Me.pMovePage(((picWorkspace.ClientRectangle.Width - lngNewHeight) / 2), CShort(7), lngNewHeight, picWorkspace.ClientRectangle.Height - m_int_PaperShadowOffset - 14)
                Else
                    lngNewWidth = ((picWorkspace.ClientRectangle.Width - m_int_PaperShadowOffset - 14) * m_lng_PaperHeight) / m_lng_PaperWidth
                    Me.pMovePage(7, ((picWorkspace.ClientRectangle.Height - m_int_PaperShadowOffset - lngNewWidth) / 2), picWorkspace.ClientRectangle.Width - 14, lngNewWidth)
                End If
            ' Actual size converts the paper twips to screen pixels. The placement case is picked
            ' from picPage's size before the move, not from the new size. A dimension that fits is
            ' centred, and one that overflows starts at 0.
            Case ZoomScaleConstants.zs100
                lngNewWidth = CInt(VB6.TwipsToPixelsX(m_lng_PaperWidth))
                lngNewHeight = CInt(VB6.TwipsToPixelsY(m_lng_PaperHeight))
                If picPage.Width <= picWorkspace.ClientRectangle.Width And picPage.Height <= picWorkspace.ClientRectangle.Height Then                              'Do Not Resize, But Center
                    Me.pMovePage(((picWorkspace.ClientRectangle.Width - lngNewWidth) / 2), ((picWorkspace.ClientRectangle.Height - lngNewHeight) / 2), lngNewWidth, lngNewHeight)
                ElseIf picPage.Width > picWorkspace.ClientRectangle.Width And picPage.Height <= picWorkspace.ClientRectangle.Height Then                              '' create Horizontal scrollbar only
                    Me.pMovePage(0, ((picWorkspace.ClientRectangle.Height - lngNewHeight) / 2), lngNewWidth, lngNewHeight)
                ElseIf picPage.Width <= picWorkspace.ClientRectangle.Width And picPage.Height > picWorkspace.ClientRectangle.Height Then                              '' create Vertical scrollbar only
                    Me.pMovePage(((picWorkspace.ClientRectangle.Width - lngNewWidth) / 2), 0, lngNewWidth, lngNewHeight)
                ElseIf picPage.Width > picWorkspace.ClientRectangle.Width And picPage.Height > picWorkspace.ClientRectangle.Height Then                              ''create both scrollbars
                    Me.pMovePage(0, 0, lngNewWidth, lngNewHeight)
                End If
        End Select

    Else
        ' With no printers, the page is not laid out. The image is centred horizontally with its
        ' bottom edge on the vertical centre, and the label's top sits at the vertical centre.
        ' BoundsSpecified X and Y keep both controls' current sizes.
        imgNoPrinters.SetBounds(picWorkspace.ClientRectangle.Width / 2 - imgNoPrinters.Width / 2, picWorkspace.ClientRectangle.Height / 2 - imgNoPrinters.Height, 0, 0,
            System.Windows.Forms.BoundsSpecified.X Or
            System.Windows.Forms.BoundsSpecified.Y)

        lblNoPrinters.SetBounds(picWorkspace.ClientRectangle.Width / 2 - lblNoPrinters.Width / 2, picWorkspace.ClientRectangle.Height / 2, 0, 0,
            System.Windows.Forms.BoundsSpecified.X Or
            System.Windows.Forms.BoundsSpecified.Y)
    End If
    If PageLandscape Then
        LibMath.Swap(m_lng_PaperHeight, m_lng_PaperWidth)
    End If

End Sub

    ''' <summary>
    ''' Sets the control's default properties: zoom range 10 to 400 in steps of 10, a 20 pixel
    ''' shadow offset, black border and shadow, and no guides. The font lines rebuild picPage's font
    ''' from its own current values.
    ''' </summary>
    Private Sub UserControl_InitProperties()

On Error GoTo 0

AbortWindow = True
picWorkspace.BackColor = System.Drawing.SystemColors.AppWorkspace
Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me.Enabled = True
Me.FileName = Nothing
picPage.ForeColor = System.Drawing.Color.Black
picPage.Font = VB6.FontChangeName(picPage.Font, picPage.Font.Name)
picPage.Font = VB6.FontChangeBold(picPage.Font, picPage.Font.Bold)
picPage.Font = VB6.FontChangeItalic(picPage.Font, picPage.Font.Italic)
picPage.Font = VB6.FontChangeName(picPage.Font, picPage.Font.Name)
picPage.Font = VB6.FontChangeSize(picPage.Font, picPage.Font.SizeInPoints)
picPage.Font = VB6.FontChangeStrikeout(picPage.Font, picPage.Font.Strikeout)
picPage.Font = VB6.FontChangeUnderline(picPage.Font, picPage.Font.Underline)
Me.MouseIcon = Nothing
Me.MouseZoom = MouseZoomConstants.mzSimple
Me.PageBorder = PageBorderConstants.pbNone
Me.PaperBorderColor = System.Drawing.Color.Black
Me.PaperBorderWidth = 1
Me.PaperShadowBorderStyle = BorderStyleConstants.bsSingle
Me.PaperShadowColor = System.Drawing.Color.Black
Me.PaperShadowOffset = 20
Me.PhysicalPage = False
Me.PrintJobLog = True
Me.ShowGuides = ShowGuidesConstants.sgHide
Me.Zoom = 0
Me.ZoomMax = 400
Me.ZoomMin = 10
Me.ZoomStep = 10

End Sub

    ''' <summary>
    ''' Loads the fields from the printer page settings, whose units are converted as hundredths of
    ''' an inch. The printable page is the paper less the margins. The right and bottom margins are
    ''' found by subtraction after rounding to twips, not read from the settings. Any exception is
    ''' ignored, so fields set before it keep their new values.
    ''' </summary>
    Private Sub pInitPageParams()
        Try

            m_lng_DeviceResolutionX = m_pageSettings.PrinterResolution.X
            m_lng_DeviceResolutionY = m_pageSettings.PrinterResolution.Y

            m_lng_MarginLeft = pConvertPrinterUnitsToTwips(m_pageSettings.Margins.Left)
            m_lng_MarginTop = pConvertPrinterUnitsToTwips(m_pageSettings.Margins.Top)

            m_lng_PageWidth = pConvertPrinterUnitsToTwips(m_pageSettings.PaperSize.Width - m_pageSettings.Margins.Left - m_pageSettings.Margins.Right)
            m_lng_PageHeight = pConvertPrinterUnitsToTwips(m_pageSettings.PaperSize.Height - m_pageSettings.Margins.Top - m_pageSettings.Margins.Bottom)


            m_lng_PaperWidth = pConvertPrinterUnitsToTwips(m_pageSettings.PaperSize.Width)
            m_lng_MarginRight = m_lng_PaperWidth - m_lng_PageWidth - m_lng_MarginLeft


            m_lng_PaperHeight = pConvertPrinterUnitsToTwips(m_pageSettings.PaperSize.Height)
            m_lng_MarginBottom = m_lng_PaperHeight - m_lng_PageHeight - m_lng_MarginTop


            ' The custom size replaces only the paper size, after the margins and page size were
            ' already taken from the printer paper.
            If Me.CustomPageWidthMM <> 0 And Me.CustomPageHeightMM <> 0 Then
                m_lng_PaperHeight = pConvertMillimetersToTwips(CustomPageHeightMM)
                m_lng_PaperWidth = pConvertMillimetersToTwips(CustomPageWidthMM)

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Arguments that are left out stay Nothing, and that selects which bounds change. A value
    ''' passed as 0 is boxed, so it counts as supplied. m_int_Width and m_int_Height cache the last
    ''' size applied: a branch resizes only when that size differs, and otherwise only moves. The
    ''' shadow is always placed m_int_PaperShadowOffset right of the page and, when Top is given,
    ''' that far below it.
    ''' </summary>
    Private Sub pMovePage(ByRef Left As Single, Optional ByRef Top As Object = Nothing, Optional ByRef Width As Object = Nothing, Optional ByRef Height As Object = Nothing)

        ' A failing SetBounds is skipped, and the steps after it, including the cache update,
        ' still run.
        On Error Resume Next

        If IsNothing(Top) And IsNothing(Width) And IsNothing(Height) Then                                                            'MOVE Left
            Me.picPage.SetBounds(Left, 0, 0, 0, System.Windows.Forms.BoundsSpecified.X)


            Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, 0, 0, 0, System.Windows.Forms.BoundsSpecified.X)
        ElseIf IsNothing(Top) And IsNothing(Width) And IsNothing(Height) = False Then                                          'SIZE Height
            If m_int_Height <> Height Then
                ' The four-argument SetBounds overload applies all four values, not just Left and
                ' Height.
                Me.picPage.SetBounds(Left, 0, 0, Height)

                ' The border is laid over the page's whole client area, so it must follow each
                ' resize of picPage.
                Me.shpPaperBorder.SetBounds(0, 0, Me.picPage.ClientRectangle.Width, Me.picPage.ClientRectangle.Height)

                Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, 0, 0, Height)
                m_int_Height = Height
            ElseIf Me.picPage.Left <> Left Then                                             'Move Left
                Me.picPage.SetBounds(Left, 0, 0, 0, System.Windows.Forms.BoundsSpecified.X)

            End If

        ElseIf IsNothing(Top) And IsNothing(Width) = False And IsNothing(Height) Then      'SIZE Width
            If m_int_Width <> Width Then
                Me.picPage.SetBounds(Left, 0, Width, 0, System.Windows.Forms.BoundsSpecified.X Or
                    System.Windows.Forms.BoundsSpecified.Y Or
                    System.Windows.Forms.BoundsSpecified.Width)

                Me.shpPaperBorder.SetBounds(0, 0, Me.picPage.ClientRectangle.Width, Me.picPage.ClientRectangle.Height)

                Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, 0, Width, 0, System.Windows.Forms.BoundsSpecified.X Or
                    System.Windows.Forms.BoundsSpecified.Y Or
                    System.Windows.Forms.BoundsSpecified.Width)
                m_int_Width = Width
            ElseIf Me.picPage.Left <> Left Then                                             'Move Left
                Me.picPage.SetBounds(Left, 0, 0, 0, System.Windows.Forms.BoundsSpecified.X)

            End If

        ElseIf IsNothing(Top) = False And IsNothing(Width) = False And IsNothing(Height) = False Then                                      'SIZE Width, Height
            If m_int_Width <> Width Or m_int_Height <> Height Then
                Me.picPage.SetBounds(Left, Top, Width, Height)

                Me.shpPaperBorder.SetBounds(0, 0, Me.picPage.ClientRectangle.Width, Me.picPage.ClientRectangle.Height)

                Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, Top + m_int_PaperShadowOffset, Width, Height)
                m_int_Height = Height
                m_int_Width = Width
            ElseIf Me.picPage.Left <> Left Or Me.picPage.Top <> Top Then                                  'MOVE Left, Top
                Me.picPage.SetBounds(Left, Top, 0, 0, System.Windows.Forms.BoundsSpecified.X Or
                    System.Windows.Forms.BoundsSpecified.Y)

                Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, Top + m_int_PaperShadowOffset, 0, 0, System.Windows.Forms.BoundsSpecified.X Or
                    System.Windows.Forms.BoundsSpecified.Y)

            End If

        ElseIf IsNothing(Top) = False And IsNothing(Width) And IsNothing(Height) Then               'MOVE Left, Top
            Me.picPage.SetBounds(Left, Top, 0, 0, System.Windows.Forms.BoundsSpecified.X Or
                System.Windows.Forms.BoundsSpecified.Y)

            Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, Top + m_int_PaperShadowOffset, 0, 0, System.Windows.Forms.BoundsSpecified.X Or
                System.Windows.Forms.BoundsSpecified.Y)

        ElseIf IsNothing(Top) = False And IsNothing(Width) And IsNothing(Height) = False Then         'MOVE Left, Top, SIZE Height
            If m_int_Height <> Height Then

                Me.picPage.SetBounds(Left, Top, 0, Height)

                Me.shpPaperBorder.SetBounds(0, 0, Me.picPage.ClientRectangle.Width, Me.picPage.ClientRectangle.Height)

                Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, Top + m_int_PaperShadowOffset, 0, Height)

                m_int_Height = Height
            ElseIf Me.picPage.Left <> Left Or Me.picPage.Top <> Top Then                              'MOVE Left, Top
                Me.picPage.SetBounds(Left, Top, 0, 0, System.Windows.Forms.BoundsSpecified.X Or
                    System.Windows.Forms.BoundsSpecified.Y)

                Me.picPageShadow.SetBounds(Left + m_int_PaperShadowOffset, Top + m_int_PaperShadowOffset, 0, 0, System.Windows.Forms.BoundsSpecified.X Or
                    System.Windows.Forms.BoundsSpecified.Y)

            End If
        End If

        ' This runs whatever branch was taken, even for argument patterns that no branch matches,
        ' so picPrint always ends up covering the border.
        Me.picPrint.SizeMode = PictureBoxSizeMode.Normal
        Me.picPrint.Top = Me.shpPaperBorder.Top
        Me.picPrint.Left = Me.shpPaperBorder.Left
        Me.picPrint.Width = Me.shpPaperBorder.Width
        Me.picPrint.Height = Me.shpPaperBorder.Height
    End Sub

    ''' <summary>
    ''' Brings a page range into 1 to oPages.Count. A bad From becomes 1, and a To below From or
    ''' past the end becomes Count. Example with 5 pages: From 0, To 9 gives 1 to 5, and From 4, To
    ''' 2 gives 4 to 5. With no pages the result is 1 to 0, an empty range.
    ''' </summary>
    Private Sub pValidateFromToPages(ByRef FromPage As Integer, ByRef ToPage As Integer)
        If FromPage <= 0 Or FromPage > oPages.Count Then
            FromPage = 1
        End If

        If (ToPage < FromPage) Or ToPage > oPages.Count Then
            ToPage = oPages.Count
        End If
    End Sub

    ''' <summary>
    ''' Unlike pInitPageParams, this reads all four margins from the settings and finds the page
    ''' size from the paper in use, including a custom size. It then copies every value onto each
    ''' page in oPages.
    ''' </summary>
    Private Sub pUpdatePageMargins()
        If CustomPageWidthMM <> 0 And CustomPageHeightMM <> 0 Then
            m_lng_PaperHeight = pConvertMillimetersToTwips(CustomPageHeightMM)
            m_lng_PaperWidth = pConvertMillimetersToTwips(CustomPageWidthMM)
        Else
            m_lng_PaperWidth = pConvertPrinterUnitsToTwips(m_pageSettings.PaperSize.Width)
            m_lng_PaperHeight = pConvertPrinterUnitsToTwips(m_pageSettings.PaperSize.Height)
        End If

        m_lng_MarginBottom = pConvertPrinterUnitsToTwips(m_pageSettings.Margins.Bottom)
        m_lng_MarginLeft = pConvertPrinterUnitsToTwips(m_pageSettings.Margins.Left)
        m_lng_MarginRight = pConvertPrinterUnitsToTwips(m_pageSettings.Margins.Right)
        m_lng_MarginTop = pConvertPrinterUnitsToTwips(m_pageSettings.Margins.Top)

        m_lng_PageHeight = m_lng_PaperHeight - (m_lng_MarginTop + m_lng_MarginBottom)
        m_lng_PageWidth = m_lng_PaperWidth - (m_lng_MarginLeft + m_lng_MarginRight)


        For Each pg As Page In oPages
            pg.MarginBottom = m_lng_MarginBottom
            pg.MarginLeft = m_lng_MarginLeft
            pg.MarginRight = m_lng_MarginRight
            pg.MarginTop = m_lng_MarginTop
            pg.PaperHeight = m_lng_PaperHeight
            pg.PaperWidth = m_lng_PaperWidth
            pg.pageHeight = m_lng_PageHeight
            pg.pageWidth = m_lng_PageWidth
        Next
    End Sub

    ''' <summary>
    ''' Twips per inch is the divisor: 720 twips gives 0.5 inch.
    ''' </summary>
    Private Function pConvertTwipsToInches(ByVal in_Twips As Integer) As Single
        pConvertTwipsToInches = in_Twips / m_cint_TwipsPerInch
    End Function

    ''' <summary>
    ''' The result is an Integer, so fractional twips are rounded.
    ''' </summary>
    Private Function pConvertInchesToTwips(ByVal in_Inches As Single) As Integer
        pConvertInchesToTwips = in_Inches * m_cint_TwipsPerInch
    End Function

    ''' <summary>
    ''' Example: 1440 twips is one inch, so 100 printer units.
    ''' </summary>
    Private Function pConvertTwipsToPrinterUnits(ByVal in_Twips As Integer) As Integer
        pConvertTwipsToPrinterUnits = (in_Twips / m_cint_TwipsPerInch) * 100
    End Function

    Private Function pConvertInchesToPrinterUnits(ByVal in_Inches As Single) As Integer
        pConvertInchesToPrinterUnits = in_Inches * 100
    End Function

    ''' <summary>
    ''' 25.4 mm gives exactly 1 inch.
    ''' </summary>
    Private Function pConvertMillimetersToInches(ByVal in_mm As Single) As Single
        'According to the MSDN help file a millimeter is equal to 0.0393701 inches. 
        pConvertMillimetersToInches = in_mm / 25.4
    End Function

    ''' <summary>
    ''' The value passes through the Integer result of pConvertInchesToTwips, so it is whole twips
    ''' even though the return type is Single. Example: 210 mm is about 8.27 inches, so 11906 twips.
    ''' </summary>
    Private Function pConvertMillimetersToTwips(ByVal in_mm As Single) As Single
        'According to the MSDN help file a millimeter is equal to 0.0393701 inches. 
        pConvertMillimetersToTwips = pConvertInchesToTwips(pConvertMillimetersToInches(in_mm))
    End Function

    Private Function pConvertPrinterUnitsToTwips(ByVal in_Units As Integer) As Integer
        ' Printer units are taken here as hundredths of an inch: 100 units make 1440 twips, so
        ' 50 gives 720.
        pConvertPrinterUnitsToTwips = (in_Units / 100) * m_cint_TwipsPerInch
    End Function

    ''' <summary>
    ''' Sends a test print through the given object with the current avPaperSize. The result starts
    ''' as True and becomes False only if PrintToPrinter raises an error, which jumps to the
    ''' handler. No return value from the call is checked.
    ''' </summary>
    Public Overloads Function VB6_(ByRef oCyrazo As Cyrazo.cCyrazo) As Boolean

        On Error GoTo SendTestPageError
        VB6_ = True
        oCyrazo.PrintToPrinter("~@Test@Print", avPaperSize, 0, 0, 0, 0, 0, True, False, False, False)
        Exit Function

SendTestPageError:
        VB6_ = False

    End Function

#End Region

End Class

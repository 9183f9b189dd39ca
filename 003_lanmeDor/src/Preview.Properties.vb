' Holds the Preview control's settings and the calls that build, page through and print a preview
' document. Most setters store the value in a backing field or on a child control (picWorkspace,
' picPage, picPageShadow, shpPaperBorder) and then raise a matching Change event. Margin,
' orientation and paper-size setters also write into the shared m_pageSettings and then call
' pUpdatePageMargins. Setters that change the layout call picWorkspace_Resize directly.
' StartNewDocment resets oPages and calls NewPage, which copies the current font, margin and paper
' state into a new Page; EndDoc leaves author mode. ShowPrintDialog passes m_pageSettings through
' the standard Windows Forms dialogs and copies the user's choices back into the fields.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Win32
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The field is written before the event is raised, so handlers of AbortWindowChange already
    ''' read the new value.
    ''' </summary>
    Private Property AbortWindow() As Boolean
        Get
            Return m_bool_AbortWindow
        End Get
        Set(ByVal Value As Boolean)
            m_bool_AbortWindow = Value
            RaiseEvent AbortWindowChange()
        End Set
    End Property

    Private Property AbortWindowSettings() As ABORTWINDOWTYPE
        Get
            Return m_typ_AbortWindowSettings
        End Get
        Set(ByVal Value As ABORTWINDOWTYPE)
            m_typ_AbortWindowSettings = Value
            RaiseEvent AbortWindowSettingsChange()
        End Set
    End Property

    Private Property Appearance() As AppearanceConstants
        Get

        End Get
        Set(ByVal value As AppearanceConstants)

        End Set
    End Property

    ''' <summary>
    ''' The colour belongs to picWorkspace, the area around the page, and not to the UserControl
    ''' itself. So reading BackColor gives the workspace colour.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return Me.picWorkspace.BackColor
        End Get
        Set(ByVal Value As Color)
            Me.picWorkspace.BackColor = Value
            RaiseEvent BackColorChange()
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base property so that each change also raises BorderStyleChange. The value is
    ''' stored on the base UserControl.
    ''' </summary>
    Public Shadows Property BorderStyle() As BorderStyleConstants
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As BorderStyleConstants)
            MyBase.BorderStyle = Value
            RaiseEvent BorderStyleChange()
        End Set
    End Property

    Private Property Collate() As CollateConstants
        Get
            Return m_enum_Collate
        End Get
        Set(ByVal Value As CollateConstants)
            m_enum_Collate = Value
            RaiseEvent CollateChange()
        End Set
    End Property

    Private Property ColorMode() As ColorModeConstants
        Get
            Return Me.m_enum_ColorMode
        End Get
        Set(ByVal Value As ColorModeConstants)
            Me.m_enum_ColorMode = Value
            RaiseEvent ColorModeChange()
        End Set
    End Property

    ''' <summary>
    ''' The count is stored as given, with no range check, and the event fires even if the value did
    ''' not change.
    ''' </summary>
    Private Property Copies() As Short
        Get
            Return Me.m_int_Copies
        End Get
        Set(ByVal Value As Short)
            Me.m_int_Copies = Value
            RaiseEvent CopiesChange()
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
            RaiseEvent EnabledChange()
        End Set
    End Property


    ''' <summary>
    ''' The getter fills m_PrinterName lazily: while the field is empty, it is taken from
    ''' m_pageSettings.PrinterSettings and cached. Later reads then return the cached name. Errors
    ''' are ignored, so a failure returns whatever sName held.
    ''' </summary>
    Public Property PrinterName() As String
        Get
            On Error Resume Next
            
            Dim sName As String
            
            
            sName = Me.m_PrinterName
            If sName = vbNullString Then
                Me.m_PrinterName = m_pageSettings.PrinterSettings.PrinterName
                sName = Me.m_PrinterName
            End If
            ' Assigning to the property name sets the getter's return value, in the VB6 style.
            PrinterName = sName
        End Get
        Set(ByVal Value As String)
            ' The setter accepts only names found in m_printers, compared case-insensitively. A
            ' name that matches no entry changes nothing and raises no event. Any error inside the
            ' loop is skipped over by Resume Next.
            On Error Resume Next
            Dim i As Integer
            For i = 0 To Me.m_printers.Length - 1
                If UCase(Value) = UCase(Me.m_printers(i).PrinterName) Then
                    Me.m_PrinterName = Value
                    ' The cached name and the printer in the shared page settings are both
                    ' updated, so later getter calls and the print dialog see the same printer.
                    Me.m_pageSettings.PrinterSettings.PrinterName = Value

                    ' The driver and port come from the matched m_printers entry, not from the
                    ' caller, so all three values passed belong to the same installed printer.
                    SetDefaultPrinter(Me.m_printers(i).PrinterName, Me.m_printers(i).DriverName, Me.m_printers(i).PortName)


                    RaiseEvent PrinterNameChange()
                    ' Stops at the first match, so with duplicate names only the first entry's
                    ' driver and port are used.
                    Exit For
                End If
            Next i
        End Set
    End Property

    Private Property FileName() As String
        Get
            Return m_str_FileName
        End Get
        Set(ByVal Value As String)
            m_str_FileName = Value
            RaiseEvent FileNameChange()
        End Set
    End Property

    Public Property FillColor() As Color
        Get

        End Get
        Set(ByVal value As Color)

        End Set
    End Property

    Public Property FillStyle() As FillStyleConstants
        Get

        End Get
        Set(ByVal value As FillStyleConstants)

        End Set
    End Property

    ''' <summary>
    ''' The new font goes to both the control and picPage, so text drawn on the page follows the
    ''' control's Font.
    ''' </summary>
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
            picPage.Font = value
            RaiseEvent FontChange()
        End Set
    End Property

    ''' <summary>
    ''' Every Font* property below reads and writes picPage.Font, not MyBase.Font. Font objects
    ''' cannot be changed in place, so each setter replaces picPage.Font with a font built by the
    ''' matching Support helper. These setters leave the control's own Font unchanged.
    ''' </summary>
    Public Property FontBold() As Boolean
        Get
            Return Me.picPage.Font.Bold
        End Get
        Set(ByVal Value As Boolean)
            Me.picPage.Font = Support.FontChangeBold(Me.picPage.Font, Value)
            RaiseEvent FontBoldChange()
        End Set
    End Property

    Public Property FontItalic() As Boolean
        Get
            Return Me.picPage.Font.Italic
        End Get
        Set(ByVal Value As Boolean)
            Me.picPage.Font = Support.FontChangeItalic(Me.picPage.Font, Value)
            RaiseEvent FontItalicChange()
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return Me.picPage.Font.Name
        End Get
        Set(ByVal Value As String)
            Me.picPage.Font = Support.FontChangeName(Me.picPage.Font, Value)
            RaiseEvent FontNameChange()
        End Set
    End Property

    ''' <summary>
    ''' The getter returns SizeInPoints, so the value is in points whatever unit the font was
    ''' created with.
    ''' </summary>
    Public Property FontSize() As Single
        Get
            Return Me.picPage.Font.SizeInPoints
        End Get
        Set(ByVal Value As Single)
            Me.picPage.Font = Support.FontChangeSize(Me.picPage.Font, Value)
            RaiseEvent FontSizeChange()
        End Set
    End Property

    Public Property FontStrikethru() As Boolean
        Get
            Return Me.picPage.Font.Strikeout
        End Get
        Set(ByVal Value As Boolean)
            Me.picPage.Font = Support.FontChangeStrikeout(Me.picPage.Font, Value)
            RaiseEvent FontStrikethruChange()
        End Set
    End Property

    Public Property FontTransparent() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property FontUnderline() As Boolean
        Get
            Return Me.picPage.Font.Underline
        End Get
        Set(ByVal Value As Boolean)
            Me.picPage.Font = Support.FontChangeUnderline(Me.picPage.Font, Value)
            RaiseEvent FontUnderlineChange()
        End Set
    End Property

    ''' <summary>
    ''' The foreground colour lives on picPage, so it sets the colour for text drawn on the page.
    ''' NewPage copies it into each new Page.
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return picPage.ForeColor
        End Get
        Set(ByVal Value As Color)
            picPage.ForeColor = Value
            RaiseEvent ForeColorChange()
        End Set
    End Property

    ''' <summary>
    ''' Margins are kept in twips in m_lng_Margin* fields, which NewPage copies into each Page. The
    ''' same value is converted to printer units for m_pageSettings. The field is written first,
    ''' then the page settings, then pUpdatePageMargins runs, and the event comes last, so handlers
    ''' see the updated layout.
    ''' </summary>
    Private Property MarginBottom() As Integer
        Get
            Return m_lng_MarginBottom
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginBottom = Value
            m_pageSettings.Margins.Bottom = pConvertTwipsToPrinterUnits(Value)

            pUpdatePageMargins()
            RaiseEvent MarginBottomChange()
        End Set
    End Property

    ''' <summary>
    ''' Same order as MarginBottom: twips field, then printer-unit margin, then pUpdatePageMargins,
    ''' then the event.
    ''' </summary>
    Private Property MarginLeft() As Integer
        Get
            Return m_lng_MarginLeft
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginLeft = Value
            m_pageSettings.Margins.Left = pConvertTwipsToPrinterUnits(Value)
            pUpdatePageMargins()
            RaiseEvent MarginLeftChange()
        End Set
    End Property

    Private Property MarginRight() As Integer
        Get
            Return m_lng_MarginRight
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginRight = Value
            m_pageSettings.Margins.Right = pConvertTwipsToPrinterUnits(Value)
            pUpdatePageMargins()
            RaiseEvent MarginRightChange()
        End Set
    End Property

    Private Property MarginTop() As Integer
        Get
            Return m_lng_MarginTop
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginTop = Value
            m_pageSettings.Margins.Top = pConvertTwipsToPrinterUnits(Value)
            pUpdatePageMargins()
            RaiseEvent MarginTopChange()
        End Set
    End Property

    ''' <summary>
    ''' The image is copied into a Bitmap, and the cursor is built from that bitmap's icon handle.
    ''' The Bitmap is disposed once the cursor exists.
    ''' </summary>
    Public Property MouseIcon() As Image
        Get
            Return Me.m_mouseIcon
        End Get
        Set(ByVal Value As Image)
            Me.m_mouseIcon = Value
            ' Setting Nothing clears the stored image but keeps the current cursor and raises no
            ' event.
            If Me.m_mouseIcon IsNot Nothing Then
                Using bmp As New Bitmap(Me.m_mouseIcon)
                    Me.Cursor = New Cursor(bmp.GetHicon())
                End Using
                RaiseEvent MouseIconChange()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The VB6-style pointer value is mapped to and from a .NET Cursor by GetCursorFromMousePointer
    ''' and GetMousePointerFromCursor, so the base Cursor is the only place the value is stored.
    ''' </summary>
    Public Shadows Property MousePointer() As MousePointerConstants
        Get
            Return GetMousePointerFromCursor(MyBase.Cursor)
        End Get
        Set(ByVal Value As MousePointerConstants)
            MyBase.Cursor = GetCursorFromMousePointer(Value)
            RaiseEvent MousePointerChange()
        End Set
    End Property

    Private Property MouseZoom() As MouseZoomConstants
        Get
            Return Me.m_enum_MouseZoom
        End Get
        Set(ByVal Value As MouseZoomConstants)
            Me.m_enum_MouseZoom = Value
            RaiseEvent MouseZoomChange()
        End Set
    End Property

    ''' <summary>
    ''' Only the enum field changes here; PageLandscape is the property that writes
    ''' m_pageSettings.Landscape. pUpdatePageMargins still runs so the margins are recomputed.
    ''' </summary>
    Public Property Orientation() As OrientationConstants
        Get
            Return Me.m_enum_Orientation
        End Get
        Set(ByVal Value As OrientationConstants)
            Me.m_enum_Orientation = Value
            pUpdatePageMargins()
            RaiseEvent OrientationChange()
        End Set
    End Property

    ''' <summary>
    ''' The value is read from and written to m_pageSettings directly, with no backing field. It
    ''' raises OrientationChange, the same event the Orientation property raises. When custom
    ''' dimensions are set, NewPage uses CustomPageLandscape instead of this value.
    ''' </summary>
    Private Property PageLandscape() As Boolean
        Get
            Return Me.m_pageSettings.Landscape
        End Get
        Set(ByVal Value As Boolean)
            Me.m_pageSettings.Landscape = Value
            pUpdatePageMargins()
            RaiseEvent OrientationChange()
        End Set
    End Property

    Public Property PageBorder() As PageBorderConstants
        Get
            Return Me.m_enum_PageBorder
        End Get
        Set(ByVal Value As PageBorderConstants)
            Me.m_enum_PageBorder = Value
            RaiseEvent PageBorderChange()
        End Set
    End Property

    Private Property pageHeight() As Integer
        Get
            Return m_lng_PageHeight
        End Get
        Set(ByVal Value As Integer)
            m_lng_PageHeight = Value
            RaiseEvent PageHeightChange()
        End Set
    End Property

    Private Property pageWidth() As Integer
        Get
            Return m_lng_PageWidth
        End Get
        Set(ByVal Value As Integer)
            m_lng_PageWidth = Value
            RaiseEvent PageWidthChange()
        End Set
    End Property

    ''' <summary>
    ''' The temporary PrintDocument is disposed straight away, so its page settings do not carry
    ''' over to m_pageSettings or to later calls. Values above 14 are ignored, and no event is
    ''' raised for them.
    ''' </summary>
    Public Property PaperBin() As PaperBinConstants
        Get
            Return Me.m_enum_PaperBin
        End Get
        Set(ByVal Value As PaperBinConstants)
            Dim prt As New Printing.PrintDocument()
            prt.DefaultPageSettings.PaperSource.RawKind = Value
            prt.Dispose()
            If Value <= 14 Then
                Me.m_enum_PaperBin = Value
                RaiseEvent PaperBinChange()
            End If
        End Set
    End Property

    Public Property PaperBorderColor() As Color
        Get
            Return Me.shpPaperBorder.ShapeBorderColor
        End Get
        Set(ByVal Value As Color)
            Me.shpPaperBorder.ShapeBorderColor = Value
            RaiseEvent PaperBorderColorChange()
        End Set
    End Property

    ''' <summary>
    ''' Zero or negative widths are ignored without an event, so the border always keeps a width of
    ''' at least 1.
    ''' </summary>
    Public Property PaperBorderWidth() As Short
        Get
            Return Me.shpPaperBorder.ShapeBorderWidth
        End Get
        Set(ByVal Value As Short)
            If Value > 0 Then
                Me.shpPaperBorder.ShapeBorderWidth = Value
                RaiseEvent PaperBorderWidthChange()
            End If
        End Set
    End Property

    Public Property PaperShadowBorderStyle() As BorderStyleConstants
        Get
            Return Me.picPageShadow.BorderStyle
        End Get
        Set(ByVal Value As BorderStyleConstants)
            Me.picPageShadow.BorderStyle = Value
            RaiseEvent PaperShadowBorderStyleChange()
        End Set
    End Property

    Public Property PaperShadowColor() As Color
        Get
            Return Me.picPageShadow.BackColor
        End Get
        Set(ByVal Value As Color)
            Me.picPageShadow.BackColor = Value
            RaiseEvent PaperShadowColorChange()
        End Set
    End Property

    ''' <summary>
    ''' The offset is used when the page and its shadow are laid out. Calling picWorkspace_Resize
    ''' directly moves the shadow at once, without waiting for a real resize.
    ''' </summary>
    Public Property PaperShadowOffset() As Short
        Get
            Return Me.m_int_PaperShadowOffset
        End Get
        Set(ByVal Value As Short)
            Me.m_int_PaperShadowOffset = Value
            picWorkspace_Resize(picWorkspace, New System.EventArgs())
            RaiseEvent PaperShadowOffsetChange()
        End Set
    End Property

    ''' <summary>
    ''' The requested constant is stored first. After that, if both CustomPageWidthMM and
    ''' CustomPageHeightMM are non-zero, the local copy is switched to psUser. So m_enum_PaperSize
    ''' keeps the caller's choice while m_pageSettings gets the custom size.
    ''' </summary>
    Public Property PaperSize() As PaperSizeConstants
        Get
            Return Me.m_enum_PaperSize
        End Get
        Set(ByVal Value As PaperSizeConstants)
            Me.m_enum_PaperSize = Value

            If CustomPageWidthMM <> 0 And CustomPageHeightMM <> 0 Then
                Value = PaperSizeConstants.psUser
            End If

            ' Most cases set RawKind on the existing PaperSize object to the matching PaperKind.
            ' Constants not listed leave the paper size as it was, yet margins are still updated
            ' and the event still fires.
            Select Case Value
                Case PaperSizeConstants.psLetter
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Letter
                Case PaperSizeConstants.psLetterSmall
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.LetterSmall
                Case PaperSizeConstants.psTabloid
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Tabloid
                Case PaperSizeConstants.psLedger
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Ledger
                Case PaperSizeConstants.psLegal
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Legal
                Case PaperSizeConstants.psStatement
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Statement
                Case PaperSizeConstants.psExecutive
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Executive
                Case PaperSizeConstants.psA3
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.A3
                Case PaperSizeConstants.psA4
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.A4
                Case PaperSizeConstants.psA4Small
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.A4Small
                Case PaperSizeConstants.psA5
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.A5
                Case PaperSizeConstants.psB4
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.B4
                Case PaperSizeConstants.psB5
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.B5
                Case PaperSizeConstants.psFolio
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Folio
                Case PaperSizeConstants.psQuarto
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Quarto
                Case PaperSizeConstants.ps10x14
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Standard10x14
                Case PaperSizeConstants.ps11x17
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Standard11x17
                Case PaperSizeConstants.psNote
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Note
                Case PaperSizeConstants.psEnv9
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Number9Envelope
                Case PaperSizeConstants.psEnv10
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Number10Envelope
                Case PaperSizeConstants.psEnv11
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Number11Envelope
                Case PaperSizeConstants.psEnv12
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Number12Envelope
                Case PaperSizeConstants.psEnv14
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.Number14Envelope
                Case PaperSizeConstants.psCSheet
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.CSheet
                Case PaperSizeConstants.psDSheet
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.DSheet
                Case PaperSizeConstants.psESheet
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.ESheet
                Case PaperSizeConstants.psEnvDL
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.DLEnvelope
                Case PaperSizeConstants.psEnvC3
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.C3Envelope
                Case PaperSizeConstants.psEnvC4
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.C4Envelope
                Case PaperSizeConstants.psEnvC5
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.C5Envelope
                Case PaperSizeConstants.psEnvC6
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.C6Envelope
                Case PaperSizeConstants.psEnvC65
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.C65Envelope
                Case PaperSizeConstants.psEnvB4
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.B4Envelope
                Case PaperSizeConstants.psEnvB5
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.B5Envelope
                Case PaperSizeConstants.psEnvB6
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.B6Envelope
                Case PaperSizeConstants.psEnvItaly
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.ItalyEnvelope
                Case PaperSizeConstants.psEnvMonarch
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.MonarchEnvelope
                Case PaperSizeConstants.psEnvPersonal
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.PersonalEnvelope
                Case PaperSizeConstants.psFanfoldUS
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.USStandardFanfold
                Case PaperSizeConstants.psFanfoldStdGerman
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.GermanStandardFanfold
                Case PaperSizeConstants.psFanfoldLglGerman
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.GermanLegalFanfold
                Case PaperSizeConstants.psA0
                    ' A0 and A1 get new PaperSize objects instead. Their sizes are in hundredths
                    ' of an inch, so 3311 by 4681 is 33.11 by 46.81 inches.
                    Me.m_pageSettings.PaperSize = New PaperSize("A0", 3311, 4681)
                Case PaperSizeConstants.psA1
                    Me.m_pageSettings.PaperSize = New PaperSize("A1", 2339, 3311)
                Case PaperSizeConstants.psA2
                    Me.m_pageSettings.PaperSize.RawKind = PaperKind.A2
                Case PaperSizeConstants.psUser
                    ' The custom size goes from millimetres to inches and then to printer units,
                    ' once for the width and once for the height. This runs only when both
                    ' dimensions are non-zero, the same test that chose psUser above.
                    If CustomPageWidthMM <> 0 And CustomPageHeightMM <> 0 Then
                        Me.m_pageSettings.PaperSize.RawKind = PaperKind.Custom
                        Me.m_pageSettings.PaperSize.Width = pConvertInchesToPrinterUnits(pConvertMillimetersToInches(CustomPageWidthMM))
                        Me.m_pageSettings.PaperSize.Height = pConvertInchesToPrinterUnits(pConvertMillimetersToInches(CustomPageHeightMM))
                    End If
            End Select


            ' Runs after every branch, so the margins are recomputed for the new sheet even when
            ' no case matched.
            pUpdatePageMargins()
            RaiseEvent PaperSizeChange()
        End Set
    End Property

    Private Property PreviewEnabled() As Boolean
        Get
            Return Me.m_bool_Preview
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bool_Preview = Value
            RaiseEvent PreviewChange()
        End Set
    End Property

    ''' <summary>
    ''' Only the flag and its event change here; nothing in this file reads the flag.
    ''' </summary>
    Private Property PhysicalPage() As Boolean
        Get
            Return m_bool_PhysicalPage
        End Get
        Set(ByVal Value As Boolean)
            m_bool_PhysicalPage = Value
            RaiseEvent PhysicalPageChange()
        End Set
    End Property


    ''' <summary>
    ''' Valid pages are 1 to oPages.Count, so with 3 pages the values 1, 2 and 3 are accepted and 0
    ''' or 4 raise an error.
    ''' </summary>
    Public Property PreviewPage() As Short
        Get
            Return m_int_PreviewPage
        End Get
        Set(ByVal Value As Short)
            On Error Resume Next

            If Value > 0 And Value <= oPages.Count Then
                m_int_PreviewPage = Value
                ' The current page is set to the same value as the preview page, so NewPage's
                ' tracking follows the page being viewed.
                m_int_CurrentPage = Value
                picWorkspace_Resize(picWorkspace, New System.EventArgs())
                ' picPage_Paint is called with a Graphics from CreateGraphics, so the page is
                ' redrawn at once instead of waiting for a paint message. The Using block disposes
                ' that Graphics afterwards.
                Using g As Graphics = picPage.CreateGraphics()
                    picPage_Paint(picPage, New System.Windows.Forms.PaintEventArgs(g, picPage.ClientRectangle))
                End Using

                RaiseEvent PreviewPageChange()
            Else
                ' Turns off Resume Next, so the raised error reaches the caller. Without it, the
                ' invalid value would be dropped silently.
                On Error GoTo 0
                Err.Raise(vbObjectError, My.Application.Info.Title, "Invalid Page assignment.")
            End If
        End Set
    End Property


    ''' <summary>
    ''' The temporary PrintDocument takes the requested resolution kind, and the stored value is the
    ''' kind it reports back. So the field holds what PrinterResolution accepted, which can differ
    ''' from what was passed.
    ''' </summary>
    Private Property PrintQuality() As PrintQualityConstants
        Get
            Return m_enum_PrintQuality
        End Get
        Set(ByVal Value As PrintQualityConstants)

            Dim prt As New Printing.PrintDocument()
            prt.DefaultPageSettings.PrinterResolution.Kind = Value
            Me.m_enum_PrintQuality = prt.DefaultPageSettings.PrinterResolution.Kind
            prt.Dispose()
            RaiseEvent PrintQualityChange()
        End Set
    End Property

    Private Property PrintScale() As Short
        Get
            Return m_int_PrintScale
        End Get
        Set(ByVal Value As Short)
            m_int_PrintScale = Value
            RaiseEvent PrintScaleChange()
        End Set
    End Property

    Private Property ShowGuides() As ShowGuidesConstants
        Get
            Return Me.m_enum_ShowGuides
        End Get
        Set(ByVal Value As ShowGuidesConstants)
            Me.m_enum_ShowGuides = Value
            RaiseEvent ShowGuidesChange()
        End Set
    End Property

    Private Property TrueType() As TrueTypeFontsConstants
        Get
            Return Me.m_enum_TrueType
        End Get
        Set(ByVal Value As TrueTypeFontsConstants)
            Me.m_enum_TrueType = Value
            RaiseEvent TrueTypeChange()
        End Set
    End Property


    ''' <summary>
    ''' The zoom is stored as given; nothing here checks it against ZoomMin or ZoomMax or redraws
    ''' the page.
    ''' </summary>
    Private Property Zoom() As Single
        Get
            Return m_sng_Zoom
        End Get
        Set(ByVal Value As Single)
            m_sng_Zoom = Value
            RaiseEvent ZoomChange()
        End Set
    End Property

    Private Property ZoomMax() As Short
        Get
            Return m_int_ZoomMax
        End Get
        Set(ByVal Value As Short)
            m_int_ZoomMax = Value
            RaiseEvent ZoomMaxChange()
        End Set
    End Property

    Private Property ZoomMin() As Short
        Get
            Return m_int_ZoomMin
        End Get
        Set(ByVal Value As Short)
            m_int_ZoomMin = Value
            RaiseEvent ZoomMinChange()
        End Set
    End Property

    Private Property ZoomMode() As ZoomModeConstants
        Get
            Return Me.m_enum_ZoomMode
        End Get
        Set(ByVal Value As ZoomModeConstants)
            Me.m_enum_ZoomMode = Value
            RaiseEvent ZoomModeChange()
        End Set
    End Property

    Private Property ZoomStep() As Short
        Get
            Return m_int_ZoomStep
        End Get
        Set(ByVal Value As Short)
            m_int_ZoomStep = Value
            RaiseEvent ZoomStepChange()
        End Set
    End Property

    ''' <summary>
    ''' Clears author mode, which StartNewDocment sets. It does not touch oPages, so the pages built
    ''' so far stay available for preview.
    ''' </summary>
    Private Sub EndDoc()
        m_bool_AuthorMode = False
    End Sub

    ''' <summary>
    ''' Builds a Page from the control's current state: picPage's font and colour, the twip margins,
    ''' page border, guides, size and orientation. Later changes to the control do not affect pages
    ''' already added.
    ''' </summary>
    Private Function NewPage() As Page
        ' Turns off error trapping, so any failure while building the page reaches the caller.
        On Error GoTo 0

        Dim prt As New Page()
        With prt
            .PrinterObject = Me.picPage
            ' Starts from a font with picPage's face name, then applies each style flag and the
            ' size one by one.
            .Font = Support.FontChangeName(.Font, Me.picPage.Font.Name)
            .FontBold = Me.picPage.Font.Bold
            .FontItalic = Me.picPage.Font.Italic
            .FontName = Me.picPage.Font.Name
            .FontSize = Me.picPage.Font.SizeInPoints
            .FontStrikethru = Me.picPage.Font.Strikeout
            .FontUnderline = Me.picPage.Font.Underline
            .ForeColor = Me.picPage.ForeColor
            .MarginBottom = Me.m_lng_MarginBottom
            .MarginLeft = Me.m_lng_MarginLeft
            .MarginRight = Me.m_lng_MarginRight
            .MarginTop = Me.m_lng_MarginTop
            ' When both custom dimensions are non-zero, CustomPageLandscape is used for
            ' orientation; otherwise PageLandscape, read from m_pageSettings, is used. The same
            ' test decides the paper size below.
            If Me.CustomPageWidthMM <> 0 And Me.CustomPageHeightMM <> 0 Then
                .Landscape = Me.CustomPageLandscape
            Else
                .Landscape = Me.PageLandscape
            End If
            .PageBorder = Me.m_enum_PageBorder
            ' Page numbers start at 1: the first page in an empty collection gets 1, and the page
            ' added after three pages gets 4.
            .PageNumber = Me.oPages.Count + 1
            .pageWidth = Me.m_lng_PageWidth
            .pageHeight = Me.m_lng_PageHeight
            If Me.CustomPageWidthMM <> 0 And Me.CustomPageHeightMM <> 0 Then
                .PaperSize = PaperSizeConstants.psUser
                ' This branch also overwrites the shared m_lng_PaperHeight and m_lng_PaperWidth
                ' with the custom size in twips. Those fields keep the new values after this call.
                m_lng_PaperHeight = pConvertMillimetersToTwips(Me.CustomPageHeightMM)
                m_lng_PaperWidth = pConvertMillimetersToTwips(Me.CustomPageWidthMM)
            Else
                .PaperSize = Me.m_enum_PaperSize
            End If
            .PaperHeight = m_lng_PaperHeight
            .PaperWidth = m_lng_PaperWidth

            .ShowGuides = Me.m_enum_ShowGuides
        End With
        Me.oPages.Add(prt, Nothing)
        ' Reads the page back at index Count, the slot it was just added to, so items in oPages
        ' are numbered from 1.
        NewPage = Me.oPages.Item(Me.oPages.Count)
        ' The newly added page becomes the current page.
        m_int_CurrentPage = Me.oPages.Count
    End Function

    Private Sub PageToClient(ByVal x As Single, ByVal y As Single)

    End Sub

    Private Sub PrintFile(ByVal FileName As String)

    End Sub

    ''' <summary>
    ''' Author mode is set, a fresh Pages collection replaces the old one, and one page is added. So
    ''' after this call oPages.Count is 1 and the current page is 1.
    ''' </summary>
    Private Sub StartNewDocment()
        On Error GoTo 0

        m_bool_AuthorMode = True
        oPages = New Pages
        NewPage()
    End Sub

    Private Sub StartOverlay(ByVal Page As Short, Optional ByVal PreservePrev As Boolean = False)

    End Sub

    Private Sub SaveDocument(ByVal FileName As String, Optional ByVal Compress As Object = Nothing, Optional ByVal FromPage As Object = Nothing, Optional ByVal ToPage As Object = Nothing)

    End Sub

    ''' <summary>
    ''' The About form is shown modally and disposed once it closes.
    ''' </summary>
    Public Sub ShowAbout()
        Dim a As frmAbout
        a = New frmAbout
        a.ShowDialog()
        a.Dispose()
    End Sub

    ''' <summary>
    ''' pdPageSetup opens the page setup dialog; any other value opens the print dialog. Both return
    ''' True only when the user clicks OK.
    ''' </summary>
    Public Function ShowPrintDialog(ByVal DialogType As PrintDialogConstants) As Boolean
        Dim pgSetup As Windows.Forms.PageSetupDialog
        Dim prtDialog As Windows.Forms.PrintDialog

        If DialogType = PrintDialogConstants.pdPageSetup Then
            pgSetup = New Windows.Forms.PageSetupDialog
            Try
                With pgSetup
                    ' The dialog gets m_pageSettings itself, not a copy, so the user's changes
                    ' land directly in the shared settings. The lines below then copy them back
                    ' into the fields.
                    .PageSettings = m_pageSettings
                    .AllowMargins = True
                    .AllowOrientation = True
                    .AllowPaper = True
                    .AllowPrinter = True
                    .EnableMetric = True
                    .ShowHelp = False
                End With
                If pgSetup.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' The paper constant is taken from RawKind, so it assumes the control's
                    ' PaperSizeConstants values line up with PaperKind numbers.
                    m_enum_PaperSize = m_pageSettings.PaperSize.RawKind
                    ' Margins are in hundredths of an inch, so dividing by 100 gives inches and
                    ' multiplying by m_cint_MMPerInch gives millimetres. A left margin of 100
                    ' gives 1 inch, which is m_cint_MMPerInch millimetres. Only the left margin is
                    ' read.
                    PaperMarginMM = m_pageSettings.Margins.Left / 100 * m_cint_MMPerInch
                    ' Going through the Orientation setter also runs pUpdatePageMargins and raises
                    ' OrientationChange.
                    Orientation = If(m_pageSettings.Landscape, OrientationConstants.vbLandscape, OrientationConstants.vbPortrait)
                    pUpdatePageMargins()
                    picWorkspace_Resize(picWorkspace, New System.EventArgs())
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            Finally
                If pgSetup IsNot Nothing Then
                    pgSetup.Dispose()
                End If
            End Try
        Else
            prtDialog = New Windows.Forms.PrintDialog
            Try
                With prtDialog
                    ' A new PrintDocument carries the current page settings and printer into the
                    ' dialog, so it opens with the control's present choices.
                    .Document = New System.Drawing.Printing.PrintDocument
                    .Document.DefaultPageSettings = m_pageSettings
                    .PrinterSettings.PrinterName = PrinterName()
                End With

                If prtDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' On OK the control takes the document's page settings object as its own. The
                    ' printer name is then passed to the PrinterName setter, which applies it only
                    ' if m_printers lists it.
                    m_pageSettings = prtDialog.Document.DefaultPageSettings
                    PrinterName = prtDialog.PrinterSettings.PrinterName
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception

            Finally
                If prtDialog IsNot Nothing Then
                    prtDialog.Dispose()
                End If
            End Try

        End If
    End Function

    ''' <summary>
    ''' Makes picWorkspace fill the control's whole client area on every resize. Errors during the
    ''' resize are ignored.
    ''' </summary>
    Private Sub Preview_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        Me.picWorkspace.SetBounds(0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)

    End Sub

End Class

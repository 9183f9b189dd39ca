' Holds the declarations for a Windows Forms user control that keeps page, printer, margin and
' zoom settings. It declares one change event per setting, the private backing fields those
' settings live in, and a few public fields that callers can read and write directly. The
' constructor runs the designer's InitializeComponent before UserControl_Initialize. Dispose
' releases the designer's component list only on an explicit dispose, then always defers to the
' base control. Length values are kept as whole-number Integer fields and as Single millimetre
' values, with twip and millimetre constants for converting between them.
Imports lanmeDor.cError
Imports lanmeDor.Utils
Imports lanmeDor.Win32API
Imports lanmeDor.WMI
Imports system.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports system.Drawing.Printing

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
ToolboxBitmap(GetType(Preview), "LanmeDor.ico"), _
ProgId("Preview_NET.Preview")> Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only when Dispose is called explicitly, not from finalization, so
        ' managed components are released only in that case.
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' The base call runs whatever the flag is, so the control's own resources are released on
        ' both paths.
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer

#End Region

#Region "- Events -"

    ''' <summary>
    ''' Each setting has its own event and delegate type, so handlers subscribe per setting rather
    ''' than to one shared notification.
    ''' </summary>
    Public Event AppearanceChange As AppearanceChangeEventHandler
    Public Event MouseIconChange As MouseIconChangeEventHandler
    Public Event MousePointerChange As MousePointerChangeEventHandler
    Public Event FontBoldChange As FontBoldChangeEventHandler
    Public Event PaperBorderColorChange As PaperBorderColorChangeEventHandler
    Public Event FontNameChange As FontNameChangeEventHandler
    Public Event MarginLeftChange As MarginLeftChangeEventHandler
    Public Event BorderStyleChange As BorderStyleChangeEventHandler
    Public Event BackColorChange As BackColorChangeEventHandler
    Public Event ForeColorChange As ForeColorChangeEventHandler
    Public Event ZoomModeChange As ZoomModeChangeEventHandler
    Public Event DevicePortChange As DevicePortChangeEventHandler
    Public Event PaperBorderWidthChange As PaperBorderWidthChangeEventHandler
    Public Event MouseZoomChange As MouseZoomChangeEventHandler
    Public Event PageHeightChange As PageHeightChangeEventHandler
    Public Event PageWidthChange As PageWidthChangeEventHandler
    Public Event PreviewPageChange As PreviewPageChangeEventHandler
    Public Event FontTransparentChange As FontTransparentChangeEventHandler
    Public Event PaperWidthChange As PaperWidthChangeEventHandler
    Public Event CopiesChange As CopiesChangeEventHandler
    Public Event DrawStyleChange As DrawStyleChangeEventHandler
    Public Event ZoomStepChange As ZoomStepChangeEventHandler
    Public Event CollateChange As CollateChangeEventHandler
    Public Event MarginBottomChange As MarginBottomChangeEventHandler
    Public Event PreviewChange As PreviewChangeEventHandler
    Public Event PrintScaleChange As PrintScaleChangeEventHandler
    Public Event DuplexChange As DuplexChangeEventHandler
    Public Event FillColorChange As FillColorChangeEventHandler
    Public Event MarginTopChange As MarginTopChangeEventHandler
    Public Event ZoomChange As ZoomChangeEventHandler
    Public Event PaperShadowColorChange As PaperShadowColorChangeEventHandler
    Public Event DefaultDeviceChange As DefaultDeviceChangeEventHandler
    Public Event DrawWidthChange As DrawWidthChangeEventHandler
    Public Event FillStyleChange As FillStyleChangeEventHandler
    Public Event MarginRightChange As MarginRightChangeEventHandler
    Public Event ZoomMinChange As ZoomMinChangeEventHandler
    Public Event FileNameChange As FileNameChangeEventHandler
    Public Event ZoomMaxChange As ZoomMaxChangeEventHandler
    Public Event PaperBinChange As PaperBinChangeEventHandler
    Public Event EnabledChange As EnabledChangeEventHandler
    Public Event PaperSizeChange As PaperSizeChangeEventHandler
    Public Event ShowGuidesChange As ShowGuidesChangeEventHandler

#End Region

#Region "- Variables -"

    Private oPages As Pages
    Private m_Cyrazo As Cyrazo.cCyrazo
    Private oFrm As Form
    Private fVB6 As Boolean

    ''' <summary>
    ''' These are public fields, not properties, so assigning them directly raises none of the
    ''' change events declared above.
    ''' </summary>
    Public UnitMM As Single
    Public CustomPageWidthMM As Single
    Public CustomPageHeightMM As Single
    Public CustomPageLandscape As Boolean

    ''' <summary>
    ''' Like the millimetre fields above, these bounds are plain public fields, so nothing is
    ''' notified or validated when callers change them.
    ''' </summary>
    Public xMin As Single
    Public yMin As Single
    Public xMax As Single
    Public yMax As Single
    Public PaperMarginMM As Single

    Public fSelected As Boolean
    Private PrintJobLog As Boolean

    ''' <summary>
    ''' Unassigned String fields start as Nothing, not as an empty string, so callers must handle
    ''' Nothing until a value is set.
    ''' </summary>
    Private m_PrinterName As String
    Private avPaperSize As Cyrazo.CyrazoPaperSize
    Private sAVXFile As String

    ''' <summary>
    ''' The previous device name, driver and port are kept as three separate strings, so code that
    ''' saves or restores one of them should update all three together.
    ''' </summary>
    Private m_sPrevPrinterDevName As String
    Private m_sPrevPrinterDriver As String
    Private m_sPrevPrinterPort As String

    Private m_mouseIcon As Image

#End Region

#Region "- Controls Events -"

    ''' <summary>
    ''' This event is declared separately from the per-setting change events above and has its own
    ''' delegate type.
    ''' </summary>
    Public Event PrintingPage As PrintingPageEventHandler

#End Region

#Region "- Constants -"

    Private m_enum_CurrentZoomScale As ZoomScaleConstants

    Private MarginMM As Single

    ''' <summary>
    ''' As an Int16 constant, it is fixed when compiled and shared by every instance of the control.
    ''' </summary>
    Private Const m_cint_WkspPgMargin As Int16 = 7 ' distance between page and workspace visible area

    ''' <summary>
    ''' Together with the millimetres-per-inch constant this gives 1440 / 25.4, about 56.69 twips
    ''' per millimetre, so 10 mm converts to about 567 twips.
    ''' </summary>
    Private Const m_cint_TwipsPerInch As Int16 = 1440
    Private Const m_cint_MMPerInch As Single = 25.4F

    Private Const m_clng_Units As Integer = 1000

#End Region

#Region "- Variables -"

    ''' <summary>
    ''' Int16 fields hold -32768 to 32767, and they start at 0 until something assigns them.
    ''' </summary>
    Private m_int_CurrentPage As Int16 ' current number of page to print

    Private m_int_DevicesCount As Int16    ' number of devices installed

    Private m_str_DeviceDriver As String    ' printer device driver

    Private m_int_DevicePortsCount As Int16  ' number of physical port for selected printer

    Private m_lng_DeviceResolutionX As Integer  ' X resolution of printer device
    Private m_lng_DeviceResolutionY As Integer  ' Y resolution of printer device

    Private m_enum_Error As PrinterErrorConstants

    Private m_bool_IsPaperSize As Boolean   ' sub-class to check paper size

    Private m_bool_IsPaperBin As Boolean    ' sub-class to check paper bin

    ''' <summary>
    ''' Twips per pixel is 1440 divided by the display's pixels per inch, so a 96-dpi screen gives
    ''' 1440 / 96 = 15.
    ''' </summary>
    Private m_sng_TwipsPerPixelX As Single  ' twips per pixel
    Private m_sng_TwipsPerPixelY As Single  ' twips per pixel

#End Region

#Region " UserControl Events "

    ''' <summary>
    ''' The designer's InitializeComponent runs first and UserControl_Initialize runs after it, so
    ''' the latter starts with the designer's setup already complete; DebuggerNonUserCode makes the
    ''' debugger step over this constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        UserControl_Initialize()

    End Sub

#End Region

#Region "abortWindow property"

    ' variables
    Private m_bool_AbortWindow As Boolean

#End Region

#Region "abortWindowSettings property"
    Private m_typ_AbortWindowSettings As ABORTWINDOWTYPE
#End Region

#Region "collate property"

    ' variables
    Private m_enum_Collate As CollateConstants = CollateConstants.colFalse

#End Region

#Region "colorMode property"
    ' variables
    Private m_enum_ColorMode As ColorModeConstants = ColorModeConstants.cmColor

#End Region

#Region "copies property"
    ' variables
    Private m_int_Copies As Int16
#End Region

#Region "fileName property"

    ' variables
    Private m_str_FileName As String

#End Region

#Region "marginBottom property"

    ' variables
    Private m_lng_MarginBottom As Integer

#End Region

#Region "marginLeft property"
    ''' <summary>
    ''' Without an initializer the margin fields start at 0, so a new control has no margin until
    ''' one is assigned.
    ''' </summary>
    Private m_lng_MarginLeft As Integer

#End Region

#Region "marginRight property"
    Private m_lng_MarginRight As Integer

#End Region

#Region "marginTop property"

    ' variables
    Private m_lng_MarginTop As Integer

#End Region

#Region "mouseZoom property"
    ' variables
    Private m_enum_MouseZoom As MouseZoomConstants = MouseZoomConstants.mzNone

#End Region

#Region "orientation property"
    ' variables
    Private m_enum_Orientation As OrientationConstants = OrientationConstants.orPortrait

#End Region

#Region "pageBorder property"
    Private m_enum_PageBorder As PageBorderConstants = PageBorderConstants.pbNone

#End Region

#Region "pageHeight property"
    ' variables
    Private m_lng_PageHeight As Integer

#End Region

#Region "pageWidth property"
    ' variables
    Private m_lng_PageWidth As Integer

#End Region

#Region "paperBin property"
    ''' <summary>
    ''' Unlike the margin and size fields, the enum settings here and nearby start at explicit
    ''' defaults rather than at the enum's zero value.
    ''' </summary>
    Private m_enum_PaperBin As PaperBinConstants = PaperBinConstants.pbAuto

#End Region

#Region "paperHeight property"
    ' variables
    Private m_lng_PaperHeight As Integer

#End Region

#Region "paperShadowOffset property"
    ' variables
    Private m_int_PaperShadowOffset As Int16

#End Region

#Region "paperSize Property"

    ''' <summary>
    ''' A4 measures 210 by 297 mm, which at about 56.69 twips per millimetre is roughly 11906 by
    ''' 16838 twips.
    ''' </summary>
    Private m_enum_PaperSize As PaperSizeConstants = PaperSizeConstants.psA4

#End Region

#Region "paperWidth property"
    'variables
    Private m_lng_PaperWidth As Integer

#End Region

#Region "physicalPage property"

    'variables
    Private m_bool_PhysicalPage As Boolean

#End Region

#Region "preview property"

    ' variables
    Private m_bool_Preview As Boolean

#End Region

#Region "previewPage property"

    ' variables
    Private m_int_PreviewPage As Int16 = 1

#End Region

#Region "printQuality property"

    ' variables
    Private m_enum_PrintQuality As PrintQualityConstants = PrintQualityConstants.pqMedium

#End Region

#Region "printScale property"

    ' variables
    Private m_int_PrintScale As Int16

#End Region

#Region "showGuides property"

    ' variables
    Private m_enum_ShowGuides As ShowGuidesConstants = ShowGuidesConstants.sgHide

#End Region

#Region "trueType property"
    ' variables
    Private m_enum_TrueType As TrueTypeFontsConstants = TrueTypeFontsConstants.ttfBitmap

#End Region

#Region "zoom property"

    ' variables
    Private m_sng_Zoom As Single
#End Region

#Region "zoomMax property"
    ' variables
    Private m_int_ZoomMax As Int16

#End Region

#Region "zoomMin property"
    ' variables
    Private m_int_ZoomMin As Int16

#End Region

#Region "zoomMode property"
    ' variables
    Private m_enum_ZoomMode As ZoomModeConstants = ZoomModeConstants.zmPercentage

#End Region

#Region "zoomStep property"

    ' variables
    Private m_int_ZoomStep As Int16

#End Region

#Region "page range"

    ' variables
    Private m_lng_FromPage As Integer
    ''' <summary>
    ''' The page range bounds start at 0, just like the current page field.
    ''' </summary>
    Private m_lng_ToPage As Integer

    ''' <summary>
    ''' These Int16 sizes are capped at 32767, less than a full A4 height in twips, so they cannot
    ''' hold twip lengths of that size.
    ''' </summary>
    Private m_int_Width As Int16
    Private m_int_Height As Int16

#End Region

#Region "authorMode property"

    ' variables
    Private m_bool_AuthorMode As Boolean

#End Region

#Region "printers"

    ''' <summary>
    ''' The array stays Nothing until it is assigned, so it must be checked before indexing or
    ''' reading its Length.
    ''' </summary>
    Private m_printers As WMI.Printer()
    ''' <summary>
    ''' PageSettings measures margins and paper size in hundredths of an inch, so converting to
    ''' twips multiplies by 14.4; a 100-unit margin is 1440 twips.
    ''' </summary>
    Private m_pageSettings As System.Drawing.Printing.PageSettings

#End Region

End Class

' Declares the enumerations and delegate types nested in the Preview UserControl, which Page uses
' for its paper size and guide settings. Members are mostly numbered explicitly, and the numbers
' are not always contiguous or in declaration order, so stored values must be compared by number
' rather than position. Two enums add an alias sharing another member's value, and the change
' delegates take no parameters.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl

    '--- Enum Types
    Public Enum PaperSizeConstants
        ''' <summary>
        ''' Value 0 names no member, so an unset field of this type lies outside the list; values
        ''' also jump and reorder, e.g. psEnvC5 is 28 though declared after 29 and 30, and psA2,
        ''' psA1, psA0 are 66, 271, 272.
        ''' </summary>
        psLetter = 1
        psLetterSmall = 2 '8.5 X 11 small font
        psTabloid = 3 '11 X 17
        psLedger = 4 '17 X 11
        psLegal = 5 '8.5 X 14
        psStatement = 6 '5.5 X 8.5
        psExecutive = 7 '7.5 X 10.5
        psA3 = 8 '297 X 420 mm
        psA4 = 9 '210 X 297 mm
        psA4Small = 10 '210 X 297 mm small font
        psA5 = 11 '148 X 210 mm
        psB4 = 12 '250 X 354 mm
        psB5 = 13 '182 X 257 mm
        psFolio = 14 '8.5 X 13
        psQuarto = 15 '215 X 275 mm
        ps10x14 = 16 '10 X 14
        ps11x17 = 17 '11 X 17
        psNote = 18 '8.5 X 11
        psEnv9 = 19 '3.875 X 8.875
        psEnv10 = 20 '4.125 X 9.5
        psEnv11 = 21 '4.5 X 10.375
        psEnv12 = 22 '4.75 X 11
        psEnv14 = 23 '5 X 11.5
        psCSheet = 24 '17 X 22
        psDSheet = 25 '22 X 34
        psESheet = 26 '34 X 44
        psEnvDL = 27 '110 X 220 mm
        psEnvC3 = 29 '324 X 458 mm
        psEnvC4 = 30 '229 X 324 mm
        psEnvC5 = 28 '162 X 229 mm
        psEnvC6 = 31 '114 X 162 mm
        psEnvC65 = 32 '114 X 229 mm
        psEnvB4 = 33 '250 X 353 mm
        psEnvB5 = 34 '176 X 250 mm
        psEnvB6 = 35 '176 X 125 mm
        psEnvItaly = 36 '110 x 230 mm
        psEnvMonarch = 37 '3.875 x 7.5 in
        psEnvPersonal = 38 '3.625 x 6.5 in
        psFanfoldUS = 39 '14.875 x 11 in
        psFanfoldStdGerman = 40 '8.5 x 12 in
        psFanfoldLglGerman = 41 '8.5 x 13 in
        psA0 = 272 '841 x 1189 mm
        psA1 = 271 '594 x 841 mm
        psA2 = 66 '420 x 594 mm
        psUser = 256
        ''' <summary>
        ''' Alias for psA4, so both names have value 9; converting 9 back to a name may give either
        ''' one.
        ''' </summary>
        vbPRPSA4 = psA4
    End Enum

    ''' <summary>
    ''' Values run in groups of three for top, bottom and middle, each ordered left, center, right:
    ''' taCenterBottom is 3 + 1 = 4; the justified forms follow at 9 to 11.
    ''' </summary>
    Public Enum TextAlignmentConstants
        taLeftTop = 0
        taCenterTop = 1
        taRightTop = 2
        taLeftBottom = 3
        taCenterBottom = 4
        taRightBottom = 5
        taLeftMiddle = 6
        taCenterMiddle = 7
        taRightMiddle = 8
        taJustTop = 9
        taJustBottom = 10
        taJustMiddle = 11
    End Enum

    ''' <summary>
    ''' Private, so only code inside Preview can use it.
    ''' </summary>
    Private Enum ZoomScaleConstants
        zsWholePage = 0
        zs100 = 1
    End Enum

    Public Enum ZoomModeConstants
        zmPercentage = 0
        zmThumbnail = 1
        zmTwoPages = 2
        zmWholePage = 3
        zmPageWidth = 4
        zmStretch = 5
    End Enum

    Public Enum ShowGuidesConstants
        sgHide = 0
        sgShow = 1
        sgDesignTime = 2
    End Enum

    Public Enum ShapeTypeConstants
        stRectangle = 0
        stSquare = 1
        stOval = 2
        stCircle = 3
        stRoundedRectangle = 4
        stRoundedSquare = 5
        stLine = 6
    End Enum

    Public Enum ShapeBorderStyleConstants
        sbsTransparent = 0
        sbsSolid = 1
        sbsDash = 2
        sbsDot = 3
        sbsDashDot = 4
        sbsDashDotDot = 5
        sbsInsideSolid = 6
    End Enum

    Public Enum TrueTypeFontsConstants
        ttfBitmap = 1
        ttfDownload = 2
        ttfSubDevice = 3
        ttfOutline = 4
    End Enum

    ''' <summary>
    ''' perrNone is implicitly 0; after the explicit 3 each member counts up by one, so
    ''' perrCantStartJob is 4 and perrCantInBrowser is 9, leaving 1 and 2 unnamed.
    ''' </summary>
    Public Enum PrinterErrorConstants
        perrNone
        perrCantAccessPrinter = 3
        perrCantStartJob
        perrUserAborted
        perrAlreadyPrinting
        perrDeviceIncapable
        perrControlIncapable
        perrCantInBrowser
    End Enum

    ''' <summary>
    ''' Every member is negative, from -1 down to -4.
    ''' </summary>
    Public Enum PrintQualityConstants
        pqDraft = -1
        pqLow = -2
        pqMedium = -3
        pqHigh = -4
    End Enum

    ''' <summary>
    ''' pdPrinterSetup is 0 and pdPageSetup 1; vbPRDPrintSetup aliases pdPageSetup and so also
    ''' equals 1.
    ''' </summary>
    Public Enum PrintDialogConstants
        pdPrinterSetup
        pdPageSetup
        vbPRDPrintSetup = pdPageSetup
    End Enum

    '--- Event Delegates
    Public Delegate Sub PrintingPageEventHandler(ByVal Sender As Object, ByVal e As Preview.PrintingPageEventArgs)

    ''' <summary>
    ''' These change delegates take no arguments, so a handler learns only that the named setting
    ''' changed, not its old or new value.
    ''' </summary>
    Public Delegate Sub PaperShadowColorChangeEventHandler()
    Public Delegate Sub PaperShadowOffsetChangeEventHandler()
    Public Delegate Sub PaperSizeChangeEventHandler()
    Public Delegate Sub PaperWidthChangeEventHandler()
    Public Delegate Sub PhysicalPageChangeEventHandler()
    Public Delegate Sub PreviewChangeEventHandler()
    Public Delegate Sub PreviewPageChangeEventHandler()
    Public Delegate Sub PrintQualityChangeEventHandler()
    Public Delegate Sub PrintScaleChangeEventHandler()
    Public Delegate Sub PrinterNameChangeEventHandler()
    Public Delegate Sub ShowGuidesChangeEventHandler()
    Public Delegate Sub TrueTypeChangeEventHandler()
    Public Delegate Sub ZoomChangeEventHandler()
    Public Delegate Sub ZoomMaxChangeEventHandler()
    Public Delegate Sub ZoomMinChangeEventHandler()
    Public Delegate Sub ZoomModeChangeEventHandler()
    Public Delegate Sub ZoomStepChangeEventHandler()

End Class

Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Printing

Partial Public Class Preview
Inherits System.Windows.Forms.UserControl

#Region " Preview Events "

#End Region
#Region " Printing Events passed from cEvents "

    Private WithEvents oEvents As cEvents

    Private Sub oEvents_PrintingPage(ByRef lNowPage As Integer, ByRef lMaxPage As Integer) Handles oEvents.PrintingPage

        RaiseEvent PrintingPage(Me, New PrintingPageEventArgs(lNowPage, lMaxPage))

    End Sub

#End Region
#Region " Preview Methods "

    ''' <summary>
    ''' Order matters: GetDefaultPrinter needs m_printers, and the default printer is recorded
    ''' before Init so Terminate can restore it. Errors are skipped, so each later step still runs.
    ''' </summary>
    Private Sub UserControl_Initialize()

        On Error Resume Next

        'Get & cache the regional information
        RegionalSettingsTest()

        'Get & cache printer information
        m_printers = WMI.Printer.List

        'Kijk of er een default printer is, voor de clean up for werking
        GetDefaultPrinter(m_printers, m_sPrevPrinterDevName, m_sPrevPrinterDriver, m_sPrevPrinterPort)

        'Initialiseer eerst op UnitMM, groot genoeg up decimalen
        Me.UnitMM = 0

        'Get the default printer and page settings, maak eerste pagina aan
        Init()

        'Initialiseer de printerevent class
        oEvents = New cEvents
        'Sla het events object op als globale variabele
        oGlEvents = oEvents

        'Zet default values in ctrlPreview
        UserControl_InitProperties()

    End Sub

    ' Roep deze route aan als standaardprinter is veranderd
    Public Sub InitDefaultPrinter()

        'Kijk of er een default printer is, voor de clean up for werking
        GetDefaultPrinter(m_printers, m_sPrevPrinterDevName, m_sPrevPrinterDriver, m_sPrevPrinterPort)

    End Sub

    ''' <summary>
    ''' Restores the default printer captured at start-up or by InitDefaultPrinter if it has changed
    ''' since, then ends Cyrazo and drops the pages, events and form references.
    ''' </summary>
    Public Sub Terminate()

        'Preview clean up
        Dim sPrinterDevName As String = Nothing, sPrinterDriver As String = Nothing, sPrinterPort As String = Nothing

        ' The handler resumes at the statement after the failing one, so an error in any step
        ' never stops the remaining cleanup.
        On Error GoTo ExitSub

        'Get the active printer
        Call GetDefaultPrinter(m_printers, sPrinterDevName, sPrinterDriver, sPrinterPort)

        'If its changed from the one it was initialized with
        'Then set the default back to the previous printer
        If m_sPrevPrinterDevName <> sPrinterDevName Or _
           m_sPrevPrinterDriver <> sPrinterDriver Or _
           m_sPrevPrinterPort <> sPrinterPort Then
            Call SetDefaultPrinter(m_sPrevPrinterDevName, m_sPrevPrinterDriver, m_sPrevPrinterPort)
        End If

        If Not m_Cyrazo Is Nothing Then
            ' Cyrazo is ended and sAVXFile deleted only when fVB6 is False.
            If fVB6 = False Then
                m_Cyrazo.EndCyrazo()
                Deletefile(sAVXFile)
            End If
        End If

        'Clean up all the pages we've allocated as well as the events object
        If Not oPages Is Nothing Then
            oPages = Nothing
        End If
        If Not oEvents Is Nothing Then
            oEvents = Nothing
        End If
        ' The global copy set in UserControl_Initialize is cleared as well, so oGlEvents no longer
        ' holds the events object.
        If Not oGlEvents Is Nothing Then
            oGlEvents = Nothing
        End If

        If Not fVB6 Then
            If Not oFrm Is Nothing Then
                oFrm = Nothing
            End If
            If Not m_Cyrazo Is Nothing Then
                m_Cyrazo = Nothing
            End If
        End If
        ' The DC that hdc handed out goes back before its Graphics.
        If m_oGraphNet IsNot Nothing Then m_oGraphNet.ReleaseHdc(m_hDCNet) : m_oGraphNet.Dispose() : m_oGraphNet = Nothing
        Exit Sub
ExitSub:
        Resume Next
    End Sub

    Private Sub UserControl_Terminate()

        Terminate()

    End Sub

    ' Initialize the page object collection
    ' Setup the current printer and page settings for the clipboard bitmap
    Private Sub Init()

        ' Errors raised here go back to the caller instead of being skipped.
        On Error GoTo 0

        'Initialize the page object collection
        oPages = New Pages

        ' Setup the current printer and page settings for the clipboard bitmap
        Call InitPageSettings()

        'Define  Default value 
        m_enum_CurrentZoomScale = [ZoomScaleConstants].zsWholePage

        'Initiale algemene waarden van de pagina variabelen
        pInitPageParams()

        'Maak eerste page
        Call NewPage()

        'Get the proper twip size for use with API calls
        If m_printers.Length <> 0 Then

            ' Custom sizes are used only when both differ from Nothing (zero for a numeric type);
            ' otherwise the default printer's paper size is read.
            If CustomPageWidthMM <> Nothing And CustomPageHeightMM <> Nothing Then

                m_lng_PaperHeight = CInt(pConvertMillimetersToTwips(CustomPageHeightMM))
                m_lng_PaperWidth = CInt(pConvertMillimetersToTwips(CustomPageWidthMM))

            Else

                Dim oD As New PrintDocument
                m_lng_PaperWidth = pConvertPrinterUnitsToTwips(oD.DefaultPageSettings.PaperSize.Width)
                m_lng_PaperHeight = pConvertPrinterUnitsToTwips(oD.DefaultPageSettings.PaperSize.Height)
                ' The PrintDocument is only needed for reading its default paper size.
                oD.Dispose()

            End If

        Else

            'If there are no printers installed then hide the 
            'page shadow object
            picPage.Visible = False
            ' With no printers installed the page is hidden and the no-printer image and label are
            ' shown.
            picPageShadow.Visible = False
            imgNoPrinters.Visible = True
            lblNoPrinters.Visible = True

        End If
    End Sub

    Public Function InitPageSettings() As Boolean

        Try

            Dim oPS As New PrinterSettings

            ' Page settings are taken only when the new PrinterSettings points at the default
            ' printer.
            If oPS.IsDefaultPrinter Then
                m_pageSettings = oPS.DefaultPageSettings
            End If

        Catch excp As Exception

        Finally
            ' Runs even after an exception, so m_pageSettings is never left Nothing.
            If m_pageSettings Is Nothing Then
                m_pageSettings = New System.Drawing.Printing.PageSettings
            End If
        End Try

    End Function

#End Region
#Region " Preview Control Properties "

    Public ReadOnly Property MaxPage As Short
        Get
            On Error Resume Next
            ' If oPages is Nothing the error is skipped and 0 is returned.
            Return oPages.Count
        End Get
    End Property

    Public ReadOnly Property CurrentPage As Short
        Get
            Return m_int_CurrentPage
        End Get
    End Property

    ' The Graphics and the whole handle of the DC that hdc hands out, kept for the control's life.
    Private m_oGraphNet As Graphics, m_hDCNet As IntPtr
    Public ReadOnly Property hdc As Integer
        Get
            If m_oGraphNet Is Nothing Then m_oGraphNet = CreateGraphics() : m_hDCNet = m_oGraphNet.GetHdc()
            Return CInt(m_hDCNet)
        End Get
    End Property

    ''' <summary>
    ''' A kind counts as supported when the default printer lists it among its paper sizes.
    ''' </summary>
    Private ReadOnly Property IsPaperSize(ByVal x As PaperSizeConstants) As Boolean

        Get

            On Error Resume Next
            Dim bOk As Boolean

            'Setup a printer with new settings so we can restore the default values
            Dim oPD As New [System].Drawing.Printing.PrintDocument

            'Now set the new page setup values

            'Set paper size
            Dim bFound As Boolean = False
            For Each oSize As PaperSize In oPD.PrinterSettings.PaperSizes
                If oSize.RawKind = CInt(x) Then bFound = True
            Next

            'Test for an error
            If Err.Number <> 0 Then
                ' Clearing Err keeps this error from being seen by a later Err.Number check.
                Err.Clear()
                bOk = False
            Else
                bOk = bFound
            End If

            'Clean up
            oPD.Dispose()

            Return bOk

        End Get
    End Property

    ''' <summary>
    ''' A bin counts as supported when the default printer lists it among its paper sources.
    ''' </summary>
    Private ReadOnly Property IsPaperBin(ByVal x As PaperBinConstants) As Boolean
        Get
            On Error Resume Next
            Dim bOk As Boolean

            'Setup a printer with new settings so we can restore the default values
            Dim oPD As New [System].Drawing.Printing.PrintDocument

            'Now set the new page setup values

            'Set paper bin
            Dim bFound As Boolean = False
            For Each oSource As PaperSource In oPD.PrinterSettings.PaperSources
                If oSource.RawKind = CInt(x) Then bFound = True
            Next

            'Test for an error
            If Err.Number <> 0 Then
                Err.Clear()
                bOk = False
            Else
                bOk = bFound
            End If

            'Clean up
            oPD.Dispose()

            Return bOk

        End Get
    End Property

    Private ReadOnly Property TwipsPerPixelX As Single
        Get

            Return m_sng_TwipsPerPixelX

        End Get
    End Property

    Private ReadOnly Property TwipsPerPixelY As Single
        Get

            Return m_sng_TwipsPerPixelY

        End Get
    End Property

    Public ReadOnly Property Version As Single
        Get

            ' Major 3 and minor 5 give the text "3.5", returned as 3.5.
            Return Single.Parse((My.Application.Info.Version.Major) & "." & (My.Application.Info.Version.Minor), System.Globalization.CultureInfo.InvariantCulture)

        End Get
    End Property

#End Region

End Class

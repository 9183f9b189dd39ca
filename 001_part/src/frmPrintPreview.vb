' Shows a paged preview of a cCyrazo drawing in Preview1 and lets the user step through pages,
' print, change page setup or export to a PDF file that is then opened. The drawing is held in
' m_Cyrazo, handed over by Setup or ExportToPDF. Init pushes the drawing and the scale from
' TXT_unitMM into Preview1, rebuilds the pages and returns to page one. Load, Resize, an accepted
' setup dialog and a changed scale all run Init. UpdatePageCount refreshes the page label and
' navigation buttons after each page change, and while m_Cyrazo prints, its PrintingPage event
' moves the preview along.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.ComponentModel
Imports Cyrazo
''' <summary>
''' Preview form for a cCyrazo drawing. Call Setup before the form loads, or Init skips
''' Preview1.Setup.
''' </summary>
Friend Class frmPrintPreview
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Localized words for "Page" and "of", filled in Load and joined into the page counter text by
    ''' UpdatePageCount and the PrintingPage handler.
    ''' </summary>
    Private LbPage As String
    Private lbOF As String

    ''' <summary>
    ''' WithEvents so the drawing's PrintingPage progress reaches this form; the reference is
    ''' dropped when the form closes.
    ''' </summary>
    Private WithEvents m_Cyrazo As cCyrazo

    Private Sub frmPrintPreview_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Load sets KeyPreview, so Escape (27) reaches this handler whichever control has focus.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        Select Case KeyAscii
            Case 27
                If Not m_Cyrazo Is Nothing Then
                    ' Only when AbortPrinting returns True is the view reset to page one and the
                    ' counter refreshed.
                    If m_Cyrazo.AbortPrinting Then
                        Preview1.PreviewPage = 1
                        UpdatePageCount()
                    End If
                End If
        End Select
        ' The key is written back unchanged and is marked handled only when its code is 0.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub frmPrintPreview_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sTemp As String
        ChangeControlsFont(Me)

        Me.KeyPreview = True

        ' Each caption is looked up through the translator, and an English default is used when
        ' the lookup gives an empty string.
        sTemp = g_oTranslator.GetText("FrmPrintPreview_Caption")
        If sTemp = "" Then sTemp = "Print preview"
        Me.Text = sTemp

        sTemp = g_oTranslator.GetText("FrmPrintPreview_cmdPrint")
        If sTemp = "" Then sTemp = "Print"
        cmdPrintPrint.Text = sTemp

        sTemp = g_oTranslator.GetText("FrmPrintPreview_cmdSetup")
        If sTemp = "" Then sTemp = "Setup"
        cmdPrintSetup.Text = sTemp

        sTemp = g_oTranslator.GetText("FrmPrintPreview_cmdPrev")
        If sTemp = "" Then sTemp = "Prev Pg"
        cmdPrintPrev.Text = sTemp

        sTemp = g_oTranslator.GetText("FrmPrintPreview_cmdNext")
        If sTemp = "" Then sTemp = "Next Pg"
        cmdPrintNext.Text = sTemp

        sTemp = g_oTranslator.GetText("FrmPrintPreview_cmdPDF")
        If sTemp = "" Then sTemp = "PDF"
        cmdPDF.Text = sTemp

        sTemp = g_oTranslator.GetText("FrmPrintPreview_lbUnit")
        If sTemp = "" Then sTemp = "1 unit"
        Label2.Text = sTemp & " ="

        sTemp = g_oTranslator.GetText("FrmPrintPreview_lbmm")
        If sTemp = "" Then sTemp = "mm"
        Label3.Text = sTemp

        LbPage = g_oTranslator.GetText("FrmPrintPreview_Page")
        If LbPage = "" Then LbPage = "Page"

        lbOF = g_oTranslator.GetText("FrmPrintPreview_PageOf")
        If lbOF = "" Then lbOF = "of"

        ' Init runs last so the captions, LbPage and lbOF are set before the first page count is
        ' shown.
        Init()

    End Sub

    Private Sub frmPrintPreview_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Preview1 is shut down before the drawing reference is released.
        Preview1.Terminate()
        m_Cyrazo = Nothing
    End Sub

    Private Sub m_Cyrazo_PrintingPage(ByVal Sender As Object, ByVal e As cCyrazo.PrintingPageEventArgs) Handles m_Cyrazo.PrintingPage
        Label1.Text = LbPage & " " & e.lNowPage & " " & lbOF & " " & e.lMaxPage
        ' The shown page follows the printing page only while that page exists in the preview;
        ' printing page 5 of 5 with MaxPage 4 updates the label but leaves the view where it is.
        If e.lNowPage <= Preview1.MaxPage Then
            Preview1.PreviewPage = e.lNowPage
        End If
    End Sub


    Private Sub cmdPDF_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPDF.Click
        Dim sPDFFile As String

        ' PrintToPDF writes to the chosen name, and only on success is the file opened with its
        ' associated program (show flag 1); either way the view then returns to page one.
        sPDFFile = GetPDFFile()
        If Preview1.PrintToPDF(sPDFFile) Then
            'Launch

            ShellExecute(0, vbNullString, sPDFFile, vbNullString, vbNullString, 1)
        End If
        Preview1.PreviewPage = 1
        UpdatePageCount()
    End Sub

    Private Sub cmdPrintNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintNext.Click
        ' Next moves only below MaxPage and Prev only above 1, keeping the page within 1..MaxPage;
        ' the counter is refreshed even when the page did not move.
        If Preview1.CurrentPage < Preview1.MaxPage Then
            Preview1.PreviewPage = Preview1.CurrentPage + 1
        End If
        UpdatePageCount()
    End Sub

    Private Sub cmdPrintPrev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintPrev.Click
        If Preview1.CurrentPage > 1 Then
            Preview1.PreviewPage = Preview1.CurrentPage - 1
        End If
        UpdatePageCount()
    End Sub

    Private Sub cmdPrintPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintPrint.Click
        ' In demo mode printing is refused with a message and the view is left as it was.
        If g_DemoMode Then
            MsgBox(g_oTranslator.GetText("NOT_WORKING_IN_DEMOMODE"), MsgBoxStyle.Information)
            Exit Sub
        End If


        Preview1.PrintCYRAZO(0, 0)

        ' After printing the view is reset to page one.
        Preview1.PreviewPage = 1
        UpdatePageCount()
    End Sub

    Private Sub cmdPrintSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintSetup.Click
        ' True only when the dialog is accepted. The settings are copied into m_Cyrazo before
        ' Init passes it back to Preview1.Setup and rebuilds the pages.
        If Preview1.ShowPrintDialog(lanmeDor.Preview.PrintDialogConstants.vbPRDPrintSetup) Then
            If Not m_Cyrazo Is Nothing Then
                ' Only the two known orientations are copied; any other value leaves apLandscape
                ' unchanged. The margin is copied in millimetres as Preview1 reports it.
                If Preview1.Orientation = lanmeDor.Preview.OrientationConstants.vbLandscape Then
                    m_Cyrazo.SetCyrazoProperty(CyrazoProp.apLandscape, True)
                ElseIf Preview1.Orientation = lanmeDor.Preview.OrientationConstants.vbPortrait Then
                    m_Cyrazo.SetCyrazoProperty(CyrazoProp.apLandscape, False)
                End If
                m_Cyrazo.SetCyrazoProperty(CyrazoProp.apPaperMargin, Preview1.PaperMarginMM)
            End If

            Init()
        End If
    End Sub

    Private Sub Init()
        Dim bPrintButtonEnable As Boolean
        Dim bSetupButtonEnable As Boolean
        Dim bPDFButtonEnable As Boolean
        Dim bNextButtonEnable As Boolean
        Dim bPrevButtonEnable As Boolean

        ' A blank box means a scale of 0; otherwise Val reads the leading number, so "2.5mm" gives
        ' 2.5 and "abc" gives 0.
        If Trim$(TXT_unitMM.Text) <> "" Then
            Preview1.UnitMM = Val(TXT_unitMM.Text)
        Else
            Preview1.UnitMM = 0
        End If

        If Not m_Cyrazo Is Nothing Then
            Preview1.Setup(m_Cyrazo)
        End If

        ' Button states are saved and every button disabled while BuiltPages runs, so none can be
        ' clicked during the rebuild; the saved states are then restored.
        bPrintButtonEnable = cmdPrintPrint.Enabled
        bSetupButtonEnable = cmdPrintSetup.Enabled
        bPDFButtonEnable = cmdPDF.Enabled

        bNextButtonEnable = cmdPrintNext.Enabled
        bPrevButtonEnable = cmdPrintPrev.Enabled

        cmdPrintPrint.Enabled = False
        cmdPrintSetup.Enabled = False
        cmdPDF.Enabled = False
        cmdPrintNext.Enabled = False
        cmdPrintPrev.Enabled = False

        Preview1.BuiltPages()

        cmdPrintPrint.Enabled = bPrintButtonEnable
        cmdPrintSetup.Enabled = bSetupButtonEnable
        cmdPDF.Enabled = bPDFButtonEnable
        cmdPrintNext.Enabled = bNextButtonEnable
        cmdPrintPrev.Enabled = bPrevButtonEnable

        ' Every rebuild starts at page one, and UpdatePageCount then sets Next and Prev from the
        ' new MaxPage.
        Preview1.PreviewPage = 1
        UpdatePageCount()
    End Sub

    ''' <summary>
    ''' Only stores the reference; nothing is rebuilt until Init runs, as it does on Load.
    ''' </summary>
    Public Sub Setup(ByRef oCyrazo As cCyrazo)
        m_Cyrazo = oCyrazo
    End Sub

    Private Sub frmPrintPreview_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Dim lTop As Single

        On Error Resume Next

        ' The preview fills the client area below the button row with a 50-unit gap; buttons 23
        ' high in a 400-high client give top 73 and height 327. Errors here are ignored, and every
        ' resize also runs Init, rebuilding all pages.
        lTop = cmdPrintPrint.Height
        Preview1.SetBounds(0, lTop + 50, Me.ClientRectangle.Width, Me.ClientRectangle.Height - lTop - 50)
        Init()
    End Sub


    Private Sub UpdatePageCount()
        On Error Resume Next
        Label1.Text = LbPage & " " & CStr(Preview1.CurrentPage) & " " & lbOF & " " & CStr(Preview1.MaxPage)

        ' Next and Prev are enabled together for any MaxPage other than 1; the click handlers do
        ' the range check.
        If Preview1.MaxPage = 1 Then
            cmdPrintNext.Enabled = False
            cmdPrintPrev.Enabled = False
        Else
            cmdPrintNext.Enabled = True
            cmdPrintPrev.Enabled = True
        End If
    End Sub

    Private Sub TXT_unitMM_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles TXT_unitMM.Validating
        Dim cancel As Boolean = eventArgs.Cancel

        Dim sngTemp As Single
        Dim lNumPage As Integer
        Dim sMessage As String
        Dim sTitle As String

        ' Val reads the new scale; nothing is rebuilt when it equals the current UnitMM.
        sngTemp = Val(TXT_unitMM.Text)

        If Preview1.UnitMM <> sngTemp Then
            ' CountPages gives the page count for the new scale before any rebuild. Above 30 pages
            ' the user must confirm, with the count in place of #, so 42 pages asks about printing
            ' 42 pages. Declining sets the scale to 0.
            lNumPage = Preview1.CountPages(sngTemp)
            If lNumPage > 30 Then
                sMessage = g_oTranslator.GetText("FrmPrintPreview_Question")
                If sMessage = "" Then sMessage = "Are you sure that you want to print # pages?"
                Call Replacement(sMessage, "#", Trim$(Str(lNumPage)))

                sTitle = g_oTranslator.GetText("FrmPrintPreview_QuestionTitle")
                If sTitle = "" Then sTitle = "Too many pages"
                If MsgBox(sMessage, MsgBoxStyle.YesNo + MsgBoxStyle.Critical, sTitle) <> MsgBoxResult.Yes Then
                    sngTemp = 0
                End If
            End If

            ' A zero scale, whether typed or chosen by declining, is written back as "0" because
            ' Init reads the box, not sngTemp.
            If sngTemp = 0 Then
                TXT_unitMM.Text = "0"
            End If

            Init()
        End If

        eventArgs.Cancel = cancel
    End Sub

    Public Function GetPDFFile() As String
        Dim sFilter As String
        Dim sTemp As String
        Dim sPDFFile As String


        ' Any error while setting up or showing the dialog jumps to the label, and the function
        ' returns without a file name.
        On Error GoTo BaddCDLabel
        sFilter = "Portable Document Format (*.PDF)|*.PDF"

        With CommonDialog1Save
            .InitialDirectory = g_AVXDir
            .FileName = ""
            On Error GoTo BaddCDLabel
            .Title = "Export to PDF..."
            .Filter = sFilter
            .OverwritePrompt = True
            .ShowDialog()

            sTemp = .FileName
        End With

        sPDFFile = sTemp
        ' The result is assigned only for a non-empty name, so a cancelled dialog leaves the
        ' default return value.
        If sPDFFile <> "" Then
            GetPDFFile = sPDFFile
        End If


        Exit Function
BaddCDLabel:

    End Function


    ''' <summary>
    ''' Works without showing the form: it takes the drawing, hands it to Preview1 and writes the
    ''' PDF, opening the file and returning True only if PrintToPDF succeeds.
    ''' </summary>
    Public Function ExportToPDF(ByRef oCyrazo As cCyrazo, ByRef sPDFFile As String) As Boolean
        m_Cyrazo = oCyrazo
        Preview1.Setup(m_Cyrazo)

        If Preview1.PrintToPDF(sPDFFile) Then
            'Launch
            ShellExecute(0, vbNullString, sPDFFile, vbNullString, vbNullString, 1)

            ExportToPDF = True
        End If

    End Function
End Class

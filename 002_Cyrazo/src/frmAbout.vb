' Shows an about box that closes itself after five seconds or on any key press. On load it shows
' the version, then GetReseler looks for a reseller URL file and image beside the executable. If
' both are found, the label text and picture become the reseller's; otherwise the URL falls back
' to the label's design-time text. The ReselerURL set during load is what the label and picture
' clicks pass to OpenWeb.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmAbout
	Inherits System.Windows.Forms.Form
	Private ReselerURL As String
	Public DaysLeft As Integer
	Private c_DEFReseler As String


    ''' <summary>
    ''' Returns True only when reseler.url and reseler.bmp both exist; On Error Resume Next skips
    ''' any failing statement and keeps going.
    ''' </summary>
    Private Function GetReseler() As Boolean
        On Error Resume Next
        Dim FileName As String
        Dim TokenFrom As String
        Dim Fnum As Short
        Dim InBuff As String
        Dim TokenPos As Short


        TokenFrom = "URL="
        FileName = My.Application.Info.DirectoryPath & "\reseler.url"


        'us ovde sece DA radi samo ako imas url!!!
        If IsFile(FileName) Then
            Fnum = FreeFile
            FileOpen(Fnum, FileName, OpenMode.Input)
            ' The first line is discarded; only the second line is searched for the token.
            InBuff = LineInput(Fnum)
            InBuff = LineInput(Fnum)
            ' Uppercasing makes the match case-insensitive, and TokenPos = 1 requires the token at
            ' the line's start, so "url=  shop " yields "shop" after Trim.
            TokenPos = InStr(UCase(InBuff), TokenFrom)
            If TokenPos = 1 Then
                If Len(InBuff) > Len(TokenFrom) Then
                    ReselerURL = Trim(Strings.Right(InBuff, Len(InBuff) - Len(TokenFrom)))
                End If
            End If
            FileClose(Fnum)

            FileName = My.Application.Info.DirectoryPath & "\reseler.bmp"

            If IsFile(FileName) Then
                Picture1.Image = System.Drawing.Image.FromFile(FileName)
                Label5.Text = ReselerURL

                Label6.Text = "buy now from our reseler:"
                GetReseler = True
            End If
        End If

        ' Centres the picture horizontally in Frame1 and vertically in the space below Label6,
        ' whether or not a reseller image was loaded.
        Picture1.Left = ((Frame1.Width - Picture1.Width) / 2)
        Picture1.Top = (Label6.Top + Label6.Height) + ((Frame1.Height - (Label6.Top + Label6.Height) - Picture1.Height) / 2)

    End Function

    Private Sub frmAbout_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Timer1.Enabled = False
        eventArgs.Handled = True
        Me.Close()

    End Sub

    Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim TwipsPerPixelX As Double

        Timer1.Interval = 5000
        Timer1.Enabled = True
        Me.CenterToScreen()

        TwipsPerPixelX = VB6.TwipsPerPixelX / 15


        Label1.Text = "CYRAZO-Software.Cyrazo.dll v." & VB6.Format(My.Application.Info.Version.Major) & "." & VB6.Format(My.Application.Info.Version.Minor)
        ' Keeps the designer text as the fallback URL, used when GetReseler returns False.
        c_DEFReseler = Label5.Text

        If Not GetReseler() Then
            ReselerURL = c_DEFReseler
        End If


    End Sub

    Private Sub frmAbout_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub Label3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label3.Click
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        SendMail(Label3.Text, Nothing, Nothing, Nothing, Nothing)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Me.Close()
    End Sub

    Private Sub Label5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label5.Click
        ' Len of an empty or unset string is zero, so nothing is opened then.
        If Len(ReselerURL) Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            OpenWeb(ReselerURL)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
        Me.Close()
    End Sub

    Private Sub Picture1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture1.Click
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        OpenWeb(ReselerURL)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' Disabled before closing so the five-second tick acts only once.
        Timer1.Enabled = False
        Me.Close()
    End Sub
End Class

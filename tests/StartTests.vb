' The start as `mono App.exe` runs it (modMain.Main) for a new user, and the Opt files' checks.
Public Class StartTests
    ' A fresh application data folder (Mono takes it from XDG_CONFIG_HOME), as a new user has.
    Private Shared Function NewUserFolder() As String
        ' The "N" format gives the GUID as 32 hex digits with no hyphens, so each call gets a
        ' folder of its own and no test starts from another test's settings.
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), "StartTests-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", d)
        Return d
    End Function

    ''' <summary>
    ''' Runs body on a new STA thread, because Windows Forms controls need that apartment. Any
    ''' exception is caught there and thrown again on the test thread, so the test fails instead of
    ''' the worker thread dying unseen.
    ''' </summary>
    Private Shared Sub OnUiThread(ByVal body As Threading.ThreadStart)
        Dim err As Exception = Nothing
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              body()
                                          Catch e As Exception
                                              err = e
                                          End Try
                                      End Sub)
        ' A background thread cannot keep the test process alive if body hangs past the timeout
        ' below.
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ' Join(180000) waits at most 180 seconds and returns False on a timeout, which fails the
        ' assertion before err is read.
        Assert.True(t.Join(180000), "the start did not end")
        ' The caught exception is kept as the inner exception, so its stack trace still points
        ' into the start code.
        If err IsNot Nothing Then Throw New Exception("on the UI thread", err)
    End Sub

    <Fact>
    Public Sub StartShowsMainWindowWithOneDrawingBothRulersCommandLineAndPropertiesInDemoMode()
        ' drawings starts at -1, so if the callback never runs, the failure shows -1 rather than a
        ' count that looks real.
        Dim drawings As Integer = -1, canvases As Integer, rulers As Integer
        Dim commandLine, properties As Boolean
        RunApp(Sub(main, child)
                   drawings = main.MdiChildren.Length
                   For Each c As Control In child.Controls
                       ' Only visible controls are counted, so a canvas or ruler that exists but
                       ' is hidden does not meet the expected one canvas and two rulers.
                       If TypeOf c Is Cyrazo.cCyrazo AndAlso c.Visible Then canvases += 1
                       If TypeOf c Is MibeMex.cMibeMex AndAlso c.Visible Then rulers += 1
                   Next
                   commandLine = main.Prompt1.Visible
                   properties = main.pnlProperties.Visible AndAlso main.CyrazoProperties1.Visible
               End Sub)
        Assert.Equal(1, drawings)
        Assert.Equal(1, canvases)
        Assert.Equal(2, rulers)
        Assert.True(commandLine)
        Assert.True(properties)
        Assert.True(g_DemoMode)
    End Sub

    <Fact>
    Public Sub EmptyOptFolderReportsMissingFilesWithoutCrashing()
        Dim home As String = NewUserFolder()
        ' The path ends in a separator because the loaders below get file names added straight
        ' onto opt.
        Dim opt As String = IO.Path.Combine(home, "Opt") & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(opt)
        Dim loaded As New List(Of Boolean)
        OnUiThread(Sub()
                       ' The global is set before the canvas is built, so every loader below looks
                       ' in the empty folder.
                       g_sOptDir = opt
                       Using c As New Cyrazo.cCyrazo()
                           c.StartCyrazo("")
                           loaded.Add(c.LoadPalette(opt & "acad.pa"))
                           loaded.Add(c.LoadFonts(opt & "CyrazoFonts.fn"))
                           loaded.Add(c.LoadACADLineStyles(opt & "LineType.lt"))
                       End Using
                       Dim t As New cTranslator()
                       t.Initialize("ENG")
                       Assert.True(String.IsNullOrEmpty(t.GetText("DRAWING")))
                   End Sub)
        Assert.Equal({False, False, False}, loaded.ToArray())
        ' The folder is deleted with its contents, and the variable is cleared so later code does
        ' not look in a deleted folder.
        IO.Directory.Delete(home, True) : Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
    End Sub
End Class

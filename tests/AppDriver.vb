Imports System.Reflection

' Starts the program as `mono App.exe` does (modMain.Main) for a new user and drives it as a user
' would: lines typed into the command line, menu items clicked, modal windows answered. Shared by
' the tests that run jobs from the program's start; they run one after the other (the program
' keeps its state in globals and in the one set of open forms).
Friend Module AppDriver
    ' Modal windows closed while the program ran: type name, and "+drawing" where the dialog was
    ' handed the active drawing.
    Public ReadOnly Closed As New List(Of String)

    ' A test's own answer to a modal window: True when it answered it. Reset by each RunApp.
    Public Answer As Func(Of Form, Boolean)

    ' Mono's own list of the process's arguments, which Environment.GetCommandLineArgs and so
    ' Microsoft.VisualBasic.Command (modFunctions.GetCommandLine) read.
    Private Declare Function mono_runtime_set_main_args Lib "__Internal" (ByVal argc As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPArray, ArraySubType:=Runtime.InteropServices.UnmanagedType.LPStr)> ByVal argv() As String) As Integer

    ' Starts the program for a new user with args as its command line (not the test host's) and
    ' runs body once the main window shows its drawing. Every modal window that opens meanwhile
    ' (the demo nag screen, a command's dialog) goes to Answer first, else a question is answered
    ' No and any other window closed, and noted in Closed.
    Public Sub RunApp(ByVal body As Action(Of MDIFormMain, frmCyrazo), Optional ByVal answerWith As Func(Of Form, Boolean) = Nothing, Optional ByVal args As String = "")
        Dim home As String = IO.Path.Combine(IO.Path.GetTempPath(), "AppTests-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        Answer = answerWith
        Closed.Clear()
        ' Set as an earlier program in this test host closed (MDIFormMain); a new process starts without it.
        fProgramIsTerminating = False
        Dim argv() As String = Environment.GetCommandLineArgs()
        mono_runtime_set_main_args(If(args = "", 1, 2), {argv(0), args})
        Dim err As Exception = Nothing
        Dim ticked As Date = Now
        Dim t As New Threading.Thread(
            Sub()
                Dim main As MDIFormMain = Nothing
                Dim closer As New Timer With {.Interval = 300}
                AddHandler closer.Tick, Sub()
                                            ticked = Now
                                            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                                If f.Modal AndAlso f.Visible AndAlso Not TypeOf f Is MDIFormMain Then
                                                    ' Mono leaves a timer whose Tick threw stopped for good (and the
                                                    ' error's own window open): nothing may leave this one.
                                                    Try
                                                        If Answer IsNot Nothing AndAlso Answer(f) Then Continue For
                                                        Dim note As String = f.GetType().Name
                                                        Dim child As frmCyrazo = If(main Is Nothing, Nothing, TryCast(main.ActiveMdiChild, frmCyrazo))
                                                        If child IsNot Nothing AndAlso ((TypeOf f Is frmLayers AndAlso CType(f, frmLayers).m_Cyrazo Is child.cCyrazo1) OrElse
                                                            (TypeOf f Is FRMFind AndAlso CType(f, FRMFind).m_Cyrazo Is child.cCyrazo1)) Then note &= "+drawing"
                                                        Closed.Add(note)
                                                        Dim no As Button = FindButton(f, "No")
                                                        If no IsNot Nothing Then no.PerformClick() Else f.Close()
                                                    Catch e As Exception
                                                        If err Is Nothing Then err = e
                                                    End Try
                                                End If
                                            Next
                                        End Sub
                Dim driver As New Timer With {.Interval = 500}
                AddHandler driver.Tick, Sub()
                                            For Each f As Form In Application.OpenForms
                                                If TypeOf f Is MDIFormMain AndAlso f.Visible Then main = f
                                            Next
                                            If main Is Nothing OrElse TypeOf main.ActiveMdiChild IsNot frmCyrazo Then Exit Sub
                                            driver.Stop()
                                            Try
                                                Settle(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1)
                                                Closed.Clear()
                                                body(main, main.ActiveMdiChild)
                                            Catch e As Exception
                                                err = e
                                            End Try
                                            main.Close()
                                        End Sub
                closer.Start() : driver.Start()
                Try
                    modMain.Main()
                Catch e As Exception
                    If err Is Nothing Then err = e
                End Try
                closer.Stop()
            End Sub)
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ' The program ends when its main window has closed: it is waited for while its message loop
        ' still runs (the closer ticks), however slow a busy machine makes it, up to half an hour.
        Dim started As Date = Now
        Do Until t.Join(1000)
            Assert.True(Now < ticked.AddMinutes(3) AndAlso Now < started.AddMinutes(30), "the program did not end")
        Loop
        ' What the run left is finalized before the next start, as the end of its process would.
        GC.Collect() : GC.WaitForPendingFinalizers()
        mono_runtime_set_main_args(argv.Length, argv)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
        IO.Directory.Delete(home, True)
        Answer = Nothing
        If err IsNot Nothing Then Throw New Exception("on the UI thread", err)
    End Sub

    ' The button of the window (or of its panels) whose text, less "&", is sText.
    Public Function FindButton(ByVal f As Control, ByVal sText As String) As Button
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso Replace(c.Text, "&", "") = sText Then Return c
            Dim b As Button = FindButton(c, sText)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ' Lets the engine's timer report the repaints the drawing has pending (cCyrazo.SetEvents), as
    ' it has before a user types: one reported after a command begins ends that command.
    Public Sub Settle(ByVal c As Cyrazo.cCyrazo)
        Dim d As Cyrazo.cCyrazoDim = GetType(Cyrazo.cCyrazo).GetField("oDimC", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c)
        Pump(2000, Function() Not d.fDrawingRepainted)
    End Sub

    ' Answers a file dialog with the file's path, as a user types it and presses Open or Save;
    ' False for any other window.
    Public Function GiveFile(ByVal f As Form, ByVal sFile As String) As Boolean
        Dim ok As Button = If(FindButton(f, "Open"), FindButton(f, "Save"))
        If ok Is Nothing Then Return False
        Dim pending As New Queue(Of Control)(f.Controls.Cast(Of Control))
        While pending.Count > 0
            Dim c As Control = pending.Dequeue()
            If TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then c.Text = sFile : Exit While
            For Each k As Control In c.Controls : pending.Enqueue(k) : Next
        End While
        ok.PerformClick()
        Return True
    End Function

    ' Types the line into the command line key by key, as the window hands the control keys
    ' (WM_CHAR), then Enter; then lets the program run until it is idle again.
    Public Sub TypeLine(ByVal main As MDIFormMain, ByVal sLine As String)
        Dim wndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each c As Char In sLine & vbCr
            wndProc.Invoke(main.Prompt1, New Object() {Message.Create(main.Prompt1.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
        Next
        Pump(500)
    End Sub

    ' The line from 0,0 to sEnd typed at the command line, ended with an empty line.
    Public Sub TypedLine(ByVal main As MDIFormMain, Optional ByVal sEnd As String = "20,10")
        For Each sLine As String In {"LINE", "0,0", sEnd, ""}
            TypeLine(main, sLine)
        Next
    End Sub

    ' Clicks the menu item of the command.
    Public Sub ClickMenu(ByVal main As MDIFormMain, ByVal sCommand As String)
        For Each top As ToolStripMenuItem In main.MenuStrip1.Items
            For Each item As ToolStripItem In top.DropDownItems
                If CStr(item.Tag) = sCommand Then item.PerformClick() : Pump(500) : Exit Sub
            Next
        Next
        Throw New Exception("no menu item " & sCommand)
    End Sub

    ' Lets the program run for ms milliseconds, or until cond holds where one is given.
    Public Function Pump(ByVal ms As Integer, Optional ByVal cond As Func(Of Boolean) = Nothing) As Boolean
        Dim until As Date = Now.AddMilliseconds(ms)
        Do While Now < until
            If cond IsNot Nothing AndAlso cond() Then Return True
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return cond Is Nothing OrElse cond()
    End Function

    ' The drawing's items: type, the data GetProperties gives and handle of each.
    Public Function Items(ByVal c As Cyrazo.cCyrazo) As List(Of Tuple(Of Cyrazo.CyrazoItemType, Object, Integer))
        Dim h() As Integer = Nothing, t() As Cyrazo.CyrazoItemType = Nothing
        Dim p() As Object = Nothing, d() As Object = Nothing
        Dim r As New List(Of Tuple(Of Cyrazo.CyrazoItemType, Object, Integer))
        Dim n As Integer = c.GetAllHandlesArr(h)
        If n > 0 AndAlso c.GetProperties(h, t, p, d) Then
            For i As Integer = 1 To n
                r.Add(Tuple.Create(t(i), d(i), h(i)))
            Next
        End If
        Return r
    End Function
End Module

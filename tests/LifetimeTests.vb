Imports System.Drawing
Imports System.Reflection
Imports System.Reflection.Emit

' The program stays alive through the jobs that take a device context from a Graphics (GetHdc):
' each gives it back before the Graphics goes, so no finalizer ends the program.
<Collection("Engine globals")>
Public Class LifetimeTests
    ' Runs the named Shared Sub of this class as the Main of a process of its own, so that the end
    ' of the process finalizes every object the run left (the test host's config sets
    ' legacyUnhandledExceptionPolicy, under which Mono drops a finalizer's exception unseen), and
    ' gives what it wrote; the process must end normally.
    Private Shared Function RunAlone(ByVal sSub As String) As String
        Dim sDir As String = IO.Path.GetDirectoryName(GetType(LifetimeTests).Assembly.Location)
        Dim ab As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName(sSub), AssemblyBuilderAccess.Save, sDir)
        Dim tb As TypeBuilder = ab.DefineDynamicModule(sSub, sSub & ".exe").DefineType(sSub)
        Dim mb As MethodBuilder = tb.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static)
        mb.GetILGenerator().Emit(OpCodes.Call, GetType(LifetimeTests).GetMethod(sSub))
        mb.GetILGenerator().Emit(OpCodes.Ret)
        tb.CreateType()
        ab.SetEntryPoint(mb)
        ab.Save(sSub & ".exe")
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", sSub & ".exe") With {
            .WorkingDirectory = sDir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim sErr As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
        RunAlone = p.StandardOutput.ReadToEnd()
        Assert.True(p.WaitForExit(180000), "the program did not end")
        Assert.True(p.ExitCode = 0, sErr.Result)
    End Function

    ' Exit of a drawing with a line, the save question answered No.
    Public Shared Sub ExitRun()
        Dim n As Integer
        RunApp(Sub(main, child)
                   TypedLine(main)
                   n = Items(child.cCyrazo1).Count
                   ClickMenu(main, "EXIT")
               End Sub)
        GC.Collect() : GC.WaitForPendingFinalizers()
        Console.WriteLine("run: " & n & ":" & String.Join(",", Closed))
    End Sub

    <Fact>
    Public Sub ExitOfAChangedDrawingAnsweredNoEndsMainAndItsFinalizers()
        Assert.Contains("run: 1:MessageBoxForm" & vbLf, RunAlone("ExitRun"))
    End Sub

    ' File > Print Preview of a drawing with a line: the preview form's pages and page label.
    Public Shared Sub PreviewRun()
        Dim sPage As String = Nothing
        RunApp(Sub(main, child)
                   TypedLine(main)
                   ClickMenu(main, "PRINT_PREVIEW")
               End Sub,
               Function(f)
                   If TypeOf f Is frmPrintPreview Then
                       With CType(f, frmPrintPreview)
                           sPage = .Preview1.MaxPage & ":" & .Label1.Text
                       End With
                   End If
                   Return False
               End Function)
        GC.Collect() : GC.WaitForPendingFinalizers()
        Console.WriteLine("page: " & sPage)
    End Sub

    <Fact>
    Public Sub PrintPreviewShowsThePageOfADrawingWithALine()
        Assert.Contains("page: 1:Page 1 of 1" & vbLf, RunAlone("PreviewRun"))
    End Sub

    ' A new drawing made and closed (which clears the work folders no drawing holds), then a line
    ' in the first drawing and Exit answered No: the first drawing's work folders stay while it is open.
    Public Shared Sub SecondDrawingRun()
        Dim sRun As String = Nothing
        RunApp(Sub(main, child)
                   Dim sDirs() As String = Cyrazo.prgGlobals.oDim.Where(Function(d) d IsNot Nothing AndAlso d.sWorkDir <> "").Select(Function(d) d.sWorkDir.TrimEnd("\"c)).ToArray()
                   TypeLine(main, "NEW")
                   main.ActiveMdiChild.Close()
                   Pump(500, Function() main.MdiChildren.Length = 1)
                   TypedLine(main)
                   sRun = Items(child.cCyrazo1).Count & ":" & (sDirs.Length > 0 AndAlso sDirs.All(AddressOf IO.Directory.Exists))
                   ClickMenu(main, "EXIT")
               End Sub)
        GC.Collect() : GC.WaitForPendingFinalizers()
        Console.WriteLine("run: " & sRun)
    End Sub

    <Fact>
    Public Sub ClosingASecondDrawingKeepsTheFirstsWorkFoldersAndExitEndsMain()
        Assert.Contains("run: 1:True" & vbLf, RunAlone("SecondDrawingRun"))
    End Sub

    ' File > Import of a PNG, a BMP and the two PCX pictures (8-bit with its palette, 24-bit), a
    ' line, File > Save As: each picture is an item, and the saved drawing, opened, holds them all.
    Public Shared Sub PicturesRun()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "Lifetime-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim sFiles() As String = {"p.png", "p.bmp", "p.PCX", "p24.PCX", "p.AVX"}.Select(Function(s) IO.Path.Combine(sDir, s)).ToArray()
        Using b As New Drawing.Bitmap(40, 30, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White) : g.DrawLine(Pens.Black, 0, 0, 39, 29)
            End Using
            b.Save(sFiles(0), Imaging.ImageFormat.Png)
            b.Save(sFiles(1), Imaging.ImageFormat.Bmp)
        End Using
        ImportExportTests.WritePcx(sFiles(2), 1) : ImportExportTests.WritePcx(sFiles(3), 3)
        Dim counts As New List(Of Integer), sOpened As String = Nothing
        RunApp(Sub(main, child)
                   For Each sFile As String In sFiles
                       Answer = Function(f) GiveFile(f, sFile)
                       If sFile.EndsWith(".AVX") Then TypedLine(main) : ClickMenu(main, "SAVE_AS") Else ClickMenu(main, "IMPORT")
                       counts.Add(Items(child.cCyrazo1).Count)
                   Next
                   TypeLine(main, "NEW") : TypeLine(main, "OPEN")
                   sOpened = String.Join(",", Items(CType(main.ActiveMdiChild, frmCyrazo).cCyrazo1).Select(Function(x) x.Item1))
               End Sub)
        IO.Directory.Delete(sDir, True)
        Console.WriteLine("run: " & String.Join(",", counts) & ":" & sOpened)
    End Sub

    <Fact>
    Public Sub PicturesImportAsItemsOfTheDrawingAndAreSavedWithIt()
        Assert.Contains("run: 1,2,3,4,5:Shape_i,Shape_i,Shape_i,Shape_i,itmLine" & vbLf, RunAlone("PicturesRun"))
    End Sub
End Class

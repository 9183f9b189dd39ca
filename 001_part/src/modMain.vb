Imports System.IO
Imports System.Management 'To check if Windows Update KB960362 has been installed
Imports Microsoft.Win32

Module modMain
    Private Const D_ProductName As String = "Cyrazo-CAD"
    '----------------------------------------------------------------------------------
    '------------ INIT PRODUCT ID---------------
    '----------------------------------------------------------------------------------
    Sub InitProgramID()

        '-------------------------------------------
        'Mandatory values for initilizing product licenseing
        '-------------------------------------------
        g_RegAppName = ""
        g_SN_Seed_No = 5L  'Application page 5 as SEED for self encryption
        '-----------------
        g_AssemblyName = "CYRAZO-CAD.exe"
        g_U = SHA512String(GetPCInfoKey)
        g_ProductName = "CYRAZO-CAD R2"
        g_Manufacturer = "CYRAZO-Software"
        g_Secret = "YOUR_SECRET_HERE"
    End Sub
    '----------------------------------------------------------------------------------
    '----------Rev 08252010-----------
    '----------------------------------------------------------------------------------
    <STAThread()> _
    Public Sub Main()
        Dim cIni As cIni

        Try
            ' Visual styles must be enabled before any form is created.
            System.Windows.Forms.Application.EnableVisualStyles()
            System.Windows.Forms.Application.DoEvents()


            'Rev 08252010
            Call InitProgramID()
            '---------------------------------------------------------
            Dim prgPath As String = System.Environment.GetFolderPath _
                    (System.Environment.SpecialFolder.ApplicationData)
            prgPath = NormalizePath(prgPath)
            Dim prg As String = g_ProductName
            Dim Manufacturer As String = g_Manufacturer
            Dim SysDir As String = prgPath & Manufacturer
            'create Manufacturer directory
            If Not IsDirectory(SysDir) Then MakeDirectory(NormalizePath(SysDir))
            'create SysDir\CAD directory
            SysDir = prgPath & Manufacturer & "\" & prg
            If Not IsDirectory(SysDir) Then MakeDirectory(NormalizePath(SysDir))
            g_AppDataPath = NormalizePath(SysDir)


            '-----setting path and file in the user local AppData for Config INI file------
            g_ValidationFile = g_AppDataPath & "license.inf"
            '---------------------------------------------------------------------
            'can not write in the APP folder when it is located in the PROGRAM files
            'So we use the folder \Documents and Settings\User\Application Data
            '\CYRAZO\CAD
            'assembly name is  CAD.INI for cyrazo CAD
            '---------------------------------------------------------------------
            g_sIniFilePath = NormalizePath(g_AppDataPath) & My.Application.Info.AssemblyName & ".ini"
            '-----------Copy an install version of INI file with the preset values for cyrazo cad----------
            Dim dir As String = GetTempDir()
            Dim oldfile As String = NormalizePath(dir) & My.Application.Info.AssemblyName & ".ini"
            '---------
            Dim cdDir As String = NormalizePath(g_AppDataPath) & "Opt"
            ' Or evaluates both sides. An installer INI in the temp folder forces the Opt folder
            ' to be copied again, overwriting files already there.
            If Not IsDirectory(cdDir) Or IsFile(oldfile) Then
                cdDir = NormalizePath(SysDir) & "Opt" 'create the Opt directory
                MakeDirectory(cdDir)
                My.Computer.FileSystem.CopyDirectory(App_Path() & "Opt", NormalizePath(g_AppDataPath) & "Opt", True)
            End If
            ' The installer INI is used once. With no user INI it becomes the user INI. Otherwise
            ' only its serial number and language are merged in. Either way it is deleted.
            If IsFile(oldfile) Then
                If Not IsFile(g_sIniFilePath) Then
                    FileCopy(oldfile, g_sIniFilePath)
                Else
                    Dim sn As String
                    Dim Lang As String

                    cIni = New cIni
                    cIni.IniRegister(oldfile, "", 0)

                    cIni.SetSection("Main")
                    sn = cIni.GetString("SerialNumber", "")
                    Lang = cIni.GetString("Language", "")

                    cIni.IniRegister(g_sIniFilePath, "", 0)
                    cIni.SetSection("Main")
                    ' An empty serial number in the installer copy keeps the one already stored.
                    If sn <> "" Then
                        cIni.PutString("SerialNumber", sn)
                    End If
                    ' Language is always written, so an empty value here clears the user's
                    ' language and InitTranslation falls back to the default translation.
                    cIni.PutString("Language", Lang)

                    ' Changes are held in the cache until this flush writes them to the user INI.
                    cIni.IniFlushCache()
                End If
                DeleteFile(oldfile)
            End If

            g_sOptDir = NormalizePath(g_AppDataPath) & "Opt\"
            '------------
            g_sPaletteFile = g_sOptDir & "acad.pa"
            g_sFontsFile = g_sOptDir & "CyrazoFonts.fn"
            g_sLineStyles = g_sOptDir & "LineType.lt"
            g_sCyrazoCommandFile = g_sOptDir & "Commands.txt"
            g_sCyrazoOptionsFile = g_sOptDir & "Options.ini"
            g_sCyrazoXMLOptions = g_sOptDir & "CyrazoOptions.xml"
            g_sfileXMLPath = g_sOptDir & "RibbonMarkup.xml"
            'Init module g_oTranslator
            InitTranslation()
            'Init font
            pInitFont()
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '+++++++++++++++++++++++++++ KEY PROCESSING SECTION ++++++++++++++++++++++
            'Validate authentication key here
            '++++++++++++++ New Key security nstruction set ++++++++++++++++++++++
            g_DemoMode = Not NotDEMOMode()

            ' The student edition is checked only for a serial number that passed the demo test.
            If Not g_DemoMode Then g_StudentEdition = IsStudentEdition(g_SerialNumber)
            '++++++++ End new key security ++++++++++++++++++++++++

            If Not g_DemoMode Then
                Dim dataDir As String
                dataDir = System.Windows.Forms.Application.StartupPath
                ' The validation file and activation are checked only when neither g_ErgoApps nor
                ' g_CNCApps is set; those keep the result of NotDEMOMode.
                If Not g_ErgoApps And Not g_CNCApps Then
                    ' Check validation file is correct (MAC ID is OK)
                    '----- Rev 071115 -----
                    '----- using serial number directly from the code -----
                    If Not IntegerToBoolean(CheckValidationFile(dataDir, g_SerialNumber, g_ValidationFile)) Then
                        'May be serial number is OK but activation is needed
                        g_DemoMode = Not IntegerToBoolean(ActivateSN(g_SerialNumber))
                    End If
                End If
            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim sArg As Object = Nothing
            Dim res As Object = GetCommandLine(sArg)
            ' UBound 0 means no argument follows the program name, so g_FileToOpen keeps its prior
            ' value. Otherwise element 1 is the first argument.
            If UBound(res) <> 0 Then
                g_FileToOpen = res(1)
                ' "<<RUN>>" skips the hand-off to a running copy and starts a separate copy with
                ' no file to open.
                If g_FileToOpen = "<<RUN>>" Then g_FileToOpen = "" : GoTo _AddFile
                ' A path that is not an existing file is cleared, and CallPrevInstance then sends
                ' "<<NEW>>" instead.
                If Not IsFile(g_FileToOpen) Then g_FileToOpen = ""
            End If
            ' CallPrevInstance counts this process too, so True means another copy already runs.
            ' It has then been handed the file, and End stops this copy before any splash or main
            ' window appears.
            If CallPrevInstance(g_FileToOpen) Then End
_AddFile:
            'frmSplash Visulaisation
            Dim frmSplash As System.Windows.Forms.Form
            ' The student splash wins over the trial splash. The trial splash needs demo mode with
            ' neither g_ErgoApps nor g_CNCApps set.
            If g_StudentEdition Then
                frmSplash = New frmSplashStudentEdition
            Else
                If g_DemoMode And Not g_ErgoApps And Not g_CNCApps Then '----------- Rev +++++++++++++
                    frmSplash = New frmSplashTrialEdition
                Else
                    frmSplash = New frmSplash
                End If
            End If
            frmSplash.Show()
            ' The wait loop below pumps no messages, so the splash is painted now or not until the
            ' main window runs. Under X the window is mapped only once its events are handled.
            System.Windows.Forms.Application.DoEvents()
            frmSplash.Refresh()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' A stopwatch measures elapsed time; the loop busy-waits about 3 seconds with the splash
            ' shown.
            Dim StartTime As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
            Do While StartTime.ElapsedMilliseconds < 3000
            Loop
            '--░----------------------------------------------------------------------
            '--░------------- INIT GLOBAL ENVIRONEMENT                   -------------
            '--░----------------------------------------------------------------------
            g_OS = Trim(Str(osDescription.Windows7_WinServer2008R2))

            ' The splash is closed and disposed only while still visible.
            If frmSplash.Visible Then
                frmSplash.Close()
                frmSplash.Dispose()
            End If
            ' Call main window and open drawing if necessary.
            Try
                MDIFormMain.ShowDialog()
            Finally
                ' A window shown modally is only hidden when it closes (or an error ends its run):
                ' disposing it disposes its drawings, which give back the device contexts they keep.
                MDIFormMain.Dispose()
            End Try
        Catch ex As Exception
            ' Any exception during startup ends in this message and Main returns without a main
            ' window.
            MsgBox("Error..." & Err.Description)
        End Try
    End Sub

    Public Enum osDescription As Integer
        Win3_1 = 1
        Win95 = 2
        Win98 = 3
        WinME = 4
        NT3_51 = 5
        NT_4 = 6
        Win2000 = 7
        WinXP = 8
        Win2003 = 9
        Vista_WinServer2008 = 10
        Vista_WinServer2008_SP2 = 11 'Rev 4797
        Vista_WinServer2008_SP2_PlatformUpdate = 12
        Windows7_WinServer2008R2 = 13
        WinCE = 14
        Unknown = 20
    End Enum

    ''' <summary>
    ''' The enum value is returned as text, e.g. "8" for WinXP. Versions 5.x and 6.x with an
    ''' unlisted minor number, and unlisted platforms, return Nothing.
    ''' </summary>
    Private Function GetOSVersion() As String
        ' Provides the following information about the version of the operating system:
        ' Major– The major version number
        ' Minor– The minor version number
        ' Build– The build number
        ' MajorRevision– The major_revision number
        ' MinorRevision– The minor_revision number
        ' Platform– ID the version number that indicates the platform upon which an assembly runs. One of the PlatformID values.
        ' ServicePack– A string of version xx, where xx indicates the service pack installed on a Windows 9x operating system. This value is an empty string for the Windows Me or earlier operating systems and for a typical Windows NT installation. Windows NT provides service pack information as text.
        ' VersionString– A concatenated string representation of the platform identifier, version, and service pack that are installed on the operating system.
        Dim VersionString As String
        Select Case System.Environment.OSVersion.Platform
            Case PlatformID.Win32S 'Windows 3.1
                VersionString = osDescription.Win3_1
            Case PlatformID.Win32Windows
                Select Case System.Environment.OSVersion.Version.Minor
                    Case 0
                        VersionString = osDescription.Win95
                    Case 10
                        VersionString = osDescription.Win98
                    Case 90
                        VersionString = osDescription.WinME
                    Case Else
                        VersionString = osDescription.Unknown
                End Select
            Case PlatformID.Win32NT
                Select Case System.Environment.OSVersion.Version.Major
                    Case 3
                        VersionString = osDescription.NT3_51
                    Case 4
                        VersionString = osDescription.NT_4
                    Case 5
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                VersionString = osDescription.Win2000
                            Case 1
                                VersionString = osDescription.WinXP
                            Case 2
                                VersionString = osDescription.Win2003
                            Case Else
                        End Select
                    Case 6
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                If System.Environment.OSVersion.ServicePack = "Service Pack 2" Then
                                    'Now we should check if the PlatformUpdate is installed.
                                    Dim TestUpdate As Microsoft.Win32.RegistryKey =
                                       Registry.LocalMachine.OpenSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2", True)
                                    Dim bCheckPlatformUpdate As Boolean
                                    ' The key is opened writable because the check result is
                                    ' stored in it. This needs write access to HKLM.
                                    If TestUpdate Is Nothing Then
                                        TestUpdate = Registry.LocalMachine.CreateSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2")
                                        bCheckPlatformUpdate = True
                                    Else
                                        ' GetValue gives Nothing for a missing value, and Nothing
                                        ' = 0 is True, so a missing value also triggers the check.
                                        ' 1 means the update was found, 2 means it was not.
                                        If TestUpdate.GetValue("WinVistaPUChecked") = 0 Then ' If it not yet checked, perform a check
                                            bCheckPlatformUpdate = True
                                        ElseIf TestUpdate.GetValue("WinVistaPUChecked") = 1 Then
                                            VersionString = osDescription.Vista_WinServer2008_SP2_PlatformUpdate
                                        ElseIf TestUpdate.GetValue("WinVistaPUChecked") = 2 Then
                                            VersionString = osDescription.Vista_WinServer2008_SP2
                                        End If
                                    End If
                                    If bCheckPlatformUpdate Then
                                        Dim PlatformUpdate As System.Management.ManagementObjectSearcher
                                        PlatformUpdate = New  _
                                           System.Management.ManagementObjectSearcher(
                                           New System.Management.ObjectQuery(
                                           "select * from Win32_QuickFixEngineering where HotFixID = 'KB960362'"
                                           ))
                                        PlatformUpdate.Options.UseAmendedQualifiers = True
                                        Dim t As System.Management.ManagementObjectCollection
                                        t = PlatformUpdate.Get()
                                        ' Any matching hotfix row counts as installed; the result
                                        ' is cached so WMI is queried only once.
                                        If 0 < t.Count Then
                                            TestUpdate.SetValue("WinVistaPUChecked", 1, RegistryValueKind.String)
                                            VersionString = osDescription.Vista_WinServer2008_SP2_PlatformUpdate
                                        Else
                                            TestUpdate.SetValue("WinVistaPUChecked", 2, RegistryValueKind.String)
                                            VersionString = osDescription.Vista_WinServer2008_SP2
                                        End If
                                    End If
                                ElseIf System.Environment.OSVersion.ServicePack <> "" And
                                                                    System.Environment.OSVersion.ServicePack <> "Service Pack 1" Then
                                    'This tests for D2D by major version greater than 6 and minor version 0 when this sp info is published.
                                    VersionString = osDescription.Vista_WinServer2008_SP2_PlatformUpdate
                                Else
                                    VersionString = osDescription.Vista_WinServer2008
                                End If
                            ' Every 6.x with minor 1 or higher is grouped as Windows 7.
                            Case Is >= 1 'This tests for Windows 7 osDescription.Windows7_WinServer2008R2
                                VersionString = osDescription.Windows7_WinServer2008R2
                            Case Else
                        End Select

                    Case Else
                        VersionString = osDescription.Unknown
                End Select
            Case PlatformID.WinCE
                VersionString = osDescription.WinCE
        End Select
        Return VersionString
    End Function

    Function CallPrevInstance(ByVal mycommand As String) As Boolean
        Dim instances As Integer
        Dim Name, MID As String
        ' An empty command becomes "<<NEW>>" so the running copy receives a non-empty string.
        If mycommand = "" Then
            mycommand = "<<NEW>>"
        End If
        Name = Process.GetCurrentProcess.MainModule.ModuleName
        MID = System.IO.Path.GetFileNameWithoutExtension(Name)
        ' Processes are matched by module name without extension, so copies started from other
        ' folders are counted too.
        instances = Diagnostics.Process.GetProcessesByName(MID).Length
        If instances > 1 Then
            LoadinPrevInst(mycommand)
            CallPrevInstance = True
        End If
    End Function

    Private Sub LoadinPrevInst(ByRef mfile As String)
        Dim sActiveWindow As String
        Dim MyHwnd As Integer
        Dim MyKey As Microsoft.Win32.RegistryKey
        MyKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2")
        ' The running copy's window handle is read as text from HKLM and turned into a number by
        ' Val.
        sActiveWindow = MyKey.GetValue("ActiveWindow")
        MyKey.Close()
        MyHwnd = Val(sActiveWindow)
        ' The file path or "<<NEW>>" travels as the message's string argument.
        SendMessage(MyHwnd, WM_SETTEXT, 0, mfile)
    End Sub

    Sub InitTranslation()
        Dim languageValue As String
        g_bDefaultTranslation = True
        languageValue = GetIniValue("Main", "Language")
        ' Language is compared and stored upper-case; an empty value keeps the default
        ' translation.
        languageValue = UCase(languageValue)
        If languageValue <> "" Then g_bDefaultTranslation = False

        g_Language = UCase(languageValue)
        g_oTranslator = New cTranslator
        g_oTranslator.Initialize(languageValue)

    End Sub
    Private Sub pInitFont()
        Dim FontName As String
        FontName = GetIniValue("Main", "Font")
        ' An empty or missing Font entry falls back to Tahoma.
        If FontName = "" Then FontName = "Tahoma"
        g_Font = FontName
    End Sub
    Function pEnterSN() As Boolean

        Dim enterKeyForm = New FrmEnterKey

        ' BeforeLoadForm and AfterLoadForm bracket the modal key dialog.
        BeforeLoadForm()
        enterKeyForm.ShowDialog()
        AfterLoadForm()
        enterKeyForm.Dispose()

    End Function

End Module

' Holds the program-wide option values as strings, along with the helpers that set their defaults,
' load them and save them, plus the recent-files list, paper sizes, menu command names and a few
' system paths. InitOptionsData gives every option global a default. ReadOptionsData calls it
' first, then overwrites each value from the options INI file through cIni, and calls
' WriteOptionsData to create that file from the defaults when it is missing. The recent-files list
' is an array whose slots 1 to 9 are used: GetRecentFiles loads it from the LocalMachine registry,
' AddToFilesHistory moves a newly opened file to slot 1, and SaveRecentFiles packs the names and
' writes them back as File1 to File9. GetIniValue is a separate line-by-line reader for the file
' named by g_sIniFilePath and does not use cIni.
#Region "Imports"

Imports System.IO
Imports System.Drawing.Imaging
Imports Microsoft.Win32         ' Registry care
Imports Microsoft.VisualBasic.Compatibility
Imports Cyrazo

#End Region

'======================================================
Module modCode

    '================================
    '   General CYRAZO-CAD functions
    '================================

#Region "Constants"
    ''' <summary>
    ''' Conversion factor used for imperial sizes, e.g. 8.5 in × 25.4 = 215.9 mm, which is the
    ''' Letter width in GetCyrazoPaperSize.
    ''' </summary>
    Public Const MMPerInch As Single = 25.4
#End Region

    ''' <summary>
    ''' Option globals keep their values as text so they pass unchanged to and from the INI file:
    ''' flags are "1" or "0", colors are decimal OLE color numbers, and numbers are decimal strings,
    ''' as SaveTime is checked through Val in ReadOptionsData.
    ''' </summary>
    Public g_DisplayScrollBars As String
    Public g_DisplayRulers As String
    Public g_DisplayStatusBar As String
    Public g_DisplayCommandLine As String
    Public g_DisplayObjectToolbox As String
    Public g_DisplayProperties As String
    Public g_DisplayIconToolbar As String
    Public g_PicturesAllwaysAtBottom As String
    Public g_DisplayAxes As String
    Public g_DisplayPaper As String
    Public g_CYRAZOBackColor As String
    Public g_RulerBackColor As String
    Public g_RulerForeColor As String
    Public g_PromptBackColor As String
    Public g_PromptForeColor As String
    Public g_BMPBackColor As String
    Public g_AutomaticSave As String
    Public g_SaveTime As String
    Public g_AutomaticSaveDir As String
    Public g_BlocksDir As String
    Public g_AVXDir As String
    Public g_ExportPicturePixWidth As String
    Public g_ExportPicturePixHeight As String
    Public g_AutoOsnapStatus As String
    Public g_AutoOsnapOn As String
    Public g_Associate As String
    Public g_GridLines As String
    Public g_DrawingLanguage As String
    ''' <summary>
    ''' These five fields are not set by InitOptionsData, ReadOptionsData or WriteOptionsData, so
    ''' they keep whatever other code assigns and are not saved with the options.
    ''' </summary>
    Public g_ErgoApps As Boolean
    Public g_CNCApps As Boolean
    Public g_SerialNumber As String
    Public g_StudentEdition As Boolean
    Public g_DemoMode As Boolean
    ''' <summary>
    ''' Pixel widths are stored as decimal strings such as "0.2"; the two Display/Print fields after
    ''' them default to "0" and are saved in the same Display section.
    ''' </summary>
    Public g_ScreenPixelWidth As String
    Public g_PrinterPixelWidth As String
    Public g_DisplayScreenPixelWidth As String
    Public g_PrintPrinterPixelWidth As String

    Private Const CSIDL_PERSONAL As Integer = 5
    Private Const MAX_PATH As Short = 260
    Private Const SHGFP_TYPE_CURRENT As Integer = 0

    ' ContextMenu images Path, with the system's separator: Image.FromFile takes no "\" on Unix.
    Public g_ContextMenuImagePath As String = IO.Path.Combine(Application.StartupPath, "Opt", "Images") & IO.Path.DirectorySeparatorChar

    '====================================================================
    'GetSystemDir()
    'Παίρνει το κατάλογο του συστήματος
    '
    'Επιστρέφει:
    'Successful: Windows' system directory
    '====================================================================

    '-----------------------------------------------------------------------
    'GetSystemDirectory
    'Παίρνει το κατάλογο του συστήματος
    '
    'Επιστρέφει:
    'Successful: Windows' system directory
    '-----------------------------------------------------------------------
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function SHGetFolderPath Lib "shfolder.dll" Alias "SHGetFolderPathA" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByVal hToken As Integer, ByVal dwReserved As Integer, ByVal lpszPath As String) As Integer
    '-----------------------------------------------------------------------
    Public Function GetSystemDir() As String

        ' The result comes from the buffer, not from the count: a 256-character buffer of spaces
        ' is passed ByVal, the Ansi API writes the directory followed by a null character into it,
        ' and TrimNull cuts the text at that null. Cnt receives the API's return value and is not
        ' used further.
        Dim Cnt As Integer
        Dim sTmp As String
        Dim Namlen As Integer

        '  make a buffer
        sTmp = Space$(256)

        '  get stored Length
        Namlen = Len(sTmp)

        '  return windows system dir
        Cnt = GetSystemDirectory(sTmp, Namlen)

        '  trim the buffer
        GetSystemDir = TrimNull(sTmp)
    End Function
    '-----------------------------------------------------------------------

    '-----------------------------------------------------------------------
    ' TrimNull
    ' Trim null-terminated character arrays returned from system calls.
    '-----------------------------------------------------------------------
    Private Function TrimNull(ByRef Item As String)

        Dim pos As Short

        ' InStr gives the 1-based position of the first null character, or 0 when there is none.
        ' For example "C:\Dir" followed by a null at position 7 gives Left(Item, 6), which is
        ' "C:\Dir".
        pos = InStr(Item, Chr(0))

        ' A nonzero pos counts as True, so only a string with no null at all is returned
        ' unchanged, trailing spaces included.
        If pos Then
            TrimNull = Left(Item, pos - 1)
        Else
            TrimNull = Item
        End If

    End Function
    '-----------------------------------------------------------------------


    '=============================================================================================
    'AddToFilesHistory
    'Συμπληρώνει με την σειρά το αρχείο που ανοίχτηκε σε μία λίστα 10 στοιχείων αρχείο 
    '
    'sFile
    'Ο δρόμος του αρχείου
    '
    'RecentFiles
    'Μία λίστα του αρχείων είτε από κάποιο αρχείο είτε από τη registry
    '=============================================================================================
    Public Sub AddToFilesHistory(ByRef sFile As String, ByRef RecentFiles() As String)
        'Επαληθευση ύπαρξης αρχείου
        If Not IsFile(sFile) Then
            ' A path that IsFile rejects leaves the list untouched, so a file that fails this
            ' check does not enter the history.
            Exit Sub
        End If

        'ΔΙΑΓΡΑΦΗ ΤΟΥ ΙΔΙΟΥ ΟΝΟΜΑΤΟΣ
        Dim X As Integer
        Dim N As Integer
        Dim i As Integer

        ' N is the last slot. Slots 1 to 9 hold the history and slot 0 is not used, so the array
        ' must have an upper bound of at least 9.
        N = 9
        For X = 1 To N
            If UCase(RecentFiles(X)) = UCase(sFile) Then
                For i = X To N - 1
                    Call Swap(RecentFiles(i), RecentFiles(i + 1))
                Next i
            End If
        Next X

        'ΜΕΤΑΚΙΝΗΣΗ ΟΛΩΝ
        For X = N To 2 Step -1
            Call Swap(RecentFiles(X), RecentFiles(X - 1))
        Next X

        'ΡΙΞΕ ΠΡΩΤΟ
        RecentFiles(1) = sFile

    End Sub
    '=============================================================================================

    '=============================================================================================
    'SaveRecentFiles()
    'Αποθηκεύει σε registry τα αρχεια που ανοίχτηκαν τελευταία
    '
    'Επιστρέφει:
    '=============================================================================================
    Public Function SaveRecentFiles(ByRef RecentFiles() As String) As Boolean
        ' Any error, such as no write access to LocalMachine or an array shorter than 10 elements,
        ' skips that statement and continues, so the function returns True whatever happens.
        On Error Resume Next

        'Αλλαγή θέσεων όπου απομένουν κενά
        'σε ξεχασμένα πιασμένα κενά
        Dim X As Integer
        Dim Y As Integer
        Dim N As Integer

        N = 9
        ' Packs non-empty names to the front while keeping their order: each empty slot takes the
        ' first later non-empty one. Example: "",A,"",B becomes A,"","",B after slot 1 and
        ' A,B,"","" after slot 2.
        For X = 1 To N
            If RecentFiles(X) = "" Then
                For Y = X + 1 To N
                    If RecentFiles(Y) <> "" Then
                        Swap(RecentFiles(X), RecentFiles(Y))
                        Exit For
                    End If
                Next Y
            End If
        Next X

        If My.Computer.Registry.LocalMachine.GetValue("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles") Is Nothing Then
            ' CreateSubKey opens the key or creates it, including missing parent keys, and Close
            ' releases that handle at once because the writes below use their own.
            My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles").Close()
        End If


        Dim i As Integer
        For i = 1 To 9
            ' Entries whose files no longer pass IsFile are blanked after the packing above, so
            ' the stored values can have empty strings between names, and GetRecentFiles reads
            ' them back as they are.
            If IsFile(RecentFiles(i)) = False Then RecentFiles(i) = ""
            ' Registry.GetValue with a full key path returns the given default, Nothing here, when
            ' the key or the value is missing; SetValue with the full path then creates both.
            ' Value names run File1 to File9, since Format with an empty format string gives the
            ' plain number.
            If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles", "File" & VB6.Format(i, "") _
                , Nothing) Is Nothing Then

                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles", "File" & VB6.Format(i, "") _
                    , RecentFiles(i))
            Else
                Dim VRecent As Microsoft.Win32.RegistryKey
                ' An existing value is overwritten through a writable handle on the key. Both
                ' branches store the same string; only the API path differs.
                VRecent = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles", True)
                VRecent.SetValue("File" & VB6.Format(i, ""), RecentFiles(i))
                VRecent.Close()
            End If
        Next

        'No error will be send
        SaveRecentFiles = True

    End Function
    '=============================================================================================

    '=============================================================================================
    'GetRecentFiles()
    'Παίρνει τα αρχεία που ανοίχτηκαν τελευταία
    '
    'Επιστρέφει:
    '=============================================================================================
    Public Function GetRecentFiles(ByRef RFiles() As String) As Integer
        ' An error jumps to L0, and the function then returns 0 instead of 9, leaving RFiles
        ' filled only as far as the loop got.
        On Error GoTo L0
        Dim i As Integer
        Dim cnt As Integer

        ' ReDim replaces the caller's array with a new one of indices 0 to 9 whose slots all start
        ' as Nothing; slot 0 stays unused.
        ReDim RFiles(9)

        'READ RECENT FILES
        For i = 1 To 9
            If Not My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles", "File" & VB6.Format(i, "") _
            , Nothing) Is Nothing Then

                ' The registry value comes back as Object and is converted to String on
                ' assignment. Paths read here are not checked with IsFile; stale ones are blanked
                ' when SaveRecentFiles runs.
                RFiles(i) = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2\RecentFiles", "File" & VB6.Format(i, "") _
                , Nothing)
            Else
                ' The slot still holds the Nothing set by ReDim, so this line only turns a missing
                ' value into an empty string when IsFile reports False for it.
                If IsFile(RFiles(i)) = False Then RFiles(i) = ""
            End If

        Next

        ' 9 is the number of slots, not the number of non-empty names.
        Return 9

L0:
        Exit Function

    End Function
    '=============================================================================================

    '=============================================================================================
    'GetIniValue()
    'Παρέχει τιμές από την ini αρχεία.
    'Επομένως όταν σου δώσουν ένα ini αρχείο τότε παρέχεις τις τιμές του χωρίς να έχει 
    'σχέση με το ποιο πρόγραμμα είσαι.
    '
    'sHeader
    'Όνομα ενότητας.
    '
    'sChild
    'Όνομα ιδιότητας.
    'Επιστρέφει:
    'Επιστρέφει την ιδιότητα με το όνομα της ενότητας 
    'στο καθορισμένο ini αρχείο. Εάν κάποιο λάθος συμβεί 
    'γυρίζει την κενή συμβολοσειρά
    '=============================================================================================
    Public Function GetIniValue(ByRef sHeader As String, ByRef sChild As String) As String
        ' Any error, including LineInput past the end of the file, jumps to ErrorHandler, which
        ' closes the file. The return value stays Nothing unless a key was already matched, and VB
        ' string comparison treats Nothing as "".
        On Error GoTo ErrorHandler
        Dim sFile As String
        Dim iFilno As Short
        Dim sData As String

        ' The file read is always g_sIniFilePath, never a path passed in. When that file is
        ' missing, the function exits before a file number is taken.
        sFile = g_sIniFilePath
        If IsFile(sFile) = False Then Exit Function

        iFilno = FreeFile()
        FileOpen(iFilno, sFile, OpenMode.Input)

        ' Lines outside the wanted section are skipped, including keys that appear before any
        ' header.
        Do While Not EOF(iFilno)
            sData = LineInput(iFilno)
            If Trim(sData) <> "" Then
                sData = Trim(sData)
                ' A section header is recognised by a leading "[", and every bracket is removed
                ' before the case-insensitive comparison. So "[Display]" matches "display", but
                ' since Trim runs before the brackets are removed, "[ Display ]" leaves " Display
                ' " and does not match.
                If Left(sData, 1) = "[" Then
                    sData = Replace(sData, "[", "")
                    sData = Replace(sData, "]", "")
                    If UCase(sData) = UCase(sHeader) Then
                        Do
                            ' Inside the matched section every following line is read. A key
                            ' missing from the last section makes LineInput run past the end,
                            ' which raises an error and ends through ErrorHandler.
                            sData = LineInput(iFilno)
                            If Left(Trim(sData), 1) = "[" Then Exit Do
                            Dim args As String()  'array to hold the split strings
                            ' Only the text between the first and second "=" is returned, so
                            ' "Dir=a=b" yields "a". A matching line with no "=" has no args(1),
                            ' which raises an error and returns Nothing. A blank line splits to
                            ' one empty element and only matches a blank sChild.
                            args = Split(sData, "=")
                            If UCase(Trim(args(0))) = UCase(Trim(sChild)) Then
                                GetIniValue = Trim(args(1))
                                Exit Do
                            End If
                        Loop
                        ' The search stops after the first section whose name matches, even if the
                        ' key was not found in it.
                        Exit Do
                    End If
                End If
            End If
        Loop

' Normal completion falls through to this label too, so the file is closed on both paths.
ErrorHandler:

        FileClose(iFilno)
    End Function


    '=============================================================================================
    'InitOptionsData()
    '
    '
    'Επιστρέφει:
    '============================================================================================
    Public Sub InitOptionsData()
        ' Display flags use "1" for on and "0" for off. ReadOptionsData passes these same strings
        ' as its fallback values, so both places have to change together.
        g_DisplayScrollBars = "1"
        g_DisplayRulers = "1"
        g_DisplayStatusBar = "1"
        g_DisplayCommandLine = "1"
        g_DisplayObjectToolbox = "1"
        g_DisplayProperties = "1"
        g_DisplayIconToolbar = "1"
        g_DisplayAxes = "1"

        g_PicturesAllwaysAtBottom = "1"
        g_DisplayPaper = "0"

        ' Str puts a leading space before a non-negative number, e.g. Str(255) gives " 255", which
        ' Trim removes before the value is stored.
        g_CYRAZOBackColor = Trim(Str(g_DefaultBackColorCYRAZO))
        g_RulerBackColor = Trim(Str(g_BackColor1))
        g_RulerForeColor = Trim(Str(g_ForeColor1))
        g_PromptBackColor = Trim(Str(g_BackColor1))
        g_PromptForeColor = Trim(Str(g_ForeColor1))
        g_ScreenPixelWidth = "0.2"
        g_PrinterPixelWidth = "0.2"
        g_DisplayScreenPixelWidth = "0"
        g_PrintPrinterPixelWidth = "0"
        ' ToOle of white gives 16777215 (&HFFFFFF), the same number assigned to
        ' g_PrintPaperRGBColor below.
        g_BMPBackColor = Trim(Str(ColorTranslator.ToOle(Color.White)))

        g_AutomaticSave = "1"
        g_SaveTime = "10"
        g_AutomaticSaveDir = NormalizePath(GetTempDir)

        ' The blocks folder is placed under the documents folder by plain concatenation, so
        ' g_AVXDir is used as returned by CyrazoDocumentsDir, already passed through
        ' NormalizePath.
        g_AVXDir = CyrazoDocumentsDir()
        g_BlocksDir = g_AVXDir & "Blocks\"
        MakeDirectory(g_BlocksDir)

        g_ExportPicturePixWidth = "640"
        g_ExportPicturePixHeight = "320"

        g_AutoOsnapStatus = "27"
        g_AutoOsnapOn = "0"

        g_GridLines = "0"

        g_Associate = "1"

        ' Only ENG, GRE and GER are handled. Any other g_Language leaves g_DrawingLanguage as it
        ' was, whereas ReadOptionsData falls back to the Western entry for every other language.
        If g_Language = "ENG" Then
            g_DrawingLanguage = "0 Western (Latin 1)"
        ElseIf g_Language = "GRE" Then
            g_DrawingLanguage = "161 Greek CP1253 Greek"
        ElseIf g_Language = "GER" Then
            g_DrawingLanguage = "238 Central (Eastern) European (Latin 2) CP1250 CE"
        End If

        ' The dimension, print, hatch and edit settings from here down are not read or written by
        ' ReadOptionsData or WriteOptionsData. Because ReadOptionsData calls this routine first,
        ' every load resets them to these values.
        g_DimArrowSize = 0.2
        g_DimArrowType = 0
        g_DimDecimal = 2
        g_DimDefText = ""
        g_DimDist = 1
        g_DimFactor = 1
        g_DimInExtLines = 0.2
        g_DimOutExtLines = 0.1
        g_DimScale = 1
        g_DimTextAbove = False
        g_DimTextFont = 1
        g_DimTextHorizontal = False
        g_DimTextScale = 1
        g_DimTextVerticalToLine = False
        g_DimTickSize = 0.1

        g_PrintAllBlackOn = False
        g_PrintAllOn = False
        g_PrintExtendsOn = False
        g_PrintLandScapeOn = False
        g_PrintFactorX = 1
        g_PrintFactorY = 1
        g_PrintPaperMarginXY_MM = 5
        g_PrintPaperRGBColor = 16777215
        ' 210 by 297 mm is A4, matching the A4 entry in GetCyrazoPaperSize.
        g_PrintPaperX_MM = 210
        g_PrintPaperY_MM = 297
        g_PrintUnit_MM = 10

        g_HatchInside = True
        g_HatchBorder = False
        g_HatchAngle = 0.0#
        g_HatchDistance = 0.25
        g_HatchMask = ""

        g_MirrorStay = True
        g_ScaleStay = False
        g_RotateStay = False
        g_TouchScreenOn = False

        g_SelectCursorSize = 5
        g_CrossCircleSize = 3
        g_CircleSectors = 72

    End Sub
    '=============================================================================================

    '=============================================================================================
    'ReadOptionsData()
    '
    '
    'Επιστρέφει:
    '=============================================================================================
    Public Sub ReadOptionsData()
        Dim cIniObj As cIni
        'FILE
        Dim IniFilePath As String ' Ini file path on local disk

        ' PATH OF INI FILE,
        IniFilePath = g_sCyrazoOptionsFile

        ' Defaults are set first so that any key missing from the file, and every global this
        ' routine does not read, still has a value.
        Call InitOptionsData()

        If IsFile(IniFilePath) Then

            ' CREATE AN INSTANCE OF THE CLS
            cIniObj = New cIni 'CYRAZO95 32 bit
            ' OPEN AN INI FILE ON LOCAL DISK
            cIniObj.IniRegister(IniFilePath, "", 0)
            cIniObj.SetSection("Display")
            g_DisplayScrollBars = cIniObj.GetString("DisplayScrollBars", "1")
            g_DisplayRulers = cIniObj.GetString("DisplayRulers", "1")
            g_DisplayStatusBar = cIniObj.GetString("DisplayStatusBar", "1")
            ' The key "DisplaYCommandLine" is spelled the same way in WriteOptionsData, and both
            ' spellings have to stay identical for the value to round-trip.
            g_DisplayCommandLine = cIniObj.GetString("DisplaYCommandLine", "1")
            g_DisplayObjectToolbox = cIniObj.GetString("DisplayObjectToolbox", "1")
            g_DisplayProperties = cIniObj.GetString("DisplayProperties", "1")
            g_DisplayIconToolbar = cIniObj.GetString("DisplayIconToolbar", "1")
            g_DisplayAxes = cIniObj.GetString("DisplayAxes", "1")
            g_PicturesAllwaysAtBottom = cIniObj.GetString("PicturesAllwaysAtBottom", "1")
            g_DisplayPaper = cIniObj.GetString("DisplayPaper", "0")
            ' Each fallback string repeats the default set in InitOptionsData, so a key absent
            ' from the file gets the same value as when no file exists.
            g_CYRAZOBackColor = cIniObj.GetString("CYRAZOBackColor", Trim(Str(g_DefaultBackColorCYRAZO)))
            g_RulerBackColor = cIniObj.GetString("RulerBackColor", Trim(Str(g_BackColor1)))
            g_RulerForeColor = cIniObj.GetString("RulerForeColor", Trim(Str(g_ForeColor1)))
            g_PromptBackColor = cIniObj.GetString("PromptBackColor", Trim(Str(g_BackColor1)))
            g_PromptForeColor = cIniObj.GetString("PromptForeColor", Trim(Str(g_ForeColor1)))
            g_BMPBackColor = cIniObj.GetString("BMPBackColor", Trim(Str(ColorTranslator.ToOle(Color.White))))
            g_ScreenPixelWidth = cIniObj.GetString("ScreenPixelWidth", "0.2")
            g_PrinterPixelWidth = cIniObj.GetString("PrinterPixelWidth", "0.2")
            g_DisplayScreenPixelWidth = cIniObj.GetString("DisplayScreenPixelWidth", "0")
            g_PrintPrinterPixelWidth = cIniObj.GetString("PrintPrinterPixelWidth", "0")

            cIniObj.SetSection("Save")
            g_AutomaticSave = cIniObj.GetString("AutomaticSave", "1")
            g_SaveTime = cIniObj.GetString("SaveTime", "10")
            ' Val of a non-numeric or empty string is 0, so "abc" or "" is replaced by "10". A
            ' value like "15min" passes the check as 15, but the text is kept as "15min".
            If Val(g_SaveTime) <= 0 Then g_SaveTime = "10"
            g_AutomaticSaveDir = cIniObj.GetString("AutomaticSaveDir", NormalizePath(GetTempDir))

            ' For case of disk change after windows installation
            If Not IsDirectory(g_AutomaticSaveDir) Then
                g_AutomaticSaveDir = NormalizePath(GetTempDir)
            End If

            g_AVXDir = cIniObj.GetString("AVXDir", CyrazoDocumentsDir)
            '' For case of disk change after windows instalation
            If Not IsDirectory(g_AVXDir) Then
                g_AVXDir = CyrazoDocumentsDir()
            End If
            ' MakeDirectory runs after the fallback, so the chosen documents folder exists before
            ' the blocks path is derived from it.
            MakeDirectory(g_AVXDir)
            g_BlocksDir = cIniObj.GetString("BlocksDir", g_AVXDir & "Blocks\")
            '' For case of disk change after windows instalation
            If Not IsDirectory(g_BlocksDir) Then
                ' This fallback uses a Blocks folder next to the executable, not the one under
                ' g_AVXDir that InitOptionsData sets.
                g_BlocksDir = My.Application.Info.DirectoryPath & "\Blocks\"
            End If
            MakeDirectory(g_BlocksDir)

            g_ExportPicturePixWidth = cIniObj.GetString("ExportPicturePixWidth", "640")
            g_ExportPicturePixHeight = cIniObj.GetString("ExportPicturePixHeight", "320")

            g_Associate = cIniObj.GetString("Associate", "1")

            ' Email is selected, but no key is read from it.
            cIniObj.SetSection("Email")

            cIniObj.SetSection("Snap")
            g_AutoOsnapStatus = cIniObj.GetString("AutoOsnapStatus", "27")
            g_AutoOsnapOn = cIniObj.GetString("AutoOsnapOn", "0")

            ' GridLines is read from the Snap section, which matches where WriteOptionsData puts
            ' it.
            g_GridLines = cIniObj.GetString("GridLines", "0")

            cIniObj.SetSection("Local")

            If g_Language = "GRE" Then
                g_DrawingLanguage = cIniObj.GetString("DrawingLanguage", "161 Greek CP1253 Greek")
            ElseIf g_Language = "GER" Then
                g_DrawingLanguage = cIniObj.GetString("DrawingLanguage", "238 Central (Eastern) European (Latin 2) CP1250 CE")
            Else
                g_DrawingLanguage = cIniObj.GetString("DrawingLanguage", "0 Western (Latin 1)")
            End If

            cIniObj.IniFlushCache()
            cIniObj = Nothing

        Else
            ' With no options file, the defaults just set are written out, so the next start finds
            ' a file.
            Call WriteOptionsData()
        End If

    End Sub
    '=============================================================================================

    '=============================================================================================
    'WriteOptionsData()
    '
    '
    'Επιστρέφει:
    '=============================================================================================
    Public Sub WriteOptionsData()
        Dim IniFilePath As String ' Ini file path on local disk
        Dim cIniObj As cIni

        cIniObj = New cIni 'CYRAZO95 32 bit

        ' PATH OF INI FILE,
        IniFilePath = g_sCyrazoOptionsFile


        ' The old file is deleted before cIni is opened on the path, so the new file holds only
        ' the keys written below.
        Call DeleteFile(IniFilePath)
        ' OPEN AN INI FILE ON LOCAL DISK
        cIniObj.IniRegister(IniFilePath, "", 0)

        cIniObj.SetSection("Display")
        cIniObj.PutString("DisplayScrollBars", g_DisplayScrollBars)
        cIniObj.PutString("DisplayRulers", g_DisplayRulers)
        cIniObj.PutString("DisplayStatusBar", g_DisplayStatusBar)
        cIniObj.PutString("DisplaYCommandLine", g_DisplayCommandLine)
        cIniObj.PutString("DisplayObjectToolbox", g_DisplayObjectToolbox)
        cIniObj.PutString("DisplayProperties", g_DisplayProperties)
        cIniObj.PutString("DisplayIconToolbar", g_DisplayIconToolbar)
        cIniObj.PutString("DisplayAxes", g_DisplayAxes)
        cIniObj.PutString("PicturesAllwaysAtBottom", g_PicturesAllwaysAtBottom)
        cIniObj.PutString("DisplayPaper", g_DisplayPaper)

        cIniObj.PutString("CYRAZOBackColor", g_CYRAZOBackColor)
        cIniObj.PutString("RulerBackColor", g_RulerBackColor)
        cIniObj.PutString("RulerForeColor", g_RulerForeColor)
        cIniObj.PutString("PromptBackColor", g_PromptBackColor)
        cIniObj.PutString("PromptForeColor", g_PromptForeColor)
        cIniObj.PutString("BMPBackColor", g_BMPBackColor)
        cIniObj.PutString("ScreenPixelWidth", g_ScreenPixelWidth)
        cIniObj.PutString("PrinterPixelWidth", g_PrinterPixelWidth)

        cIniObj.PutString("DisplayScreenPixelWidth", g_DisplayScreenPixelWidth)
        cIniObj.PutString("PrintPrinterPixelWidth", g_PrintPrinterPixelWidth)

        cIniObj.SetSection("Save")
        cIniObj.PutString("AutomaticSave", g_AutomaticSave)
        cIniObj.PutString("SaveTime", g_SaveTime)
        ' Folder paths go through NormalizePath before saving, and ReadOptionsData checks them
        ' with IsDirectory when they are loaded.
        cIniObj.PutString("AutomaticSaveDir", NormalizePath(g_AutomaticSaveDir))
        cIniObj.PutString("BlocksDir", NormalizePath(g_BlocksDir))
        cIniObj.PutString("AVXDir", NormalizePath(g_AVXDir))

        cIniObj.PutString("ExportPicturePixWidth", g_ExportPicturePixWidth)
        cIniObj.PutString("ExportPicturePixHeight", g_ExportPicturePixHeight)

        cIniObj.PutString("Associate", g_Associate)

        ' Section names and key placement here must match ReadOptionsData: the export sizes and
        ' Associate sit in Save, GridLines in Snap, and DrawingLanguage in Local.
        cIniObj.SetSection("Email")

        cIniObj.SetSection("Snap")
        cIniObj.PutString("AutoOsnapStatus", g_AutoOsnapStatus)
        cIniObj.PutString("AutoOsnapOn", g_AutoOsnapOn)

        cIniObj.PutString("GridLines", g_GridLines)

        cIniObj.SetSection("Local")
        cIniObj.PutString("DrawingLanguage", g_DrawingLanguage)

        cIniObj.IniFlushCache()
        cIniObj = Nothing
    End Sub
    '=============================================================================================


    '=========================================================================
    'GetLanguageIconIndex
    'vValue: the icon index of the current language
    '==========================================================================
    Public Sub GetLanguageIconIndex(ByRef vValue)
        ' Each case gives the icon index for that language. Any other g_Language leaves vValue
        ' unchanged, so the caller's own value stays.
        Select Case g_Language
            Case "GRE"
                vValue = 75
            Case "ENG"
                vValue = 76
            Case "GER"
                vValue = 96
        End Select
    End Sub
    '==========================================================================

#Region "PAPER"
    '========================================================================================
    'CyrazoDocumentsDir
    '
    'Γυρίζει το φάκελο στον οποίο αποθηκεύονται τα drawings
    'και μερικές αρχικές ρυθμίσεις
    'Αυτή η λειτουργία δημιουργήθηκε κυρίως γιατί
    'στο Vista δεν επιτρέπει την αποθήκευση πάνω
    'από το CYRAZO-CAD root directory
    '
    '
    'Επιστρέφει:
    '
    '=======================================================================================
    Public Function CyrazoDocumentsDir() As String
        Dim sString As String

        ' Personal is the user's documents folder, and an empty result means the system reports
        ' none.
        sString = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        If sString = "" Then
            ' Both fallbacks point at a Data folder beside the executable. Only this branch
            ' creates it; the one below returns the path without creating it.
            sString = My.Application.Info.DirectoryPath & "\Data\"
            If IsDirectory(sString) = False Then MakeDirectory(sString)
        Else
            If IsDirectory(sString) Then
                sString = NormalizePath(sString)
                ' The data folder is CYRAZO-CAD_DATA inside the documents folder and is created on
                ' first use.
                sString = sString & "CYRAZO-CAD_DATA"
                If IsDirectory(sString) = False Then MakeDirectory(sString)

            Else
                sString = My.Application.Info.DirectoryPath & "\Data\"
            End If
        End If
        ' The result goes through NormalizePath, and InitOptionsData appends "Blocks\" to it
        ' directly.
        CyrazoDocumentsDir = NormalizePath(sString)

    End Function
    '======================================================================
    'GetCyrazoPaperSize
    'Επιστρέφει τις διαστάσεις σε mm και την περιγραφή
    'του μεγέθους χαρτιού
    '=====================================================================
    Public Function GetCyrazoPaperSize(ByRef PaperSize As CyrazoPaperSize, ByRef pWidthMM As Single, ByRef pHeightMM As Single _
        , ByRef pDescription As String) As Boolean

        ' Dimensions come back in millimetres through the ByRef arguments, and the function
        ' returns True. An unlisted size reaches Case Else, returns False and leaves all three
        ' arguments unchanged.
        Select Case PaperSize

            '1 - 41  
            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperletter
                ' Imperial sizes are inch values times MMPerInch: Letter is 8.5 × 11 in, which
                ' gives 215.9 × 279.4 mm.
                pWidthMM = 215.9
                pHeightMM = 279.4
                pDescription = "Letter"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperletterSmall
                pWidthMM = 215.9
                pHeightMM = 279.4
                pDescription = "Letter Small"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperTabloid
                pWidthMM = 279.4
                pHeightMM = 431.8
                pDescription = "Tabloid"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperLedger
                ' Width and height follow the named sheet, so Ledger, U.S. Standard Fanfold and
                ' Envelope B6 come back wider than tall.
                pWidthMM = 431.8
                pHeightMM = 279.4
                pDescription = "Ledger"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperLegal
                pWidthMM = 215.9
                pHeightMM = 355.6
                pDescription = "Legal"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperStatement
                pWidthMM = 139.7
                pHeightMM = 215.9
                pDescription = "Statement"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperExecutive
                pWidthMM = 190.5
                pHeightMM = 266.7
                pDescription = "Executive"

                '----------------------------------------------------
            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperA3
                pWidthMM = 297
                pHeightMM = 420
                pDescription = "A3"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperA4
                pWidthMM = 210
                pHeightMM = 297
                pDescription = "A4"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperA4Small
                pWidthMM = 210
                pHeightMM = 297
                pDescription = "A4 Small"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperA5
                pWidthMM = 148
                pHeightMM = 210
                pDescription = "A5"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperB4
                pWidthMM = 250
                pHeightMM = 354
                pDescription = "B4"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperB5
                pWidthMM = 182
                pHeightMM = 257
                pDescription = "B5"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperFolio
                pWidthMM = 215.9
                pHeightMM = 330.2
                pDescription = "Folio"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperQuarto
                pWidthMM = 215
                pHeightMM = 275
                pDescription = "Quarto"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaper10x14
                pWidthMM = 254
                pHeightMM = 355.6
                pDescription = "10 in. x 14 in."

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaper11x17
                pWidthMM = 279.4
                pHeightMM = 431.8
                pDescription = "11 in. x 17 in."

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperNote
                pWidthMM = 215.9
                pHeightMM = 279.4
                pDescription = "Note"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelope9
                pWidthMM = 98.425
                pHeightMM = 225.425
                pDescription = "Envelope #9"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelope10
                pWidthMM = 104.775
                pHeightMM = 241.3
                pDescription = "Envelope #10"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelope11
                pWidthMM = 114.3
                pHeightMM = 263.525
                pDescription = "Envelope #11"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelope12
                pWidthMM = 114.3
                pHeightMM = 279.4
                pDescription = "Envelope #12"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelope14
                pWidthMM = 127
                pHeightMM = 292.1
                pDescription = "Envelope #14"
                '-------------------------------------

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperCSheet
                pWidthMM = 431
                pHeightMM = 558
                pDescription = "C size sheet"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperDSheet
                pWidthMM = 558
                pHeightMM = 863
                pDescription = "D size sheet"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperESheet
                pWidthMM = 863
                pHeightMM = 1117
                pDescription = "E size sheet"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeDL
                pWidthMM = 110
                pHeightMM = 220
                pDescription = "Envelope DL"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeC3
                pWidthMM = 324
                pHeightMM = 458
                pDescription = "Envelope C3"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeC4
                pWidthMM = 229
                pHeightMM = 324
                pDescription = "Envelope C4"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeC5
                pWidthMM = 162
                pHeightMM = 229
                pDescription = "Envelope C5"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeC6
                pWidthMM = 114
                pHeightMM = 162
                pDescription = "Envelope C6"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeC65
                pWidthMM = 114
                pHeightMM = 229
                pDescription = "Envelope C65"


            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeB4
                pWidthMM = 250
                pHeightMM = 353
                pDescription = "Envelope B4"


            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeB5
                pWidthMM = 176
                pHeightMM = 250
                pDescription = "Envelope B5"


            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeB6
                pWidthMM = 176
                pHeightMM = 125
                pDescription = "Envelope B6"


            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeItaly
                pWidthMM = 110
                pHeightMM = 230
                pDescription = "Envelope Italy"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopeMonarch
                pWidthMM = 98.425
                pHeightMM = 190.5
                pDescription = "Envelope Monarch"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperEnvelopePersonal
                pWidthMM = 92.075
                pHeightMM = 165.1
                pDescription = "Envelope"


            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperFanfoldUS
                pWidthMM = 377.825
                pHeightMM = 279.4
                pDescription = "U.S. Standard Fanfold"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperFanfoldStdGerman
                pWidthMM = 215.9
                pHeightMM = 304.8
                pDescription = "German Standard Fanfold"

            Case Cyrazo.CyrazoPaperSize.CyrazoInputPaperFanfoldLglGerman
                pWidthMM = 215.9
                pHeightMM = 330.2
                pDescription = "German Legal Fanfold"

            ' These sizes are matched by casting integer codes to CyrazoPaperSize. Select Case
            ' takes the first matching Case, so a code equal to an enum value listed above would
            ' never reach its own branch.
            Case CType(272, CyrazoPaperSize) ' A0
                pWidthMM = 841
                pHeightMM = 1189
                pDescription = "841 mm x 1189 mm"

            Case CType(271, CyrazoPaperSize) ' A1
                pWidthMM = 594
                pHeightMM = 841
                pDescription = "594 mm x 841 mm"

            Case CType(66, CyrazoPaperSize) ' A2
                pWidthMM = 420
                pHeightMM = 594
                pDescription = "420 mm x 594 mm"

            ' User-defined returns True with zero width and height, so a True result alone does
            ' not mean the dimensions can be used.
            Case CType(256, CyrazoPaperSize) ' User
                pWidthMM = 0.0#
                pHeightMM = 0.0#
                pDescription = "User-defined"

            Case Else
                Exit Function

        End Select

        GetCyrazoPaperSize = True
    End Function
#End Region

#Region "CYRAZO API"

    'GetAVAXCADCommnad
    'Επιστρέφει το όνομα της εντολής για το id του μενού.
    'Για id μικρότερο ή ίσο με 1000 δεν επιστρέφει τίποτα.
    '
    Public Function GetAVAXCADCommnad(ByRef id As Integer) As String

        '1001: File
        '1050: Layers
        '1020: Coordinates
        '1021: Shape 
        '1041: Add-ons Manager
        '1048: About

        '-------------------

        If id <= 1000 Then Exit Function

        ' Ids up to 1000 have already returned Nothing. Ids with no case below, such as 1052 and
        ' above, also return Nothing because sCommandName is never set. 1019 and 1023 return an
        ' explicit empty string, which VB string comparison treats as equal to Nothing.
        Dim sCommandName As String

        '-----------------------------------
        Select Case id

            ' Ids run from 1001 to 1051 with one Case each, and a new menu id needs its own Case
            ' here, otherwise it returns Nothing.
            Case 1001 'File->New
                sCommandName = "NEW"

            Case 1002 'File->Open
                sCommandName = "OPEN"

            Case 1003 'File->Close
                sCommandName = "CLOSE_FILE"

            Case 1004
                sCommandName = "PRINT_PREVIEW"

            Case 1005 'File->Import
                sCommandName = "IMPORT"

            Case 1006 'File->Export
                sCommandName = "EXPORT"

            Case 1007 'File->Send Mail
                sCommandName = "SEND_MAIL"

            Case 1008 'File->Properties
                sCommandName = "FILE_PROPERTIES"

            Case 1009 'File->Recent Files
                sCommandName = "RECENT_FILES"
                '---------------------------------------------
            Case 1010
                sCommandName = "CUT_CYRAZO"

            Case 1011
                sCommandName = "COPY_CYRAZO"

            Case 1012
                sCommandName = "PASTE_CYRAZO"
                '---------------------------------------------
            Case 1013
                sCommandName = "TEXT_BOLD"

            Case 1014
                sCommandName = "TEXT_ITALIC"

            Case 1015
                sCommandName = "TEXT_UNDERLINE"

            Case 1016
                sCommandName = "TEXT_STRIKE"
                '---------------------------------------------
            Case 1017
                sCommandName = "ZOOM_IN"

            Case 1018
                sCommandName = "ZOOM_OUT"
                '---------------------------------------------
            Case 1019
                sCommandName = ""
            Case 1020
                sCommandName = "POINTCOOR"

            Case 1021
                sCommandName = "SHAPE"

            Case 1022
                sCommandName = "SELECT_LIBRARY"

            Case 1023
                sCommandName = ""

            Case 1024
                sCommandName = "AUTOOSNAP"

            Case 1025
                sCommandName = "CHANGE_3DELEVATION"

            Case 1026
                sCommandName = "CHANGE_3DHEIGHT"

            Case 1027
                sCommandName = "CHANGE_TEXTHEIGHT"

            Case 1028
                sCommandName = "CHANGE_FILL"

            Case 1029
                sCommandName = "CHANGE_SHAPE"

            Case 1030
                sCommandName = "TOP_MIDDLE"

            Case 1031
                sCommandName = "TOP_RIGHT"

            Case 1032
                sCommandName = "RIGHT_MIDDLE"

            Case 1033
                sCommandName = "BOTTOM_RIGHT"

            Case 1034
                sCommandName = "BOTTOM_MIDDLE"

            Case 1035
                sCommandName = "BOTTOM_LEFT"

            Case 1036
                sCommandName = "LEFT_MIDDLE"

            Case 1037
                sCommandName = "TOP_LEFT"

            ' Ids 1030 to 1038 name the eight edge and corner positions clockwise from top middle,
            ' followed by the center.
            Case 1038
                sCommandName = "CENTER"

            Case 1039
                sCommandName = "FIND"

            Case 1040
                sCommandName = "MATCH_PROPERTIES"

            Case 1041
                ' This name contains a hyphen, unlike the underscored names around it, so callers
                ' comparing command names must use it exactly.
                sCommandName = "ADD-ONS_MANAGER"

                '-----------------------------
            Case 1042 'ToolMenu->Color Palette
                sCommandName = "COLOR_PALETTE"

            Case 1043 'ToolMenu->Font List
                sCommandName = "FONT_LIST"

            Case 1044 'ToolMenu->LineType List
                sCommandName = "LINETYPE_LIST"

            Case 1045
                sCommandName = "PROGRAM_OPTIONS"

            Case 1046 'Help->Web Site
                sCommandName = "WEB_SITE"

            Case 1047 'Help->UpdateCheck
                sCommandName = "CHECK_FOR_UPDATES"

            Case 1048
                sCommandName = "ABOUT"

            Case 1049 'Tools List
                sCommandName = "LIST"

            Case 1050
                sCommandName = "LAYERS_MANAGER"

            Case 1051
                sCommandName = "TAKE_PHOTO"

        End Select

        '-----------------------------------
        Return sCommandName

    End Function
#End Region
End Module

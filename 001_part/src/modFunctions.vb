' Shared helpers for a drawing program built on the Cyrazo library: Win32 declarations, file,
' folder and attribute checks, string splitting, readers and writers for palette, font and line
' style text files, a label stored inside drawing files, and builders of style preview image
' lists. Most routines are stateless, but several read or fill module-wide globals such as
' g_TempCyrazo, g_sOptDir, g_Language, g_picLineStyles and g_picPointStyles. Arrays produced here
' mostly follow a 1-based convention with index 0 left unused, and GetToken, the text file readers
' and the vertex helpers all keep it. FnExist reports 0 for a path that exists and 1 otherwise,
' and IsFile, SetFileLabel and the readers build on that. The preview builders need g_TempCyrazo
' to be set, and render each style into a bitmap file under g_sOptDir that is reused on later
' runs.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports Cyrazo
Imports Ruler
Imports Preview

Module modFunctions

    ''' <summary>
    ''' Numeric codes matching the classic MousePointer values; GetCursorFromMousePointer turns them
    ''' into WinForms cursors, so the numbers must stay as they are.
    ''' </summary>
    Public Enum MousePointerConstants
        vbArrow = 1
        vbArrowHourglass = 13
        vbArrowQuestion = 14
        vbCrosshair = 2
        vbCustom = 99
        vbDefault = 0
        vbHourglass = 11
        vbIbeam = 3
        vbIconPointer = 4
        vbNoDrop = 12
        vbSizeAll = 15
        vbSizeNESW = 6
        vbSizeNS = 7
        vbSizeNWSE = 8
        vbSizePointer = 5
        vbSizeWE = 9
        vbUpArrow = 10
    End Enum
    Public Enum SplitAlign
        None
        TopAlign
        BottomAlign
        LeftAlign
        RightAlign
    End Enum
    ''' <summary>
    ''' Win32 entry points used by this module and by forms; the ones with an "A" alias are the ANSI
    ''' variants, so their String arguments are marshalled as ANSI text.
    ''' </summary>
    Public Declare Function SetActiveWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function DrawIcon Lib "user32" (ByVal hdc As Integer, ByVal X As Integer, ByVal y As Integer, ByVal hIcon As Integer) As Integer
    Public Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As Integer
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As modGDI.RECT) As Integer
    Public Declare Function GetFocus Lib "user32" () As Integer
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Public Declare Function ReleaseCapture Lib "user32" () As Integer
    ''' <summary>
    ''' Declared Auto with a StringBuilder buffer so the API can write the short path into it;
    ''' FShortPathName is the only user here.
    ''' </summary>
    Private Declare Auto Function GetShortPathName Lib "kernel32" Alias _
        "GetShortPathName" (ByVal lpszLongPath As String, _
        ByVal lpszShortPath As System.Text.StringBuilder, ByVal cchBuffer As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hwnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, ByVal wUnique As Integer, ByVal lpTempFileName As String) As Integer
    Public Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Public Declare Function lstrlen Lib "kernel32" Alias "lstrlenA" (ByVal lpString As String) As Integer
    Public Declare Function SetFileAttributes Lib "kernel32.dll" Alias "SetFileAttributesA" (ByVal lpFileName As String, ByVal dwFileAttributes As Integer) As Integer
    Public Declare Function GetFileAttributes Lib "kernel32.dll" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpOperation As String, ByVal lpFile As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpParameters As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Declare Function WinHelp Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer
    ''' <summary>
    ''' dwData is marshalled as a by-reference string so ShowHelp can pass the topic file name
    ''' inside the help file with HH_DISPLAY_TOPIC.
    ''' </summary>
    Private Declare Function HtmlHelp Lib "HHCtrl.ocx" Alias "HtmlHelpA" (ByVal hWndCaller As Integer, ByVal pszFile As String, ByVal uCommand As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef dwData As String) As Integer
    '
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const WM_PAINT As Short = &HF
    Public Const SC_CLOSE As Integer = &HF060&
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1 '// Left click in no client area. Change color.
    Public Const WM_MDINEXT As Integer = &H224
    '
    Public Const C_BandChildMinWidth As Short = 24
    Public Const C_BandChildSepMinWidth As Short = 6

    ''' <summary>
    ''' Standard non-client hit-test codes for the left, right and top borders.
    ''' </summary>
    Public Const HTLEFT As Short = 10
    Public Const HTRIGHT As Short = 11
    Public Const HTTOP As Short = 12
    Private Const cMaxPath As Short = 260
    'CALL WINHELP
    Private Const HH_DISPLAY_TOPIC As Integer = &H0
    Private Const SW_SHOWNORMAL As Integer = 1

    Public Const HELP_CONTENTS As Integer = 3

    'ATTRIBUTES (FnEXIST/CHANGEATTR SUBS)
    Private Const MAX_PATH As Integer = 260
    Private Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20
    Private Const FILE_ATTRIBUTE_COMPRESSED As Integer = &H800
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Private Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Private Const FILE_ATTRIBUTE_READONLY As Integer = &H1
    Private Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4
    Private Const BrowseForFolders As Integer = 1
    ''' <summary>
    ''' Returns the raw result of SetFileAttributes; with On Error Resume Next any marshalling error
    ''' leaves the result at 0.
    ''' </summary>
    Private Function SetAttributes(ByVal FullFilePath As String, Optional ByVal FileAttributes As Integer = FILE_ATTRIBUTE_ARCHIVE) As Integer
        On Error Resume Next
        ' The path is cut to 255 characters before the ANSI call.
        FullFilePath = Left(FullFilePath, 255)
        SetAttributes = SetFileAttributes(FullFilePath, FileAttributes)


    End Function

    ''' <summary>
    ''' Returns the attribute bits as a Short; ChangeAttributeReadOnlyToArchive only tests the
    ''' read-only bit of this value.
    ''' </summary>
    Private Function GetAttributes(ByVal FullFilePath As String) As Short
        'swiped from MSDN - modified and adapted for VB\DEV
        On Error Resume Next
        GetAttributes = GetFileAttributes(FullFilePath)
    End Function
    ''' <summary>
    ''' When the read-only bit is set, the whole attribute set is replaced by archive alone, so
    ''' hidden or system bits are cleared at the same time; an empty name does nothing.
    ''' </summary>
    Public Sub ChangeAttributeReadOnlyToArchive(ByRef sFile As String)
        On Error Resume Next
        If sFile = "" Then Exit Sub
        If GetAttributes(sFile) And FILE_ATTRIBUTE_READONLY Then SetAttributes(sFile, FILE_ATTRIBUTE_ARCHIVE)


    End Sub

    ''' <summary>
    ''' Returns the upper bound of any array, or -1 when UBound fails, for example for Nothing or an
    ''' array never dimensioned; PreparePalette and AScan rely on the -1.
    ''' </summary>
    Public Function ALen(ByRef aArray As Object) As Short
        On Error GoTo L0
        ALen = UBound(aArray)
        Exit Function
L0:
        Err.Clear()
        ALen = -1
    End Function

    ''' <summary>
    ''' Result 0 means the path exists and 1 means it does not, the reverse of a truth value, so
    ''' callers compare with 0 or treat a nonzero result as missing.
    ''' </summary>
    Public Function FnExist(ByRef sFile As String) As Single
        On Error GoTo L0
        Dim p2 As Integer
        Dim sTmp As String
        ' A path with "\NUL" after the first character is checked as a folder: the last four
        ' characters are cut off, so "C:\Temp\NUL" tests "C:\Temp" with IsDirectory.
        If InStr(UCase(sFile), "\NUL") > 1 Then
            sTmp = Mid(sFile, 1, Len(sFile) - 4)
            If IsDirectory(sTmp) Then
                FnExist = 0
            Else
                FnExist = 1
            End If
            Exit Function
        End If

        ' A wildcard pattern such as "C:\Data\*.dwg" counts as existing when Dir finds at least
        ' one match.
        If InStr(sFile, "*.") Then
            If Len(Dir(sFile)) Then
                FnExist = 0
            Else
                FnExist = 1
            End If
            Exit Function
        End If


        ' Any path GetAttr accepts, file or folder, ends with result 0; only an error from GetAttr
        ' reaches L0 and returns 1.
        p2 = GetAttr(sFile)
        If p2 = 0 Then FnExist = 0 : Exit Function
        Exit Function
L0:
        FnExist = 1
    End Function
    ''' <summary>
    ''' Wraps the text in double quotes, for command lines and file names with spaces.
    ''' </summary>
    Public Function frIn(ByRef sTmp As String) As String
        frIn = Chr(&H22S) & sTmp & Chr(&H22S)
    End Function


    ''' <summary>
    ''' Copies every file matching "*.&lt;sFrom&gt;" from sMyPath to sDest under the same name;
    ''' NormalizePath adds the missing backslash to both folders, and errors such as a locked file
    ''' are skipped by Resume Next so the loop goes on.
    ''' </summary>
    Public Sub CopyFilesAllToDest(ByRef sMyPath As String, ByRef sDest As String, ByRef sFrom As String)
        On Error Resume Next
        Dim sSearch As String
        Dim sFil As String
        sSearch = NormalizePath(sMyPath) & "*." & sFrom
        sFil = Dir(sSearch)
        Do While Len(sFil)
            ' Dir's state is shared, so nothing between the first Dir call and Dir() in this loop
            ' may start another Dir search.
            If IsFile(NormalizePath(sMyPath) & sFil) Then FileCopy(NormalizePath(sMyPath) & sFil, NormalizePath(sDest) & sFil)
            sFil = Dir()
        Loop

    End Sub


    ''' <summary>
    ''' Folder of the running program, always ending in a backslash so a file name can be appended
    ''' directly.
    ''' </summary>
    Public Function App_Path() As String
        On Error Resume Next
        Dim sAppPath As String
        sAppPath = My.Application.Info.DirectoryPath
        If Right(sAppPath, 1) <> "\" Then sAppPath = sAppPath & "\"
        App_Path = sAppPath
    End Function

    ''' <summary>
    ''' True when the name is not empty and FnExist returns 0, so a folder path passes here as well.
    ''' </summary>
    Public Function IsFile(ByRef sFile As String) As Boolean

        If Len(sFile) = 0 Then IsFile = False : Exit Function
        If FnExist(sFile) = 0 Then IsFile = True : Exit Function
        IsFile = False
    End Function


    Public Function GetSpecialFolder(ByVal mFolder As System.Environment.SpecialFolder) As String
        GetSpecialFolder = System.Environment.GetFolderPath(mFolder)
    End Function


    ''' <summary>
    ''' True only when GetAttr succeeds and the directory bit is set; empty, missing or unreadable
    ''' paths give False through the error handler.
    ''' </summary>
    Public Function IsDirectory(ByRef myDir As String) As Boolean

        Dim p3 As String, p0 As Integer, p2 As Integer
        p3 = Trim(myDir)
        If Len(p3) = 0 Then Exit Function
        ' A lone "\" stands for the root of the current drive, taken as the first three characters
        ' of CurDir, such as "C:\".
        If p3 = "\" Then p3 = Mid(CurDir, 1, 3)
        ' One trailing backslash is removed before GetAttr, so "C:\Temp\" is tested as "C:\Temp"
        ' and "C:\" as "C:".
        If Right$(p3, 1) = "\" Then p3 = Mid(p3, 1, Len(p3) - 1)
        IsDirectory = False
        If Len(p3) = 0 Then Exit Function
        On Error GoTo L0
        p0 = GetAttr(p3)
        If (p0 And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
            IsDirectory = True
        Else
            IsDirectory = False
        End If
        Exit Function
L0:
        IsDirectory = False
    End Function

    ''' <summary>
    ''' Escape sets Command Cancel_c and leaves KeyAscii as it is. Other keys go to the prompt and come
    ''' back as 0, meaning consumed.
    ''' </summary>
    Public Sub KeyPressToPrompt(ByRef cCyrazo1 As Cyrazo.cCyrazo, ByRef oPrompt As Prompt, ByRef KeyAscii As Short)
        If KeyAscii = System.Windows.Forms.Keys.Escape Then cCyrazo1.Command = CyrazoCommand.Cancel_c : Exit Sub

        ' The prompt gets its own event args built from the key code; nothing is read back from
        ' it.
        If oPrompt IsNot Nothing Then

            Dim e As New Prompt.KeyPressEventArgs(KeyAscii)
            oPrompt.KeyPressPrompt(e)
        End If
        ' The key is cleared even when no prompt is passed, so the caller's control never sees it.
        KeyAscii = 0
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of apo in k by se, changing k in place. When se has the same
    ''' length as apo and does not contain it, characters are overwritten where they stand: k
    ''' "a.b.c", apo ".", se "," gives "a,b,c". Otherwise k is rebuilt around each match; an empty
    ''' se removes apo. Empty k or apo leaves k unchanged.
    ''' </summary>
    Public Sub Replacement(ByRef k As String, ByRef apo As String, ByRef se As String)
        Dim i As Integer
        Dim lok As Integer
        Dim r As String
        Dim left_k As String
        Dim right_k As String
        Dim SpaceTest, single_overwrite As Short
        If Len(k) = 0 Or Len(apo) = 0 Then Exit Sub
        SpaceTest = 0
        ' SpaceTest marks that se contains apo; the rebuild loop then moves its search start past
        ' the inserted text, since searching from the start again would find apo inside se
        ' forever.
        If Len(se) Then If InStr(se, apo) Then SpaceTest = 1
        lok = 1
        i = 1
        ' Overwriting with Mid$ keeps the length of k, so positions found later stay valid.
        If (Len(se) = Len(apo)) And (SpaceTest = 0) Then
            While lok
                lok = InStr(i, k, apo)
                If lok > 0 Then
                    Mid$(k, lok, Len(se)) = se
                    i = lok + Len(se)
                End If
            End While
        Else

            ' Without SpaceTest the search restarts at position 1 after each rebuild. Trace for k
            ' "cabab", apo "ab", se "x": first match at 2 gives "cxab", next match at 3 gives
            ' "cxx", then no match ends the loop.
            While lok
                'first find the position of the "apo" in the string
                lok = InStr(i, k, apo)
                If lok > 0 Then
                    If lok > 1 Then
                        left_k = Left$(k, lok - 1)
                    End If
                    Dim temp As Integer
                    temp = lok + Len(apo) - 1
                    ' When apo ends at the last character, right_k stays empty, which the reset
                    ' after each match guarantees.
                    If temp < Len(k) Then
                        right_k = Right$(k, Len(k) - temp)
                    End If
                    k = left_k & se & right_k
                    left_k = vbNullString
                    right_k = vbNullString
                    If SpaceTest = 1 Then i = lok + Len(se)
                End If
            End While
        End If
    End Sub
    ''' <summary>
    ''' Fills the palette form with the custom colours of g_Cyrazo; a missing form does nothing, and
    ''' an empty colour array or any error leaves the form as it was.
    ''' </summary>
    Public Sub PreparePalette(ByRef frmPal As frmPalette)
        On Error GoTo L0
        If frmPal Is Nothing Then Exit Sub
        Dim CustomColors() As Integer
        g_Cyrazo.GetPalette(CustomColors)
        If ALen(CustomColors) > -1 Then frmPal.SetPalette(CustomColors)
L0:
    End Sub

    ''' <summary>
    ''' Same as PreparePalette but for frmPalette2 and with the Cyrazo object passed in instead of
    ''' the global one.
    ''' </summary>
    Public Sub PreparePalette2(ByRef frmPal As frmPalette2, ByRef gCyrazo As Cyrazo.cCyrazo)
        On Error GoTo L0
        If frmPal Is Nothing Then Exit Sub
        Dim CustomColors() As Integer
        gCyrazo.GetPalette(CustomColors)
        If ALen(CustomColors) > -1 Then frmPal.SetPalette(CustomColors)
L0:
    End Sub

    ''' <summary>
    ''' Rebuilds g_picLineStyles with one 256 by 13 image per line style. Styles come from oCyrazo
    ''' when given, copied into g_TempCyrazo, or else from the file g_sLineStyles loaded into
    ''' g_TempCyrazo. Each style image is a bitmap under Images\LineStyles named after the style,
    ''' drawn by g_TempCyrazo when the file is missing or fReadAgain is True. Returns True only when
    ''' the whole list was built; an error jumps to L0 and returns False with the list partly
    ''' filled.
    ''' </summary>
    Public Function PrepareLineStyles(ByRef oCyrazo As Cyrazo.cCyrazo, Optional ByRef fReadAgain As Boolean = False) As Boolean
        Dim WidthLS As Single
        Dim LastWidth As Single
        Dim FontHt As Single
        Dim lst As Integer
        Dim aToken() As String
        Dim j As Single
        Dim xVect(2) As Integer
        Dim iLine As Integer
        Dim aText As String
        Dim bLoaded As Boolean
        Dim sLine As String
        Dim sFile As String
        Dim aPoint(2) As Integer
        Dim TextStyle As Short
        Dim TextGrip As Short
        Dim Color As Short
        Dim LineGrip As Short
        Dim VarLayer As Integer
        On Error GoTo L0
        ' g_TempCyrazo is the scratch drawing used for rendering previews; without it nothing is
        ' built and the old image list is kept.
        If g_TempCyrazo Is Nothing Then Exit Function
        Dim SavedUnits As Single

        ' A new list replaces the previous one, so stale images from an earlier call do not
        ' remain.
        g_picLineStyles = New Windows.Forms.ImageList()

        g_picLineStyles.ImageSize = New System.Drawing.Size(256, 13)

        If Not oCyrazo Is Nothing Then
            lst = oCyrazo.GetLineStyles(aToken)
            g_TempCyrazo.SetLineStyles(aToken)
        Else
            ' The file is tried first with LoadACADLineStyles and, if that fails, with
            ' LoadLineStyles.
            bLoaded = g_TempCyrazo.LoadACADLineStyles(g_sLineStyles)
            If Not bLoaded Then
                bLoaded = g_TempCyrazo.LoadLineStyles(g_sLineStyles)
            End If
            If bLoaded Then lst = g_TempCyrazo.GetLineStyles(aToken)
        End If
        LastWidth = 0
        ' At most 256 entries, indices 0 to 255, are read; zero or fewer styles returns False
        ' after the new empty list has been set.
        If lst > 255 Then lst = 255
        If lst <= 0 Then Exit Function
        For iLine = 0 To lst
            sLine = aToken(iLine)
            ' An empty first entry is shown as "SOLID"; an empty entry later in the array ends the
            ' list.
            If sLine = "" Then
                If iLine = 0 Then
                    sLine = "SOLID"
                Else
                    Exit For
                End If
            Else
                ' Entries look like "NAME,pattern", as ReadACADLineStyles builds them, and only
                ' the part before the first comma is used. An entry without a comma makes Left
                ' raise an error, which ends the method through L0.
                sLine = Left(sLine, InStr(sLine, ",") - 1)
            End If
            ' Longer names get smaller text so they fit before the sample line: 25 or more
            ' characters give 0.5, 18 to 24 give 0.8, 9 to 17 give 1.0, shorter names keep 2. For
            ' example "DASHDOT" (7 characters) keeps 2.
            FontHt = 2
            If Len(sLine) >= 25 Then
                FontHt = FontHt / 4
            Else
                If Len(sLine) >= 18 And Len(sLine) < 25 Then
                    If FontHt > 0.8 Then FontHt = 0.8
                Else
                    If Len(sLine) >= 9 And Len(sLine) < 18 Then
                        If FontHt > 1.0 Then FontHt = 1.0
                    End If
                End If
            End If
            ' The style name is used as the file name, so the cached bitmap is found again on
            ' later calls without drawing.
            sFile = g_sOptDir & "Images\LineStyles\" & sLine & ".bmp"
            If Not IsFile(sFile) Or fReadAgain Then
                ' Property 46 is saved, set to 1 for the sample, then restored, so g_TempCyrazo
                ' keeps the caller's setting.
                SavedUnits = g_TempCyrazo.GetCyrazoProperty(46)
                g_TempCyrazo.SetCyrazoProperty(46, 1)
                ' The text sits at x 0 to 3 and the sample line runs from x 3 to 15, both on row
                ' iLine, and the line uses style number iLine; LastWidth stays 0 throughout.
                xVect(1) = g_TempCyrazo.Add_Text(sLine, LastWidth, iLine - 0.21, LastWidth + 3, 0, FontHt, 0, WidthLS, 7, TextStyle, TextGrip, Color, False, True, False, False, VarLayer)
                xVect(2) = g_TempCyrazo.Add_Line(LastWidth + 3, iLine, 0, LastWidth + 15, iLine, 0, WidthLS, 7, 1, iLine, LineGrip)
                g_TempCyrazo.SetCyrazoProperty(46, SavedUnits)
                g_TempCyrazo.PrintToBMP(sFile, 400, 12)
                ' The sample items are removed again so g_TempCyrazo does not collect them across
                ' styles.
                g_TempCyrazo.DeleteItems(xVect)
            End If
            ' The path is written with backslashes for PrintToBMP and converted to the platform
            ' separator only for loading the bitmap.
            g_picLineStyles.Images.Add(System.Drawing.Bitmap.FromFile(sFile.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Next iLine
        ' Reached only after every style up to lst or the first empty entry got an image.
        PrepareLineStyles = True
        Exit Function
L0:
    End Function

    ''' <summary>
    ''' Builds g_picPointStyles with 16 images, point styles 0 to 15, each 29 by 15. Bitmaps are
    ''' cached under Images\PointStyles as "0.bmp" to "15.bmp" and only drawn with g_TempCyrazo when
    ''' missing. Any error jumps to L0 and leaves the list with the images added so far.
    ''' </summary>
    Public Sub PreparePointStyles()
        Dim iDef As Single
        Dim WidthLS As Single
        Dim i As Integer
        Dim sFile As String
        Dim vItemProperties As Object
        Dim iColor As Short
        Dim iWidth As Short
        Dim VarLayer As Short
        Dim xVect(2) As Integer
        On Error GoTo L0
        If g_TempCyrazo Is Nothing Then Exit Sub

        ' Sets the current charset and language on g_TempCyrazo before anything is rendered.
        InitCyrazoLanguage(g_TempCyrazo)

        ' A new list replaces the old one on each call.
        g_picPointStyles = New Windows.Forms.ImageList()


        g_picPointStyles.ImageSize = New System.Drawing.Size(29, 15)

        ' iDef is a Single, but CStr gives plain whole numbers here, so the names are "0" to "15".
        For iDef = 0 To 15
            sFile = g_sOptDir & "Images\PointStyles\" & CStr(iDef) & ".bmp"
            With g_TempCyrazo
                ' A rectangle and the point are added, printed to a 28 by 14 bitmap and deleted
                ' again, so g_TempCyrazo does not keep the sample items.
                If Not IsFile(sFile) Then
                    xVect(1) = .Add_Rectangle(-0.6, -0.3, 1.2, 0.6)
                    xVect(2) = .Add_Point(0, 0, 0, vItemProperties, iColor, iWidth, CShort(iDef), VarLayer)
                    .PrintToBMP(sFile, 28, 14, False, -0.4, -0.2, 0.4, 0.2, WidthLS)
                    .DeleteItems(xVect)
                End If
            End With
            ' Images are added in style order, so the list index equals the point style number.
            g_picPointStyles.Images.Add(System.Drawing.Bitmap.FromFile(sFile.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Next iDef

L0:
    End Sub

    ''' <summary>
    ''' Maps a MousePointerConstants value to a WinForms cursor. vbCustom, vbIconPointer,
    ''' vbSizePointer and any value not listed leave the result at Nothing, so callers must allow
    ''' for that. vbArrowHourglass and vbHourglass both give the wait cursor.
    ''' </summary>
    Public Function GetCursorFromMousePointer(ByVal MousePointer As Integer) As System.Windows.Forms.Cursor

        If MousePointer = MousePointerConstants.vbArrow Then
            GetCursorFromMousePointer = Cursors.Arrow
        ElseIf (MousePointer = MousePointerConstants.vbArrowHourglass Or MousePointer = MousePointerConstants.vbHourglass) Then
            GetCursorFromMousePointer = Cursors.WaitCursor
        ElseIf MousePointer = MousePointerConstants.vbArrowQuestion Then
            GetCursorFromMousePointer = Cursors.Help
        ElseIf MousePointer = MousePointerConstants.vbCrosshair Then
            GetCursorFromMousePointer = Cursors.Cross
        ElseIf MousePointer = MousePointerConstants.vbCustom Then

        ElseIf MousePointer = MousePointerConstants.vbDefault Then
            ' Pointer is System Default
            GetCursorFromMousePointer = Cursors.Default
        ElseIf MousePointer = MousePointerConstants.vbIbeam Then
            GetCursorFromMousePointer = Cursors.IBeam
        ElseIf MousePointer = MousePointerConstants.vbIconPointer Then

        ElseIf MousePointer = MousePointerConstants.vbNoDrop Then
            GetCursorFromMousePointer = Cursors.NoMove2D
        ElseIf MousePointer = MousePointerConstants.vbSizeAll Then
            GetCursorFromMousePointer = Cursors.SizeAll
        ElseIf MousePointer = MousePointerConstants.vbSizeNESW Then
            GetCursorFromMousePointer = Cursors.SizeNESW
        ElseIf MousePointer = MousePointerConstants.vbSizeNS Then
            GetCursorFromMousePointer = Cursors.SizeNS
        ElseIf MousePointer = MousePointerConstants.vbSizeNWSE Then
            GetCursorFromMousePointer = Cursors.SizeNWSE
        ElseIf MousePointer = MousePointerConstants.vbSizePointer Then

        ElseIf MousePointer = MousePointerConstants.vbSizeWE Then
            GetCursorFromMousePointer = Cursors.SizeWE
        ElseIf MousePointer = MousePointerConstants.vbUpArrow Then
            GetCursorFromMousePointer = Cursors.UpArrow
        End If
    End Function

    ''' <summary>
    ''' Opens a new mail. The command registered for mailto is read from HKEY_CLASSES_ROOT; when it
    ''' names the executable the code checks for, that program's automation object is created and a
    ''' mail item is shown with To, Subject, Body and the attachment. If that object or item cannot
    ''' be made, a mailto URL is opened with ShellExecute instead. Any other registered program only
    ''' gets a translated message. Errors are skipped by Resume Next, so a missing key leaves
    ''' sCommand empty and leads to the message.
    ''' </summary>
    Public Sub SendMail(Optional ByRef Address As String = "", Optional ByRef Subject As String = "", Optional ByRef Body As String = "", Optional ByRef cc As String = "", Optional ByRef BCC As String = "", Optional ByRef sAttach As String = "", Optional ByRef hwnd As Integer = 0)
        'ERRHND
        On Error Resume Next
        Dim sOpen As String
        Dim fNoMailer As Boolean
        Dim hKey As RegistryKey
        hKey = Registry.ClassesRoot.OpenSubKey("mailto\shell\open\command")
        Dim oReg As RegistryKey
        Dim sCommand As String
        sCommand = hKey.GetValue(String.Empty)
        Dim MyApp As Object, Item As Object
        ' InStr here compares case-sensitively, so the upper-case executable name must match as
        ' written in the registry value.
        If InStr(sCommand, "OUTLOOK.EXE") > 0 Then
            MyApp = CreateObject("Outlook.Application")
            If Not MyApp Is Nothing Then
                ' Item type 0 on CreateItem asks for a mail item; cc and BCC are not set on this
                ' path.
                Item = MyApp.CreateItem(0)
                If Not Item Is Nothing Then
                    Item.To = Address
                    Item.Subject = Subject
                    Item.Body = Body
                    Item.Attachments.Add(sAttach)
                    Item.Display()
                    Item = Nothing
                    fNoMailer = True
                End If

                MyApp = Nothing
            End If
            ' fNoMailer is True only when the item was displayed; the mailto fallback below runs
            ' otherwise.
            If fNoMailer = True Then Exit Sub
            'Just in case
            If Len(Subject) Then sOpen = sOpen & "&Subject=" & Subject
            If Len(Body) Then sOpen = sOpen & "&Body=" & Body
            If Len(cc) Then sOpen = sOpen & "&CC=" & cc
            If Len(BCC) Then sOpen = sOpen & "&BCC=" & BCC
            If Len(sAttach) Then sOpen = sOpen & "&Attach=" & Chr(&H22S) & Chr(&H22S) & sAttach & Chr(&H22S) & Chr(&H22S)
            If Len(sOpen) Then sOpen = "?" & Mid(sOpen, 2)
            sOpen = "mailto:" & Address & sOpen
            ShellExecute(hwnd, "open", sOpen, vbNullString, vbNullString, SW_SHOWNORMAL)
            Exit Sub


        Else
            ' The message text comes from the translator; an English text is used when no
            ' translation exists.
            Dim test As String
            test = g_oTranslator.GetText("OUTLOOK_NOT_FOUND")
            If (test = "") Then
                test = "The application Microsoft Outlook was not found."
            End If
            MsgBox(test, MsgBoxStyle.OkOnly, "Send e-mail")
        End If
    End Sub

    ''' <summary>
    ''' Returns the short 8.3 form of an existing path from a 260-character buffer; the API's return
    ''' value is not used, so the result is whatever text the API left in the builder.
    ''' </summary>
    Public Function FShortPathName(ByRef sFileName As String) As String 'this function returns string
        Dim sTemp As New System.Text.StringBuilder(MAX_PATH)
        Dim iReturn As Integer
        iReturn = GetShortPathName(sFileName, sTemp, sTemp.Capacity)
        FShortPathName = sTemp.ToString
    End Function

    ''' <summary>
    ''' Asks whether to save, with sFile as the title or a translated "untitled" text. No sets
    ''' Cancel to False and returns False; Yes returns True with Cancel False; Cancel sets Cancel to
    ''' True and returns False. Any other answer returns False and leaves Cancel as the caller set
    ''' it.
    ''' </summary>
    Public Function AskForSaveFile(ByVal sFile As String, ByRef Cancel As Boolean) As Boolean

        Dim sText As String
        Dim ch As Short
        sText = g_oTranslator.GetText("ASK_FOR_SAVE")
        If sText = "" Then
            sText = "Do you want to save the current drawing?"
        End If
        If sFile = "" Then sFile = g_oTranslator.GetText("UNTITLED_DRAWING") : If sFile = "" Then sFile = "Untitle drawing..."

        ch = MsgBox(sText, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore, sFile)
        Select Case ch
            Case System.Windows.Forms.DialogResult.No
                Cancel = False
            Case System.Windows.Forms.DialogResult.Yes
                AskForSaveFile = True
                Cancel = False
            Case System.Windows.Forms.DialogResult.Cancel
                'User then press cancel
                Cancel = True

        End Select
    End Function

    ''' <summary>
    ''' Swaps two values through Object references; with Option Strict Off String arguments are
    ''' converted and written back, as GetUndoRedo relies on.
    ''' </summary>
    Public Sub Swap(ByRef a As Object, ByRef b As Object)
        Dim Temp As Object
        Temp = b
        b = a
        a = Temp
    End Sub

    ''' <summary>
    ''' Returns the text after the last dot, without the dot; "plan.v2.dwg" gives "dwg". A blank
    ''' name or one without a dot returns nothing. The whole string is searched, so a dot in a
    ''' folder name counts when the file name has none.
    ''' </summary>
    Public Function FParseExt(ByVal sImpFile As String) As String
        Dim i As Short
        sImpFile = RTrim(sImpFile)
        If sImpFile = "" Then Exit Function
        If InStr(sImpFile, ".") = 0 Then GoTo My_NameNoExt
        For i = Len(sImpFile) To 1 Step -1
            If Mid(sImpFile, i, 1) = "." Then FParseExt = Mid(sImpFile, i + 1) : Exit Function
        Next i
My_NameNoExt:
    End Function

    ''' <summary>
    ''' Fills the Undo and Redo captions from the undo types of the current undo and redo steps. The
    ''' undo caption is built first and kept in s1, then the redo caption is built in s2, and Swap
    ''' exchanges them so sUndoMsg gets the undo caption and sRedoMsg the redo one.
    ''' </summary>
    Public Sub GetUndoRedo(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef sUndoMsg As String, ByRef sRedoMsg As String)
        Dim uT As Cyrazo.CyrazoUndo
        Dim i As Integer
        'Conforms the Undo and Redo Captions to their functionality
        i = oCyrazo.CurrentUndo(uT)
        Dim s1, s2 As String
        s2 = ""
        ' TakeMsg leaves s2 at "" for a type it does not list.
        TakeMsg(uT, s2)
        uT = 0
        i = oCyrazo.CurrentRedo(uT)
        s1 = s2
        s2 = ""
        TakeMsg(uT, s2)
        ' Before the swap s1 holds the undo caption and s2 the redo caption; afterwards the order
        ' is reversed, matching the two assignments below.
        Swap(s2, s1)
        sUndoMsg = s2
        sRedoMsg = s1
    End Sub

    ''' <summary>
    ''' Maps an undo type to a fixed English word; types not listed leave s1 unchanged.
    ''' </summary>
    Private Sub TakeMsg(ByVal UndoType As Cyrazo.CyrazoUndo, ByRef s1 As String)

        Select Case UndoType
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_None
                s1 = "None"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Erase
                s1 = "Erase"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_UnErase
                s1 = "Unerase"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Create
                s1 = "Create"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Rotate
                s1 = "Rotate"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Mirror
                s1 = "Mirror"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Scale
                s1 = "Scale"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Move
                s1 = "Move"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Transform
                s1 = "Transform"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Zoom
                s1 = "Zoom"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Stretch
                s1 = "Stretch"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Freeze
                s1 = "Freeze"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Thaw
                s1 = "Thaw"
            Case Cyrazo.CyrazoUndo.Cyrazo_Undo_Change
                s1 = "Change"
        End Select

    End Sub

    ''' <summary>
    ''' Turns a polyline's property array into 1-based vertex arrays. The array holds one group of
    ''' six values per segment starting at index 1: start x, y, z then end x, y, z. The start of
    ''' every segment becomes a vertex and the end of the last segment is added, so n segments give
    ''' n+1 vertices. bIsClosed is set when the first and last vertex match within 0.0001 in x and
    ''' y; it is never cleared here.
    ''' </summary>
    Public Sub GetPolylineCoordinates(ByRef aProperties() As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByRef bIsClosed As Boolean = False)
        Dim i As Short
        Dim sU As Short
        Dim SmU As Short
        ' The segments are first put into head-to-tail order; when they are not, each segment's
        ' start and end are swapped in aProperties itself, so the caller's array changes.
        If IsPolylineReversed(aProperties) Then ReversePolyline(aProperties)

        ' sU is the number of segments minus one: an upper bound of 12 means two segments, so sU
        ' is 1 and the arrays get indices 0 to 3 with vertices at 1 to 3.
        sU = CShort(UBound(aProperties) / 6 - 1)
        ReDim xV(sU + 2)
        ReDim yV(sU + 2)
        ReDim zV(sU + 2)
        For i = 0 To sU
            xV(i + 1) = aProperties(6 * i + 1)
            yV(i + 1) = aProperties(6 * i + 2)
            zV(i + 1) = aProperties(6 * i + 3)
            If i = sU Then
                xV(i + 2) = aProperties(6 * i + 4)
                yV(i + 2) = aProperties(6 * i + 5)
                zV(i + 2) = aProperties(6 * i + 6)
            End If
        Next i
        ' UBound(xV) is the last filled vertex, since the arrays were sized as sU + 2.
        If FnSamePoint(xV(1), yV(1), xV(UBound(xV)), yV(UBound(xV))) = 1 Then bIsClosed = True
    End Sub
    ''' <summary>
    ''' Needs more than one segment, that is an upper bound above 6. The polyline counts as in order
    ''' when the end of the first segment (indices 4 and 5) equals the start of the second (indices
    ''' 7 and 8) exactly; any other case is reported as reversed.
    ''' </summary>
    Public Function IsPolylineReversed(ByRef aProperties() As Single) As Boolean
        If ALen(aProperties) > 6 Then
            If aProperties(4) = aProperties(7) And aProperties(5) = aProperties(8) Then
                IsPolylineReversed = False
            Else
                IsPolylineReversed = True
            End If
        Else
            IsPolylineReversed = False
        End If
    End Function
    ''' <summary>
    ''' Swaps start and end point of every segment but keeps the order of the segments, then
    ''' replaces aProperties with the new array; index 0 of the result is 0.
    ''' </summary>
    Public Sub ReversePolyline(ByRef aProperties() As Single)
        Dim sU As Short
        Dim kos As Short
        Dim tPoints() As Single
        ReDim tPoints(UBound(aProperties))
        sU = CShort(UBound(aProperties) / 6 - 1)
        For kos = 0 To sU
            tPoints(6 * kos + 4) = aProperties(6 * kos + 1)
            tPoints(6 * kos + 5) = aProperties(6 * kos + 2)
            tPoints(6 * kos + 6) = aProperties(6 * kos + 3)
            tPoints(6 * kos + 1) = aProperties(6 * kos + 4)
            tPoints(6 * kos + 2) = aProperties(6 * kos + 5)
            tPoints(6 * kos + 3) = aProperties(6 * kos + 6)
        Next kos
        aProperties = VB6.CopyArray(tPoints)
    End Sub

    ''' <summary>
    ''' Splits a flat 1-based array of x, y, z triples into 1-based vertex arrays; an upper bound of
    ''' 9 gives three vertices at indices 1 to 3, with index 0 unused.
    ''' </summary>
    Public Sub GetShapeCoordinates(ByRef aProperties() As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single)


        Dim i As Short
        Dim sU As Short
        sU = CShort(UBound(aProperties) / 3)
        ReDim xV(sU)
        ReDim yV(sU)
        ReDim zV(sU)
        For i = 0 To sU - 1
            xV(i + 1) = aProperties(3 * i + 1)
            yV(i + 1) = aProperties(3 * i + 2)
            zV(i + 1) = aProperties(3 * i + 3)
        Next i
    End Sub

    ''' <summary>
    ''' Splits a path into folder, file name without extension, and extension. The extension keeps
    ''' its leading dot, as Path.GetExtension returns it, and the folder has no trailing separator.
    ''' Errors are skipped, leaving the outputs as they were.
    ''' </summary>
    Public Sub ParsePath(ByRef sFullPath As String, ByRef sFolderPath As String, ByRef sFileName As String, ByRef sExtension As String)
        'ERRHND
        On Error Resume Next
        ' A folder written with backslashes is a folder here too.
        Dim sPath As String = sFullPath.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        sFileName = System.IO.Path.GetFileNameWithoutExtension(sPath)
        sExtension = System.IO.Path.GetExtension(sPath)
        sFolderPath = System.IO.Path.GetDirectoryName(sPath)
    End Sub


    ''' <summary>
    ''' The end year comes from the clock at each call.
    ''' </summary>
    Public Function GetCopyright() As String '$Change LedTopic.ini too
        Return "Copyright © 1993-" & DateAndTime.Year(Now) & vbCrLf & " Weldelia Software LTD"
    End Function

    ''' <summary>
    ''' Adds one placeholder text per image so the combo box has as many items as the image list;
    ''' the owner-draw mode means the form's draw handler must paint the images. Items are appended,
    ''' so a second call on the same combo doubles them.
    ''' </summary>
    Public Sub FillPictureCombo(ByVal oOwnerCombo As System.Windows.Forms.ComboBox, ByVal pic As System.Windows.Forms.ImageList)
        Dim aItems(pic.Images.Count - 1) As String
        Dim i As Integer
        For i = 0 To pic.Images.Count - 1
            aItems(i) = "Item " + i.ToString()
        Next i
        oOwnerCombo.Items.AddRange(aItems)
        oOwnerCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        oOwnerCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        oOwnerCombo.MaxDropDownItems = pic.Images.Count
    End Sub
    ''' <summary>
    ''' Splits sString on the one-character delimiter sDel into sArr from index 1 and returns the
    ''' count. Empty pieces between two delimiters are kept as empty strings: "a,,b" gives "a", "",
    ''' "b" and returns 3. An empty input leaves sArr with only index 0 and returns 0.
    ''' </summary>
    Public Function GetToken(ByRef sString As String, ByRef sArr() As String, ByRef sDel As String) As Integer

        Dim sTmp As String

        sTmp = sString
        Dim j As Integer
        If Len(sTmp) = 0 Then ReDim sArr(0) : Exit Function
        ' A closing delimiter is appended when missing, so the last piece is found like the
        ' others.
        If Right$(sTmp, 1) <> sDel Then sTmp = sTmp & sDel
        Dim lFoundLoc As Integer = 1
        Dim tloc As Integer = 1
        Do Until lFoundLoc = 0
            lFoundLoc = InStr(tloc, sTmp, sDel)
            If lFoundLoc Then
                j = j + 1
                ReDim Preserve sArr(j)
                ' Two delimiters in a row give an empty entry instead of being skipped.
                If lFoundLoc > tloc Then
                    sArr(j) = Mid$(sTmp, tloc, lFoundLoc - tloc)
                Else
                    sArr(j) = vbNullString
                End If
                tloc = lFoundLoc + 1
            End If
        Loop
        GetToken = j
    End Function
    ''' <summary>
    ''' Unlike GetToken, the result is 0-based and maxItems receives the number of elements, not the
    ''' upper bound.
    ''' </summary>
    Public Function ATokenC(ByVal src As String, ByVal delim As String, ByRef maxItems As Integer) As String()
        Dim results() As String

        results = Split(src, delim)
        maxItems = results.Length
        ATokenC = results
    End Function
    ''' <summary>
    ''' Splits the command line on double quotes, or on single quotes if there are none. Without any
    ''' quotes it splits on spaces. Blank pieces between quoted parts are dropped. The result
    ''' is 1-based with index 0 unused, and sTmp holds at most MaxArgs arguments.
    ''' </summary>
    Public Function GetCommandLine(Optional ByRef MaxArgs As Object = Nothing) As Object
        Dim sCommandLine As String
        Dim i As Short
        Dim sDelim As String
        If IsNothing(MaxArgs) = True Then MaxArgs = 10
        Dim sTmp(CInt(MaxArgs)) As String
        Dim sArgs() As String
        Dim n As Short
        Dim nArgs As Short
        'Get the command line
        sCommandLine = Microsoft.VisualBasic.Command()
        ' Double quotes win over single quotes. For the line "C:\a b.dwg" /x the pieces are "",
        ' "C:\a b.dwg" and " /x"; the empty one is dropped, so the result holds "C:\a b.dwg" at
        ' index 1 and " /x", with its leading space, at index 2.
        If (InStr(sCommandLine, Chr(34)) > 0) Then sDelim = Chr(34) Else If (InStr(sCommandLine, Chr(39)) > 0) Then sDelim = Chr(39) Else sDelim = " "

        If Len(sDelim) > 0 Then
            n = GetToken(sCommandLine, sArgs, sDelim)
            nArgs = 0
            'Loop through the returned array and load the passed argument array
            For i = 1 To n
                'Load into the return array
                If Len(Trim(sArgs(i))) > 0 Then
                    nArgs = nArgs + 1
                    sTmp(nArgs) = sArgs(i)
                End If
            Next i
        End If
        ' The array is cut to the number of arguments found, so its upper bound equals the
        ' argument count.
        ReDim Preserve sTmp(nArgs)
        'Load the return value with the array that holds the argument values
        GetCommandLine = VB6.CopyArray(sTmp)
    End Function

    ''' <summary>
    ''' Overwrites one character at each position where a1 occurs with the first character of a2,
    ''' scanning left to right; GetTempFile uses it to turn NUL padding into spaces.
    ''' </summary>
    Public Sub ChangeChar(ByRef kh As String, ByRef a1 As String, ByRef a2 As String)
        Dim lokos As Integer
        Dim j As Integer
        lokos = 1
        j = 1
        While lokos
            lokos = InStr(j, kh, a1)
            If lokos Then
                Mid$(kh, lokos, 1) = a2
                j = lokos + 1
            End If
        End While

    End Sub
    ''' <summary>
    ''' Opens the compiled help file for the current language,
    ''' "&lt;assembly&gt;-&lt;g_Language&gt;.chm" in g_sOptDir\Help, falling back to the ENG file.
    ''' Without either file nothing happens. A topic is shown only when sTopicID is found in
    ''' g_CYRAZOCommandCaption; otherwise, and for an empty topic or "HELP", the page HOME.htm is
    ''' opened.
    ''' </summary>
    Public Sub ShowHelp(ByRef phWnd As Integer, Optional ByVal sTopicID As String = "")
        Dim sHelpFile As String
        Dim FirstCol As Object
        Dim SecondCol As Object
        Dim FileType As Short
        Dim DoIt As Boolean
        Dim arrayPosition As Integer
        sHelpFile = g_sOptDir & "Help\" & My.Application.Info.AssemblyName & "-" & g_Language & ".chm"
        If Not IsFile(sHelpFile) Then
            sHelpFile = g_sOptDir & "Help\" & My.Application.Info.AssemblyName & "-ENG.chm"
        End If
        If IsFile(sHelpFile) Then
            If sTopicID <> "" And sTopicID <> "HELP" Then

                FirstCol = g_CYRAZOCommandCaption
                SecondCol = sTopicID
                FileType = 0
                DoIt = True
                ' AScan is called with start index 0 and text comparison, so the match ignores
                ' case; the Object copies are written back to sTopicID and the caption list
                ' afterwards.
                arrayPosition = AScan(FirstCol, SecondCol, FileType, DoIt)
                sTopicID = SecondCol
                g_CYRAZOCommandCaption = FirstCol
                If arrayPosition > -1 Then
                    ' Several commands share one help page: the four direction commands use
                    ' DULR.htm, the ortho and zoom undo variants their common page, and so on.
                    Select Case sTopicID
                        Case "UP", "DOWN", "LEFT", "RIGHT"
                            sTopicID = "DULR"
                        Case "ORTHO", "ORTHO_ON", "ORTHO_OFF"
                            sTopicID = "ORTHO"
                        Case "PGDN", "PGUP", "PGLEFT", "PGRIGHT"
                            sTopicID = "PG"
                        Case "ZOOMUNDO_ON", "ZOOMUNDO_OFF"
                            sTopicID = "ZOOMUNDO"
                        Case "CHANGE_3DELEVATION", "CHANGE_3DHEIGHT"
                            sTopicID = "CHANGE_3D"
                    End Select
                    HtmlHelp(phWnd, sHelpFile, HH_DISPLAY_TOPIC, sTopicID & ".htm")
                Else
                    HtmlHelp(phWnd, sHelpFile, HH_DISPLAY_TOPIC, "HOME.htm")
                End If

            Else

                HtmlHelp(phWnd, sHelpFile, HH_DISPLAY_TOPIC, "HOME.htm")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one trailing backslash when missing; "C:\a" gives "C:\a\", and an empty path stays
    ''' empty.
    ''' </summary>
    Public Function NormalizePath(ByRef sPath As String) As String
        NormalizePath = sPath
        If Len(sPath) = 0 Then Exit Function
        If Right(sPath, 1) <> "\" Then NormalizePath = sPath & "\"
    End Function
    ''' <summary>
    ''' Removes one trailing backslash if present; "C:\a\" gives "C:\a", and an empty path stays
    ''' empty.
    ''' </summary>
    Public Function DeNormalizePath(ByRef sPath As String) As String
        DeNormalizePath = sPath
        If Len(sPath) = 0 Then Exit Function
        If Right$(sPath, 1) = "\" Then DeNormalizePath = Mid(sPath, 1, Len(sPath) - 1)
    End Function
    ''' <summary>
    ''' Returns a new temporary file name in PathName, or in the system temp folder when none is
    ''' given. With 0 as the unique number, GetTempFileName also creates the empty file, so callers
    ''' delete it when done.
    ''' </summary>
    Public Function GetTempFile(Optional ByRef Prefix As String = "", Optional ByRef PathName As String = "") As String
        'Generates a temporary file using the GetTempFileName API function
        Dim sTmpFile As String
        Dim i As Short

        If Prefix = "" Then Prefix = ""
        If PathName = "" Then PathName = GetTempDir()
        ' The API writes a NUL-terminated name into this 260-character buffer; the NULs are then
        ' turned into spaces and cut off with RTrim.
        sTmpFile = New String(Chr(0), MAX_PATH)

        GetTempFileName(PathName, Prefix, 0, sTmpFile)
        ChangeChar(sTmpFile, Chr(0), Chr(&H20S))
        GetTempFile = RTrim(sTmpFile)

    End Function
    ''' <summary>
    ''' Returns the system temp folder with a trailing backslash, or nothing when GetTempPath
    ''' returns 0.
    ''' </summary>
    Public Function GetTempDir() As String
        Dim TemP As String
        Dim lRet As Integer 'Length of return buffer
        Dim sTmp As String 'Returned Path

        TemP = New String(Chr(0), MAX_PATH)
        lRet = GetTempPath(MAX_PATH, TemP)
        If lRet Then
            sTmp = Left$(TemP, lRet)

            GetTempDir = NormalizePath(sTmp)
            'Should be similar to this:
            'C:\windows\temp

        End If
    End Function
    ''' <summary>
    ''' Deletes a file with Kill, which also accepts wildcards; a missing file or any other error is
    ''' ignored.
    ''' </summary>
    Public Sub DeleteFile(ByRef sFile As String)
        'ERRHND
        'Just in case
        On Error Resume Next

        Kill(sFile)
    End Sub

    ''' <summary>
    ''' Opens an address through explorer.exe. Any double quotes in the address are removed before
    ''' it is wrapped in quotes, so it stays one argument; errors are ignored and hwnd is not used.
    ''' </summary>
    Public Sub OpenWeb(ByRef sWebAddr As String, ByRef hwnd As Integer)
        On Error Resume Next
        If Len(sWebAddr) = 0 Then Exit Sub
        Dim dummy As Double
        dummy = Shell("explorer.exe " & Chr(&H22S) & sWebAddr.Replace("""", "") & Chr(&H22S), AppWinStyle.NormalFocus)
    End Sub
    ''' <summary>
    ''' Copies the four bytes of myLong, in memory order, into a1 to d1; the function itself returns
    ''' no value.
    ''' </summary>
    Public Function LongToBytes(ByRef myLong As Integer, ByRef a1 As Byte, ByRef b1 As Byte, ByRef c1 As Byte, ByRef d1 As Byte)
        CopyMemory(VarPtr(a1), VarPtr(myLong), 1)
        CopyMemory(VarPtr(b1), VarPtr(myLong) + 1, 1)
        CopyMemory(VarPtr(c1), VarPtr(myLong) + 2, 1)
        CopyMemory(VarPtr(d1), VarPtr(myLong) + 3, 1)
    End Function

    ''' <summary>
    ''' For a colour built with RGB, red is the lowest byte, so RGB(255, 128, 0) gives
    ''' "RGB(255,128,0)"; the high byte is ignored.
    ''' </summary>
    Public Function GetRGBString(ByRef lClr As Integer) As String
        Dim ra1 As Byte
        Dim gb1 As Byte
        Dim bg1 As Byte
        Dim rr1 As Byte
        LongToBytes(lClr, ra1, gb1, bg1, rr1)
        GetRGBString = "RGB(" & ra1 & "," & gb1 & "," & bg1 & ")"
    End Function

    ''' <summary>
    ''' Returns the common value of iArr(1) to iArr(UBound), or iDef when they differ; index 0 is
    ''' ignored. An upper bound of 0, or an array UBound cannot read (sU stays 0 under Resume Next),
    ''' returns iDef. For 3, 3, 4 the result is iDef; for 3, 3, 3 it is 3.
    ''' </summary>
    Public Function SameValueInteger(ByRef iArr() As Short, ByRef iDef As Short) As Short
        On Error Resume Next
        Dim i As Integer
        Dim sU As Integer
        Dim sN As Short
        sU = UBound(iArr)
        If sU = 0 Then
            sN = iDef
        ElseIf sU = 1 Then
            sN = iArr(1)
        Else
            sN = iArr(1)
            For i = 2 To sU
                If iArr(i) <> sN Then SameValueInteger = iDef : Exit Function
            Next i
        End If
        SameValueInteger = sN
    End Function

    ''' <summary>
    ''' Same rule as SameValueInteger for Single arrays; values are compared exactly, without
    ''' tolerance.
    ''' </summary>
    Public Function SameValueSingle(ByRef iArr() As Single, ByRef iDef As Single) As Single
        On Error Resume Next
        Dim i As Integer
        Dim sU As Integer
        Dim sN As Single
        sU = UBound(iArr)
        If sU = 0 Then
            sN = iDef
        ElseIf sU = 1 Then
            sN = iArr(1)
        Else
            sN = iArr(1)
            For i = 2 To sU
                If iArr(i) <> sN Then SameValueSingle = iDef : Exit Function
            Next i
        End If
        SameValueSingle = sN
    End Function


    ''' <summary>
    ''' Builds a closed vertex list from a polyline's six-value segment groups at index 1. One
    ''' segment whose ends differ becomes start, end, start. For more segments, each segment's start
    ''' becomes a vertex and must match the previous segment's end within 0.0001, otherwise False is
    ''' returned; the first vertex is then repeated at the end unless it already matches the last.
    ''' Segments A-B, B-C, C-A give A, B, C, A. No segments, or one segment with equal ends, return
    ''' False.
    ''' </summary>
    Public Function GetCyrazoPolyLineVertices(ByRef xyz() As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single) As Boolean
        Dim kos As Integer
        Dim g As Integer
        Dim sU As Integer
        sU = UboundSngX(xyz)
        ' UboundSngX returns 0 for an unreadable array, which makes g 0 and ends the method with
        ' False.
        g = sU / 6
        If g = 0 Then Exit Function
        If g = 1 Then
            If FnSamePoint(xyz(1), xyz(2), xyz(4), xyz(5)) = 1 Then
                Exit Function
            End If
            ReDim xV(3)
            ReDim yV(3)
            ReDim zV(3)
            xV(1) = xyz(1)
            yV(1) = xyz(2)
            zV(1) = xyz(3)
            xV(2) = xyz(4)
            yV(2) = xyz(5)
            zV(2) = xyz(6)
            xV(3) = xyz(1)
            yV(3) = xyz(2)
            zV(3) = xyz(3)
        Else
            ReDim xV(g)
            ReDim yV(g)
            ReDim zV(g)

            For kos = 1 To g
                sU = (kos - 1) * 6
                xV(kos) = xyz(sU + 1)
                yV(kos) = xyz(sU + 2)
                zV(kos) = xyz(sU + 3)

                If kos > 1 Then
                    ' xyz(sU - 2) and xyz(sU - 1) are the end x and y of the previous segment,
                    ' whose group starts at sU - 6.
                    If FnSamePoint(xV(kos), yV(kos), xyz(sU - 2), xyz(sU - 1)) = 0 Then
                        GetCyrazoPolyLineVertices = False : Exit Function
                    End If
                End If
            Next kos
            If FnSamePoint(xV(1), yV(1), xV(g), yV(g)) = 0 Then
                kos = g + 1
                ReDim Preserve xV(kos)
                ReDim Preserve yV(kos)
                ReDim Preserve zV(kos)
                xV(kos) = xV(1)
                yV(kos) = yV(1)
                zV(kos) = zV(1)
            End If
        End If
        GetCyrazoPolyLineVertices = True
    End Function
    ''' <summary>
    ''' The UboundXxxX helpers return the upper bound or 0 when UBound fails, so an empty array
    ''' cannot be told apart from one with only index 0; ALen returns -1 instead.
    ''' </summary>
    Public Function UboundVarX(ByRef a() As Object) As Integer
        On Error GoTo L0
        UboundVarX = UBound(a)
        Exit Function
L0:
    End Function
    Public Function UboundLngX(ByRef a() As Integer) As Integer
        On Error GoTo L0
        UboundLngX = UBound(a)
        Exit Function
L0:
    End Function
    Public Function UboundSngX(ByRef a() As Single) As Integer
        On Error GoTo L0
        UboundSngX = UBound(a)
        Exit Function
L0:
    End Function
    Public Function UboundByteX(ByRef a() As Byte) As Integer
        On Error GoTo L0
        UboundByteX = UBound(a)
        Exit Function
L0:
    End Function

    ''' <summary>
    ''' The upper bound is converted to Short, so callers get a 16-bit count.
    ''' </summary>
    Public Function UboundStrX(ByRef sArray() As String) As Short
        On Error GoTo L0
        UboundStrX = CShort(UBound(sArray))
        Exit Function
L0:
    End Function
    Public Function UboundIntX(ByRef sArray() As Short) As Short
        On Error GoTo L0
        UboundIntX = CShort(UBound(sArray))
        Exit Function
L0:
    End Function
    ''' <summary>
    ''' Reduces a colour number to 0-15 before QBColor, so 17 gives the colour for 1.
    ''' </summary>
    Public Function QBColorX(ByRef clr As Short) As Integer
        Dim QBC As Short
        QBC = clr Mod &H10S
        QBColorX = QBColor(QBC)
    End Function
    ''' <summary>
    ''' Returns 1 when a is within 0.0001 of zero and 0 otherwise; FnzeroD, FnzeroM and FnzeroS do
    ''' the same with 0.000001, 0.001 and 0.00001.
    ''' </summary>
    Public Function Fnzero(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.0001 Then Fnzero = 1 Else Fnzero = 0
    End Function

    Public Function FnzeroD(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.000001 Then FnzeroD = 1 Else FnzeroD = 0
    End Function

    Public Function FnzeroM(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.001 Then FnzeroM = 1 Else FnzeroM = 0
    End Function

    Public Function FnzeroS(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.00001 Then FnzeroS = 1 Else FnzeroS = 0
    End Function


    ''' <summary>
    ''' Points are the same when x and y each differ by less than 0.001; z is not compared.
    ''' FnSamePoint below uses 0.0001 and returns 1 or 0 as a Single.
    ''' </summary>
    Public Function FnSamePointM(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Single
        If FnzeroM(xa1 - xb1) = 1 And FnzeroM(ya1 - yb1) = 1 Then FnSamePointM = 1 Else FnSamePointM = 0
    End Function
    Public Function FnSamePoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Single
        If Fnzero(xa1 - xb1) = 1 And Fnzero(ya1 - yb1) = 1 Then FnSamePoint = 1 Else FnSamePoint = 0
    End Function
    ''' <summary>
    ''' Exact comparison without tolerance, returning a Boolean.
    ''' </summary>
    Public Function fSamePoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Boolean
        If xa1 = xb1 And ya1 = yb1 Then
            fSamePoint = True
        Else
            fSamePoint = False
        End If
    End Function
    ''' <summary>
    ''' Lists the files matching ThisPath &amp; Filter_Renamed into FileList from index 1 and
    ''' returns the count. ThisPath is joined directly, so it must end with a backslash. Two Dir
    ''' passes are made, one to count and one to fill.
    ''' </summary>
    Public Function GetFiles(ByRef FileList() As String, ByRef ThisPath As String, ByRef Filter_Renamed As String) As Integer
        On Error Resume Next
        Dim nF As Integer
        Dim strItem As String
        Dim k As Integer

        k = 0
        strItem = Dir((ThisPath & Filter_Renamed))

        Do While strItem <> vbNullString
            k = k + 1
            strItem = Dir()
        Loop
        GetFiles = k
        ' The second pass must find the same files as the first; a file added in between would go
        ' past the array size.
        ReDim FileList(k)
        k = 0
        strItem = Dir((ThisPath & Filter_Renamed))

        Do While strItem <> vbNullString
            k = k + 1
            FileList(k) = strItem
            strItem = Dir()
        Loop
    End Function


    Public Function BrowseFolders(ByRef FormObject As System.Windows.Forms.Form, ByRef sMessage As String) As String
    End Function
    ''' <summary>
    ''' Appends a backslash unless the path already ends with one; an empty string stays empty,
    ''' since InStrRev and Len are both 0.
    ''' </summary>
    Public Sub AddSlash(ByRef Directory As String)
        If Microsoft.VisualBasic.InStrRev(Directory, "\") <> Len(Directory) Then
            Directory = Directory + "\"
        End If
    End Sub
    ''' <summary>
    ''' Registers the file type in HKEY_CLASSES_ROOT: the ProgID "CYRAZO-CAD" gets the program's
    ''' first icon, an open command that passes the file as a quoted "%1", and a description, and
    ''' the extension ".AVX" points to that ProgID. Writing there needs the right to change
    ''' HKEY_CLASSES_ROOT; there is no error handler, so a failure raises an exception to the
    ''' caller.
    ''' </summary>
    Public Sub Associate()
        Dim NewKey As String
        Dim RG As RegistryKey
        RG = Registry.ClassesRoot.CreateSubKey("CYRAZO-CAD\DefaultIcon")
        NewKey = My.Application.Info.DirectoryPath + "\" + My.Application.Info.AssemblyName + ".exe,0"
        RG.SetValue("", NewKey)
        RG.Close()
        RG = Registry.ClassesRoot.CreateSubKey("CYRAZO-CAD\Shell\Open\Command")
        NewKey = Chr(34) + My.Application.Info.DirectoryPath + "\" + My.Application.Info.AssemblyName + ".exe" + Chr(34) + " " + Chr(34) + "%1" + Chr(34)
        RG.SetValue("", NewKey)
        RG.Close()
        RG = Registry.ClassesRoot.CreateSubKey("CYRAZO-CAD")
        NewKey = "CYRAZO-CAD Drawing File"
        RG.SetValue("", NewKey)
        RG.Close()
        ' Registry key names are not case-sensitive, so DisAssociate's ".avx" refers to this same
        ' key.
        RG = Registry.ClassesRoot.CreateSubKey(".AVX")
        NewKey = "CYRAZO-CAD"
        RG.SetValue("", NewKey)
        RG.Close()
    End Sub
    ''' <summary>
    ''' Removes the keys written by Associate. Both delete calls raise an exception when the key
    ''' does not exist, so calling this without a prior Associate fails.
    ''' </summary>
    Public Sub DisAssociate()
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CYRAZO-CAD")
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(".avx")
    End Sub
    ''' <summary>
    ''' Loads every add-on listed as a "*.INF" file in g_AddOnsDir. The file name without its
    ''' four-character extension is the add-on key and the COM class prefix: "Plot.INF" creates
    ''' "Plot.cMain". Each object gets the language and serial number, then its name, description
    ''' and command are stored in 1-based arrays sized by the file count. Returns the count of INF
    ''' files, including add-ons that failed.
    ''' </summary>
    Public Function LoadAAddOns(ByRef sAddOnNames() As String, ByRef sAddOnDescriptions() As String, ByRef sAddOnKeys() As String, ByRef sCommands() As String, ByRef AddOnsStatus() As String) As Integer
        'ERRHND
        On Error GoTo L0
        Dim bAddOnFailed As Boolean
        Dim i As Integer
        Dim VarAddon As Object
        Dim FirstPartOfClass As String
        Dim s1 As String 'type
        Dim s2 As String 'link
        Dim s3 As String 'command
        Dim s4 As String 'status
        Dim s7 As String 'copyright
        Dim sFiles() As String
        Dim sA As String
        Dim nF As Integer 'number of all INF files
        ' GetFiles fills sFiles from index 1, which the loop below keeps.
        nF = GetFiles(sFiles, g_AddOnsDir, "*.INF")

        ReDim AddOnsStatus(nF)
        ReDim sAddOnNames(nF)
        ReDim sAddOnDescriptions(nF)
        ReDim sAddOnKeys(nF)
        ReDim sCommands(nF)
        For i = 1 To nF
            bAddOnFailed = False
            FirstPartOfClass = Mid(sFiles(i), 1, Len(sFiles(i)) - 4)
            sFiles(i) = FirstPartOfClass
            s4 = GetAddOnStatus(FirstPartOfClass)
            ' If the object cannot be created, each following property access also fails and
            ' resumes at the next line, so the entries stay empty and the add-on is marked as
            ' failed.
            VarAddon = CreateObject(FirstPartOfClass & ".cMain")
            VarAddon.m_Language = g_Language
            VarAddon.m_SerialNumber = g_SerialNumber
            sAddOnDescriptions(i) = VarAddon.DLL_Description
            sAddOnNames(i) = VarAddon.DLL_Name
            sAddOnKeys(i) = FirstPartOfClass
            s2 = VarAddon.DLL_Link
            sCommands(i) = VarAddon.DLL_Command
            s1 = VarAddon.DLL_Type
            s7 = VarAddon.DLL_Copyright
            ' "2" marks an add-on that raised an error; otherwise the status comes from
            ' Add-Ons.ini.
            If bAddOnFailed = True Then
                AddOnsStatus(i) = "2"
            Else
                AddOnsStatus(i) = s4
            End If
            VarAddon = Nothing
        Next i

        LoadAAddOns = nF
        Exit Function
' Any error sets the flag and Resume Next continues with the next statement, so one bad add-on
' does not stop the loop.
L0:
        bAddOnFailed = True
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the add-on's entry from the [Status] section of Add-Ons.ini in g_AddOnsDir; "1" is
    ''' returned when there is no entry.
    ''' </summary>
    Public Function GetAddOnStatus(ByRef sAddOn As String) As String

        Dim oIni As cIni
        Dim sFile As String
        sFile = g_AddOnsDir & "Add-Ons.ini"
        oIni = New cIni
        With oIni
            .IniRegister(sFile, "", 0)
            .SetSection("Status")
            GetAddOnStatus = oIni.GetString(sAddOn, "1")
            .IniFlushCache()
        End With
        oIni = Nothing
    End Function
    ''' <summary>
    ''' Returns the bare file name: the folder up to the last backslash and the extension from the
    ''' last dot are removed, so "C:\dir\plan.v2.dwg" gives "plan.v2". A name that starts with its
    ''' only dot, such as ".cfg", gives an empty result.
    ''' </summary>
    Public Function sTrimFileName(ByVal sFile As String) As String
        Dim i As Single
        Dim BlatFound As Single
        ' takes the filename out of the full pathname
        sFile = Trim$(sFile)
        If Len(sFile) = 0 Then Exit Function
        BlatFound = 0 : i = 1
        ' InstrLast is told to start at position 1 and returns 0 when there is no backslash.
        Call InstrLast(i, sFile, "\", BlatFound)
        If Not BlatFound = 0 Then
            sFile = Mid(sFile, BlatFound + 1, Len(sFile) - CInt(BlatFound))
        End If

        BlatFound = 0 : i = 1
        'now find and drop the last "." if any
        Call InstrLast(i, sFile, ".", BlatFound)
        If Not BlatFound = 0 Then
            If BlatFound = 1 Then
                sFile = vbNullString
            Else
                sFile = Mid(sFile, 1, BlatFound - 1)
            End If
        End If

        sTrimFileName = sFile
    End Function
    ''' <summary>
    ''' Sets aplast to the position of the last fCh in keim, searching from apo (0 is treated as 1);
    ''' it stays 0 when there is no match or either string is empty. Comparison is binary, so case
    ''' matters.
    ''' </summary>
    Public Sub InstrLast(ByRef apo As Single, ByRef keim As String, ByRef fCh As String, ByRef aplast As Single)
        Dim i As Single
        Dim lok As Integer
        i = 1 : aplast = 0
        If Len(keim) = 0 Or Len(fCh) = 0 Then Exit Sub

        lok = apo
        If lok = 0 Then lok = 1

        Do Until (i = 0)
            i = Strings.InStr(lok, keim, fCh, Microsoft.VisualBasic.CompareMethod.Binary)
            If i = 0 Then Exit Do
            aplast = i
            lok = i + 1
        Loop

    End Sub

    Public Function SystemDirectory() As String
        SystemDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)
    End Function
    ''' <summary>
    ''' RmDir removes only an empty folder; errors, such as a folder that still has files, are
    ''' ignored.
    ''' </summary>
    Public Sub RemoveDirectory(ByRef sDir As String)

        If Len(sDir) = 0 Then Exit Sub
        On Error Resume Next

        RmDir((sDir))
    End Sub

    ''' <summary>
    ''' Creates the folder after one trailing backslash is removed; the result is whether the folder
    ''' exists afterwards, so a folder that already existed also returns True.
    ''' </summary>
    Public Function MakeDirectory(ByRef myDir As String) As Boolean
        On Error Resume Next

        Dim p3 As String
        p3 = Trim(myDir)
        If Right$(p3, 1) = "\" Then p3 = Mid(p3, 1, Len(p3) - 1)
        MkDir((p3))
        MakeDirectory = IsDirectory(p3)
    End Function

    ''' <summary>
    ''' Sets the Cyrazo language and font charset from the number at the start of g_DrawingLanguage.
    ''' Val reads only the leading number, so "161 Greek CP1253 Greek", as WriteDrawingLanguageToIni
    ''' writes it, selects 161, and any text not starting with 161 or 238 resets to Latin with
    ''' charset 0.
    ''' </summary>
    Public Sub InitCyrazoLanguage(ByRef oCyrazo As Cyrazo.cCyrazo)
        If oCyrazo Is Nothing Then Exit Sub
        Dim fCharNu As Double
        fCharNu = Val(g_DrawingLanguage)
        Select Case fCharNu
            'Add new case code here according to the charset nu.
            Case 161
                oCyrazo.Language = 30  'Greek font
                oCyrazo.FontCharset = 161
            Case 238
                oCyrazo.Language = 49
                oCyrazo.FontCharset = 238
                'Central (Eastern) European (Latin 2)
            Case Else
                'In default case, reset them.
                ' Init language
                oCyrazo.Language = Cyrazo.CyrazoLanguage.Cyrazo_Language_Latin
                ' Init charset
                oCyrazo.FontCharset = 0
        End Select
    End Sub
    ''' <summary>
    ''' Writes the UI language code, trimmed and in capitals, to Language in the [Main] section of
    ''' the program's ini file; an empty code becomes "ENG". Returns True only when the ini file
    ''' exists; otherwise nothing is written.
    ''' </summary>
    Public Function WriteLanguageToIni(ByVal newlanguage As String) As Boolean
        Dim oIni As cIni
        Dim sFile As String
        sFile = g_sIniFilePath
        If newlanguage = "" Then newlanguage = "ENG"

        If IsFile(sFile) Then
            oIni = New cIni
            oIni.IniRegister(sFile, "", 0)
            oIni.SetSection("Main")
            oIni.PutString("Language", Trim(UCase(newlanguage)))
            oIni.IniFlushCache()
            oIni = Nothing
            WriteLanguageToIni = True
        End If
    End Function
    ''' <summary>
    ''' Keep these strings in step with InitCyrazoLanguage and GetFontCharset. GER maps to charset
    ''' 238. Returns False and writes nothing when the options file does not exist.
    ''' </summary>
    Public Function WriteDrawingLanguageToIni(ByVal newlanguage As String) As Boolean
        Dim oIni As cIni
        Dim sFile As String
        sFile = g_sCyrazoOptionsFile
        If newlanguage = "" Then newlanguage = "ENG"

        If IsFile(sFile) Then
            oIni = New cIni
            oIni.IniRegister(sFile, "", 0)
            oIni.SetSection("Local")
            ' Any other code, ENG included, writes the Western entry with charset 0.
            If newlanguage = "GRE" Then
                oIni.PutString("DrawingLanguage", "161 Greek CP1253 Greek")
            ElseIf newlanguage = "GER" Then
                oIni.PutString("DrawingLanguage", "238 Central (Eastern) European (Latin 2) CP1250 CE")
            Else
                oIni.PutString("DrawingLanguage", "0 Western (Latin 1)")
            End If
            oIni.IniFlushCache()
            oIni = Nothing
            WriteDrawingLanguageToIni = True
        End If
    End Function
    ''' <summary>
    ''' Cuts k to le characters or pads it up to le with the character whose code is shr; shr 0
    ''' means a dot. "AB" with le 5 and shr 32 gives "AB   ". le and shr are Objects changed in
    ''' place, so shr 0 becomes 46 for the caller too.
    ''' </summary>
    Public Sub CheckLength(ByRef k As String, ByRef le As Object, ByRef shr As Object)
        If shr = 0 Then shr = 46 'dot
        If Len(k) > le Then
            k = Mid(k, 1, le)
            Exit Sub
        Else
            k = k & New String(Chr(shr), le - Len(k))
        End If

    End Sub
    ''' <summary>
    ''' Reads the label kept in a drawing file's header. Up to the first 12000 bytes are read and
    ''' the first "]" followed by NUL from position 3 on is located; GiveMeLabel then walks back to
    ''' the "[" and returns the text between, with trailing spaces removed. A missing file or header
    ''' without the marker leaves Label empty.
    ''' </summary>
    Public Sub GetFileLabel(ByRef Bfl As String, ByRef Label As String)
        Dim lFileLength As Integer
        Dim lbuff As Integer
        Dim sHead As String
        Dim N As Short
        Dim arr() As String
        Dim bot As Single
        Dim A As Object
        Label = ""
        If Not IsFile(Bfl) Then Exit Sub
        lbuff = 12000
        lFileLength = FileLen(Bfl)
        If lFileLength < lbuff Then lbuff = lFileLength


        N = FreeFile()
        sHead = Space(lbuff)
        FileOpen(N, Bfl, OpenMode.Binary)
        FileGet(N, sHead)

        ' With no marker InStr returns 0, bot becomes 1, and GiveMeLabel exits since a position of
        ' 1 or less holds no label.
        bot = InStr(3, sHead, "]" & Chr(0))

        bot = bot + 1
        A = bot
        GiveMeLabel(sHead, A, Label)
        bot = A
        FileClose(N)
        sHead = ""
    End Sub
    ''' <summary>
    ''' Writes a new label into an existing header marker. FnExist returns nonzero for a missing
    ''' file, which ends the method. The label is padded or cut to 40 characters with spaces and
    ''' wrapped in brackets, so the 42 characters written end exactly on the existing "]". The
    ''' header is written back at the same length, so the rest of the file is unchanged.
    ''' </summary>
    Public Sub SetFileLabel(ByRef Bfl As String, ByRef Label As String)
        If FnExist(Bfl) Then Exit Sub

        Dim N As Short
        Dim lbuff As Integer
        Dim lFileLength As Integer
        Dim vav As String
        Dim p0 As Single
        Dim p1 As Single
        Dim p2 As Single
        Dim sLabel As String
        Dim l1 As Single
        lbuff = 12000
        lFileLength = FileLen(Bfl)

        If lFileLength < lbuff Then lbuff = lFileLength
        N = FreeFile()
        FileOpen(N, Bfl, OpenMode.Binary)
        Dim BitType As String
        BitType = Space(lbuff)
        FileGet(N, BitType, 1)

        ' The same marker search as GetFileLabel: the first "]" followed by NUL from position 3
        ' on.
        p2 = InStr(3, BitType, "]" & Chr(0))
        If p2 = 0 Then
            'No Label Found,we shouldn't write it there...
        Else
            sLabel = Label
            l1 = 40
            p1 = 32

            CheckLength(sLabel, l1, p1)


            sLabel = "[" & sLabel & "]"

            ' p0 is 41 characters before the "]" at p2, so the field is assumed to hold a "["
            ' there and exactly 40 characters of label.
            p0 = p2 - l1 - 1
            vav = BitType

            Mid$(vav, p0, l1 + 2) = sLabel
            BitType = LSet(vav, Len(BitType))
            FilePut(N, BitType, 1)
        End If
        FileClose(N)
        BitType = ""
        vav = ""
        sLabel = ""


    End Sub
    ''' <summary>
    ''' Reads the text between a "[" and the "]" just before position p0. On success p0 is moved to
    ''' the "[" position. Lab stays empty when p0 is 1 or less, vav is empty, the character before
    ''' p0 is not "]", or no "[" is found.
    ''' </summary>
    Public Sub GiveMeLabel(ByRef vav As String, ByRef p0 As Object, ByRef Lab As String)
        Dim lok As Integer

        Lab = ""
        If p0 <= 1 Or vav = "" Then Exit Sub

        If Mid(vav, p0 - 1, 1) <> "]" Then Exit Sub
        For lok = p0 - 1 To 1 Step -1

            If Mid(vav, lok, 1) = "[" Then
                ' With "[" at lok and "]" at p0 - 1, the label is the p0 - lok - 2 characters
                ' between them.
                Lab = Mid$(vav, lok + 1, p0 - lok - 2)
                Lab = RTrim(Lab)

                p0 = lok
                Exit Sub
            End If

        Next lok
    End Sub
    ''' <summary>
    ''' File layout: the line "CYRAZO-PAL", a version line (skipped), a count line, then three values
    ''' per colour. The count is capped at 256.
    ''' </summary>
    Public Function ReadCYRAZOPalFile(ByRef sPalFile As String, ByRef lPal() As Integer) As Boolean
        Dim i As Short
        Dim FR As Short
        Dim WB As Short
        Dim HC As Short
        On Error GoTo L0
        Dim sRead As String
        Dim iStart As Short
        Dim iTotal As Integer
        If Not IsFile(sPalFile) Then Exit Function
        iStart = FreeFile()
        FileOpen(iStart, sPalFile, OpenMode.Input)
        sRead = LineInput(iStart)
        'CHECK THAT IT IS THE REAL PAL FILE
        If UCase(Trim(sRead)) <> "CYRAZO-PAL" Then FileClose(iStart) : Exit Function
        sRead = LineInput(iStart)
        sRead = LineInput(iStart)
        iTotal = Val(sRead)
        If iTotal > 256 Then iTotal = 256
        ' Fewer than 16 entries fill the first iTotal slots of the 16 default colours, so the
        ' result still has 16 entries; a count of 3 replaces entries 0 to 2. A count of 0 or below
        ' gives the plain defaults and still returns True.
        If iTotal < &H10S Then
            GetDefaultColors(lPal)
            For i = 0 To iTotal - 1

                Input(iStart, FR)
                Input(iStart, WB)
                Input(iStart, HC)
                lPal(i) = RGB(FR, WB, HC)
            Next i
        Else
            ' From 16 entries on, the array is sized to exactly the count read.
            ReDim lPal(iTotal - 1)
            For i = 0 To iTotal - 1

                Input(iStart, FR)
                Input(iStart, WB)
                Input(iStart, HC)
                lPal(i) = RGB(FR, WB, HC)
            Next i
        End If

        ReadCYRAZOPalFile = True
        FileClose(iStart)
        Exit Function
L0:
        ' The file is closed only when a file number was obtained before the error.
        If iStart Then
            FileClose(iStart)
        End If
        ReadCYRAZOPalFile = False
    End Function
    ''' <summary>
    ''' Layout: the line "CYRAZO-FONTS", a version line, a count line, then per font a name line and a
    ''' charset value. Fewer than 8 fonts fails; more than 247 are cut. Arrays are 1-based.
    ''' </summary>
    Public Function ReadCYRAZOFonts(ByRef sFontFile As String, ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Boolean
        Dim i As Short
        On Error GoTo L1
        Dim sRead As String
        Dim iStart As Short
        Dim iTotal As Integer
        If Not IsFile(sFontFile) Then GoTo L1
        iStart = FreeFile()
        FileOpen(iStart, sFontFile, OpenMode.Input)
        sRead = LineInput(iStart)
        'CHECK THAT IT IS THE REAL FONTS FILE
        If UCase(Trim(sRead)) <> "CYRAZO-FONTS" Then
            GoTo L1
        End If
        sRead = LineInput(iStart)
        sRead = LineInput(iStart)
        iTotal = Val(sRead)
        ' The count line must hold at least 8 fonts, else the file is rejected and the arrays stay
        ' as they were.
        If iTotal < 8 Then GoTo L1
        If iTotal > &HF7S Then iTotal = &HF7S
        ReDim sFonts(iTotal)
        ReDim lFontsSet(iTotal)
        For i = 1 To iTotal
            sRead = LineInput(iStart)
            sFonts(i) = Trim(sRead)
            ' The charset is read with Input from the line after the font name.
            Input(iStart, lFontsSet(i))
        Next i
        FileClose(iStart)
        ReadCYRAZOFonts = True
        Exit Function


L1:
        If iStart Then
            FileClose(iStart)
        End If
        ReadCYRAZOFonts = False
    End Function
    ''' <summary>
    ''' Writes the format ReadCYRAZOFonts expects. Index 0 of both arrays is skipped.
    ''' </summary>
    Public Function WriteCYRAZOFonts(ByRef sFontsFile As String, ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Boolean
        On Error Resume Next
        Dim i As Integer
        Dim iTotal As Integer
        Dim iStart As Short
        ' UboundStrX returns 0 for an unreadable array or one with only index 0; then nothing is
        ' written and False is returned.
        iTotal = UboundStrX(sFonts)
        If iTotal = 0 Then Exit Function
        iStart = FreeFile()
        FileOpen(iStart, sFontsFile, OpenMode.Output)
        PrintLine(iStart, "CYRAZO-FONTS")
        PrintLine(iStart, "0100")
        PrintLine(iStart, iTotal)
        For i = 1 To iTotal
            PrintLine(iStart, sFonts(i))
            PrintLine(iStart, lFontsSet(i))
        Next i
        PrintLine(iStart)
        FileClose(iStart)
        ' The result only says that the file exists afterwards; errors while writing are skipped
        ' by Resume Next.
        WriteCYRAZOFonts = IsFile(sFontsFile)
    End Function
    ''' <summary>
    ''' Writes a 0-based palette in the layout ReadCYRAZOPalFile reads: header, version line, count,
    ''' then one line of three colour values per entry. The count is UBound + 1; the reader caps it
    ''' at 256.
    ''' </summary>
    Public Function WriteCYRAZOPalFile(ByRef sPalFile As String, ByRef lPal() As Integer) As Boolean
        Dim i As Integer
        Dim FC As Byte
        Dim WB As Byte
        Dim HC As Byte
        Dim kos As Byte
        Dim lTotal As Integer
        Dim iStart As Short
        On Error Resume Next
        lTotal = UboundLngX(lPal) + 1
        If lTotal = 0 Then Exit Function
        iStart = FreeFile()
        FileOpen(iStart, sPalFile, OpenMode.Output)
        PrintLine(iStart, "CYRAZO-PAL")
        PrintLine(iStart, "0100")
        PrintLine(iStart, lTotal)
        For i = 0 To lTotal - 1
            ' LongToBytes takes bytes in memory order, low byte first. For a value built by RGB
            ' this yields red in WB, green in HC and blue in FC. So each line is written as R, G,
            ' B, the order ReadCYRAZOPalFile reads back. The high byte is dropped.
            LongToBytes(lPal(i), WB, HC, FC, kos)
            PrintLine(iStart, WB, HC, FC)
        Next i
        PrintLine(iStart)
        FileClose(iStart)
        WriteCYRAZOPalFile = IsFile(sPalFile)
    End Function
    ''' <summary>
    ''' Fills a 16-entry palette, indices 0 to 15, and returns 15, the upper bound and not the
    ''' count.
    ''' </summary>
    Public Function GetDefaultColors(ByRef RGBColors() As Integer) As Integer
        Dim XX As Integer
        XX = &HFS
        ReDim RGBColors(XX)
        RGBColors(0) = RGB(255, 255, 255) 'W
        RGBColors(1) = RGB(255, 0, 0) 'R
        RGBColors(2) = RGB(255, 255, 0) 'Y
        RGBColors(3) = RGB(0, 255, 0) 'G
        RGBColors(4) = RGB(0, 255, 255) 'C
        RGBColors(5) = RGB(0, 0, 255) 'B
        RGBColors(6) = RGB(255, 0, 255) 'X
        RGBColors(7) = RGB(0, 0, 0) 'Blck
        RGBColors(8) = RGB(128, 128, 128) 'Dark Grey
        RGBColors(9) = RGB(192, 192, 192) 'Bright Grey
        RGBColors(10) = RGB(76, 0, 0) 'R
        RGBColors(11) = RGB(76, 19, 0) 'R
        RGBColors(12) = RGB(76, 38, 0) 'Y
        RGBColors(13) = RGB(76, 57, 0) 'Y
        RGBColors(14) = RGB(76, 76, 0) 'GB
        RGBColors(15) = RGB(57, 76, 0) 'G
        GetDefaultColors = XX
    End Function
    ''' <summary>
    ''' Reads a line style file: the header "CYRAZO-LINESTYLES", a version line that is skipped, a
    ''' count, then one style per line stored untrimmed from index 1. A count of 0 or less fails;
    ''' more than 255 are cut to 255.
    ''' </summary>
    Public Function ReadCYRAZOLineStyles(ByRef sStyleFile As String, ByRef sLineStyles() As String) As Boolean
        Dim i As Short
        On Error GoTo L1
        Dim sRead As String
        Dim iStart As Short
        Dim iTotal As Integer
        If Not IsFile(sStyleFile) Then GoTo L1
        iStart = FreeFile()
        FileOpen(iStart, sStyleFile, OpenMode.Input)
        sRead = LineInput(iStart)
        'CHECK THAT IT IS THE REAL LINESTYLES FILE
        If UCase(Trim(sRead)) <> "CYRAZO-LINESTYLES" Then GoTo L1
        sRead = LineInput(iStart)
        sRead = LineInput(iStart)
        iTotal = Val(sRead)
        If iTotal <= 0 Then GoTo L1
        If iTotal > 255 Then iTotal = 255
        ReDim sLineStyles(iTotal)
        For i = 1 To iTotal
            sRead = LineInput(iStart)
            sLineStyles(i) = sRead
        Next i
        ReadCYRAZOLineStyles = True
        FileClose(iStart)
        Exit Function
L1:
        If iStart Then
            FileClose(iStart)
        End If
        ReadCYRAZOLineStyles = False
    End Function

    ''' <summary>
    ''' Reads styles from a definition file where a line starting with "*" names a style and a
    ''' following line starting with "A" gives its pattern. Each result is the name without "*"
    ''' joined to the pattern after the "A": "*DASHED,text" then "A,.5,-.25" gives "DASHED,.5,-.25",
    ''' the "NAME,pattern" form PrepareLineStyles reads. Results are 1-based, at most 255, and the
    ''' array is cut to the count. Returns False when nothing was found or the file is missing.
    ''' </summary>
    Public Function ReadACADLineStyles(ByRef sStyleFile As String, ByRef sLineStyles() As String) As Boolean
        Dim sRead As String
        Dim iStart As Short
        Dim ls2 As String
        Dim ko As String
        Dim i As Integer
        Dim kc() As String
        If Not IsFile(sStyleFile) Then GoTo L1
        ReDim sLineStyles(255)
        ko = ","
        iStart = FreeFile()
        FileOpen(iStart, sStyleFile, OpenMode.Input)
        Do While Not EOF(iStart)
            sRead = LineInput(iStart)
            sRead = Trim(sRead)
            If Left(sRead, 1) = "*" Then
                If GetToken(sRead, kc, ko) > 0 Then
                    ' Only the part before the first comma of the header line is kept as the name.
                    ls2 = kc(1)
                    ls2 = Mid(ls2, 2)
                End If
            ElseIf Left(sRead, 1) = "A" And Len(ls2) <> 0 And InStr(sRead, "[") = 0 And InStr(sRead, "]") = 0 Then

                ' Pattern lines that mention "shx" in any case are skipped, as are those with
                ' brackets.
                If InStr(1, sRead, "shx", Microsoft.VisualBasic.CompareMethod.Text) = 0 Then
                    i = i + 1
                    sLineStyles(i) = ls2 & Trim(Mid(sRead, 2, Len(sRead) - 1))
                    If i = 255 Then Exit Do
                End If
            End If
        Loop
        If i Then
            ReDim Preserve sLineStyles(i)
            ReadACADLineStyles = True
        End If
        FileClose(iStart)


L1:
    End Function
    Public Function WriteCYRAZOLineStyles(ByRef sStyleFile As String, ByRef sLineStyles() As String) As Boolean
        On Error Resume Next
        Dim i As Integer
        Dim iTotal As Integer
        Dim iStart As Short
        iTotal = UboundStrX(sLineStyles)
        If iTotal = 0 Then Exit Function
        iStart = FreeFile()
        FileOpen(iStart, sStyleFile, OpenMode.Output)
        PrintLine(iStart, "CYRAZO-LINESTYLES")
        PrintLine(iStart, "0100")
        PrintLine(iStart, iTotal)
        For i = 1 To iTotal
            PrintLine(iStart, sLineStyles(i))
        Next i
        PrintLine(iStart)
        FileClose(iStart)
        WriteCYRAZOLineStyles = IsFile(sStyleFile)
    End Function

    ''' <summary>
    ''' Returns the index of the first element equal to var, or -1. Strings are compared without
    ''' regard to case when fTextCompare is set; other values, and strings with fTextCompare off,
    ''' use a plain equality test. An array ALen cannot read gives -1.
    ''' </summary>
    Public Function AScan(ByRef aArray As Object, ByRef var As Object, Optional ByRef iStart As Short = 0, Optional ByRef fTextCompare As Boolean = True) As Integer
        Dim i As Integer
        AScan = -1
        For i = iStart To ALen(aArray) - 1
            If fTextCompare And VarType(var) = VariantType.String Then
                If StrComp(CStr(aArray(i)), CStr(var), CompareMethod.Text) = 0 Then AScan = i : Exit For
            Else
                If aArray(i) = var Then AScan = i : Exit For
            End If
        Next i
    End Function


    Public Function GetFontName() As String
        GetFontName = g_Font
    End Function
    ''' <summary>
    ''' Must match the charsets used in WriteDrawingLanguageToIni and InitCyrazoLanguage.
    ''' </summary>
    Public Function GetFontCharset() As Short
        Select Case g_Language
            Case Is = "GRE"
                GetFontCharset = 161
            Case Is = "GER"
                GetFontCharset = 238
            Case Else
                GetFontCharset = 0
        End Select
    End Function

    ''' <summary>
    ''' Sets the form's font to the program font and language charset, then does the same for each
    ''' control in owner.Controls. That collection holds direct children only, so controls inside
    ''' panels or group boxes keep their fonts. Errors are ignored per statement.
    ''' </summary>
    Public Sub ChangeControlsFont(ByRef owner As System.Windows.Forms.Form)
        On Error Resume Next
        owner.Font = VB6.FontChangeName(owner.Font, GetFontName())
        Dim ctrl As System.Windows.Forms.Control

        Dim oFont As System.Drawing.Font = New System.Drawing.Font(owner.Font.Name, owner.Font.Size, owner.Font.Style, owner.Font.Unit, GetFontCharset())
        owner.Font = oFont
        For Each ctrl In owner.Controls
            Dim oldFont As System.Drawing.Font
            oldFont = ctrl.Font
            oldFont = VB6.FontChangeName(oldFont, GetFontName())
            oldFont = VB6.FontChangeGdiCharSet(oldFont, GetFontCharset())
            ctrl.Font = oldFont
        Next ctrl


    End Sub

    ''' <summary>
    ''' This and AfterLoadForm set and clear the same shared flag, so each BeforeLoadForm needs a
    ''' matching AfterLoadForm or the flag stays set.
    ''' </summary>
    Public Sub BeforeLoadForm()
        g_StopToLoadOtherForm = True
    End Sub

    Public Sub AfterLoadForm()
        g_StopToLoadOtherForm = False
    End Sub

    ''' <summary>
    ''' Stores the result of IsTablet in the shared g_TouchScreenOn flag.
    ''' </summary>
    Public Sub CheckForTouchScreen()
        If IsTablet() Then g_TouchScreenOn = True Else g_TouchScreenOn = False
    End Sub


    ''' <summary>
    ''' Treats the machine as a touch device when GetSystemMetrics(86) is nonzero or the primary
    ''' screen is small. The screen height in pixels is scaled by twips per pixel and divided by
    ''' 567: 600 pixels at 15 gives 9000 / 567, about 15.9, so True; 1080 pixels gives about 28.6,
    ''' so the size alone gives False.
    ''' </summary>
    Public Function IsTablet() As Boolean
        Const SM_TABLETPC As Int32 = &H56
        Dim Result As Boolean = False
        ' 86 is the same value as the SM_TABLETPC constant declared above.
        Dim Bits As Int32 = GetSystemMetrics(86)
        Dim px As Integer = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * VB6.TwipsPerPixelY())
        Dim pArithmetic As Double = px / 567
        If pArithmetic < 16 Or Bits <> 0 Then Result = True
        Return Result
    End Function

End Module

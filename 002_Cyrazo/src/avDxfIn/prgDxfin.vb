' Reads a sequential parameter file, copies its settings into the shared state in prgGlobals and
' prgSxd, deletes the file, then runs prgSxd3.InsertDXF with the line type and font read from it
' and with zeroed layer, z-range and width values. Unless InsertDXF sets its dummy flag, the same
' path is then recreated holding only the line type string as it stands after that call.
' prgGlobals holds the paths, serial number, extension and property object shared with the rest of
' the import.
Imports VB = Microsoft.VisualBasic
Imports autocad
Imports utility
Namespace avDxfIn
Friend Module prgDxfin
    Public o_index As Integer

    ''' <summary>
    ''' Returns False without changing any state when the path is empty or names no existing file;
    ''' otherwise it returns whatever InsertDXF returns.
    ''' </summary>
    Public Function StartDxfIn(ByRef afile As String) As Boolean

        Dim slinelayer As Single
        Dim zStart As Single
        Dim zEnd As Single
        Dim optVer As Single
        Dim textW As Single
        Dim col As Short
        Dim lw As Short
        Dim fontMajor As Short
        Dim fontMinor As Short
        Dim fontHeight As Short
        Dim fontWidth As Short
        Dim fontOblique As Short
        Dim fontSlant As Short
        Dim colBack As Short

        Dim lTyp As String
        Dim lthck As Single
        Dim font As String
        Dim dummytext As String
        Dim dummy As Boolean


        If afile = vbNullString Then
            LibApi.Beep()
            Exit Function
        End If
        If Not LibFileIO.IsFile(afile) Then
            LibApi.Beep()
            Exit Function

        End If

        ' Fields are read by position, so this order must match the order the file was written in:
        ' adding or moving one field shifts every later value. File number 1 is hard-coded, so
        ' nothing else may hold that number open during the call.
        VB.FileOpen(1, afile, VB.OpenMode.Input)

        VB.Input(1, prgGlobals.file)
        VB.Input(1, prgGlobals.sDirOpt)
        VB.Input(1, prgGlobals.drive)
        VB.Input(1, prgGlobals.serialnum)
        VB.Input(1, fontMajor)
        VB.Input(1, col)
        VB.Input(1, fontMinor)
        VB.Input(1, optVer)
        Input(1, fontHeight)
        Input(1, fontWidth)
        Input(1, fontOblique)
        Input(1, fontSlant)
        Input(1, lthck)
        Input(1, font)
        Input(1, lTyp)
        Input(1, colBack)
        prgGlobals.oProp.ColorBackround = colBack
        ' This field is read as a whole line rather than with Input, so any commas in it are kept;
        ' it goes through dejikena and is then passed on to InsertDXF.
        dummytext = LineInput(1)
        LibGen.dejikena(dummytext)
        Input(1, textW)
        prgSxd.SetTextW(textW)

        ' The last two values are also whole lines; an empty or blank extension falls back to AVX.
        prgGlobals.sWorkDir = LineInput(1)
        prgGlobals.FileExt = LineInput(1)
        If Trim(prgGlobals.FileExt) = vbNullString Then
            prgGlobals.FileExt = "AVX"
        End If

        LibFileIO.FileClose(1)
        ' The input file is removed as soon as it is read, so the same path only exists again if
        ' the output below is written.
        LibFileIO.DeleteFile(afile)
        ' A zero version replaces the serial number and font values with fixed defaults; the drive
        ' is filled by driv only when it was read as empty.
        If optVer = 0 Then
            optVer = 2
            prgGlobals.serialnum = 1000
            fontMajor = 25
            fontMinor = 1
            fontHeight = 112
            fontWidth = 15
            If prgGlobals.drive = vbNullString Then LibGen.driv(prgGlobals.drive)
        End If

        ' Layer, z-range and line width always go to InsertDXF as zero, and the sxd data is reset
        ' first so nothing from an earlier import carries over.
        lw = 0
        slinelayer = 0
        zStart = 0
        zEnd = 0
        prgSxd.ResetSxdData()

        StartDxfIn = prgSxd3.InsertDXF(lTyp, slinelayer, zStart, zEnd, font, lw, dummytext, dummy)

        'dummy option
        If Not dummy Then
            VB.FileOpen(1, afile, VB.OpenMode.Output)

            VB.PrintLine(1, lTyp)

            LibFileIO.FileClose(1)
        End If

    End Function

End Module
Friend Module prgGlobals

    Public Const c_All As Short = 0
    Public Const c_Selected As Short = 1
    Public Const c_MinCyrazoColors As Short = 15
    Public Const c_MaxCyrazoColors As Short = 255
    Public Const c_MaxCyrazoLineStyles As Short = 255
    Public Const c_ApiTextDel1 As Short = 1
    Public Const c_ApiTextDel2 As Short = 2
    Public Const c_TextDel As Short = 13 'Chr(13)
    Public Const c_TextHeightFactor As Single = 0.82
    Public Const c_MinFonts As Short = 8
    Public Const c_MaxFonts As Short = 255
    Public Const c_CompanyName As String = "Weldelia Software"

    Public file As String
    Public drive As String
    Public serialnum As Integer
    ''' <summary>
    ''' Created once per process; ColorBackround is overwritten by each parameter file read in
    ''' StartDxfIn.
    ''' </summary>
    Public oProp As New cProp
    Public sDirOpt As String
    Public sWorkDir As String
    Public sDataDir As String
    Public sLibDir As String
    Public sComDir As String
    Public Properties_On As Boolean
    ''' <summary>
    ''' AnalyzeLineStyle uses this as its token buffer, so each line style parse overwrites its
    ''' contents.
    ''' </summary>
    Public sProperties() As String
    Public FileExt As String
    Public AcadVer As Integer
End Module

End Namespace

' Handles the mouse, external helper tools, plot output and temp-file cleanup for one instance,
' and reaches all shared state through arrays indexed by avIndex. Most Exec methods follow the
' same sequence. BeforeExec saves the mouse position, and KoinoComFile writes a text request file
' in sWorkDir that starts with the setcomdata fields. A helper component or ExecProgram then
' consumes that file, and its reply is read back from the same path. AfterExec then restores the
' mouse and clears the message line. Plot text is set up by SetPrintProperties and PLTTextInit,
' queued as HP-GL commands by SetPLTText, and written out and discarded by PlotExec. ClearAllData,
' TelosExe, DeleteAllTmpDirs and KillAllTemp delete files and folders under the work, library and
' system temp directories.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class cModLb1

    ''' <summary>
    ''' Backing store for avIndex. Zero means no index has been stored yet.
    ''' </summary>
    Private m_Index As Integer
    Public Property avIndex As Integer
        Get
            ' The first Get that still sees 0 copies the global o_index. After that the value only
            ' changes through Set, even if o_index later changes.
            If m_Index = 0 Then m_Index = o_index
            avIndex = m_Index
        End Get
        Set(value As Integer)
            m_Index = value
        End Set
    End Property
    
    
    ''' <summary>
    ''' Set to 1 only while kleidi runs kleidimouse, and reset to 0 afterward.
    ''' </summary>
    Private noMouse As Short
    Private grapharray() As Short
    Private parakon As Short
    Private swapexecfl As String
    Private DTextWX As Single
    ''' <summary>
    ''' Mouse position saved by BeforeExec and restored by AfterExec. A second BeforeExec before
    ''' AfterExec overwrites the saved pair.
    ''' </summary>
    Private mx As Short
    Private my_Renamed As Short
    ''' <summary>
    ''' LGrRes, ParX, ScaleMM, ParY and inchs are all filled by SetPrintProperties. ConvertText
    ''' combines them into scale factors.
    ''' </summary>
    Private LGrRes As Single
    Private ParX As Single
    Private ScaleMM As Single
    Private ParY As Single
    Private inchs As Single
    Private Notoff As Short
    Private PlotAll As Short
    Private LptNb As Single
    
    ''' <summary>
    ''' kinkEktyp is the default that CheckOverPltFiles copies into WantEktyp. WantEktyp then
    ''' selects the output extension and is written into the plot request.
    ''' </summary>
    Private kinkEktyp As Single
    Private WantEktyp As Single
    Private kindprinter As Single
    Private LandScape As Short
    Private PaperYp As Single
    Private PaperXp As Single
    Private DTextHY As Single
    ''' <summary>
    ''' The serial settings ComOn through ComStopB are fixed by SetPrintProperties and written
    ''' unchanged into the plot request.
    ''' </summary>
    Private ComOn As Short
    Private ComDataB As Short
    Private ComSpeed As Single
    Private NoPrintW As Single
    Private ComParity As String
    Private ComStopB As Single
    ''' <summary>
    ''' PLTTextInit replaces a zero PlrUnit with 0.025 before dividing by it.
    ''' </summary>
    Private PlrUnit As Single
    ''' <summary>
    ''' Pen count. SetPLTText wraps the colour attribute modulo this value, so SetPrintProperties
    ''' must have set it to a non-zero count first.
    ''' </summary>
    Private PlrPens As Short
    Private DotCom As Short
    ''' <summary>
    ''' SetPrintProperties sizes this to indexes 0..8. Only indexes 1..8 are filled and read.
    ''' </summary>
    Private PlrClr() As Short
    Private textmauro As Short
    Private monoxrv As Short
    Private textxrv As Short
    Private textll As Short
    Private textinit As Single
    Private arrfnt() As Short
    Private highf As Short
    ''' <summary>
    ''' Number of used entries in AdditionalPltLines, which are stored from index 1 upward.
    ''' SetPLTText always advances it by four.
    ''' </summary>
    Private MaxAdditionalPltLines As Integer
    Private AdditionalPltLines() As String
    ''' <summary>
    ''' Extents recorded by PLTTextInit from its arguments.
    ''' </summary>
    Private PltMaxPx As Single
    Private PltMinPx As Single
    Private PltMinPy As Single
    Private PltMaxPy As Single
    
    ''' <summary>
    ''' Created in the constructor. PLTTextInit configures it and SetPLTText uses it to convert
    ''' points to plotter units.
    ''' </summary>
    Private oZoom As cZoom
    
    ''' <summary>
    ''' A MouseType of 5000 puts the instance at the fixed position (8,16) and installs nothing. An
    ''' answer of -1 from mouseinstall keeps the current type and calls MouseNow. Any other answer
    ''' switches to type 5000 at (8,16), after which the other mouse wrappers in this class no
    ''' longer call gMouse.
    ''' </summary>
    Public Sub Mouseins()
        If oDim(avIndex).MouseType = 5000 Then
            oDim(avIndex).AvMouseX = 8
            oDim(avIndex).AvMouseY = 16
            Exit Sub
        End If
        Dim Ans As Short
        mouseinstall(Ans)
        Dim MenNowUnusable As Short
        If Ans = -1 Then
            ' The parenthesised argument passes a copy, so anything MouseNow writes into
            ' MenNowUnusable is discarded.
            oModSxd1(avIndex).MouseNow((MenNowUnusable))
        Else
            oDim(avIndex).AvMouseX = 8
            oDim(avIndex).AvMouseY = 16
            oDim(avIndex).MouseType = 5000
        End If
    End Sub
    
    
    ''' <summary>
    ''' Converts the stored pixel position to 1-based character cells using the cell sizes from
    ''' scrparametr, flooring with Int. For example, AvMouseX 20 with ax 8 gives column Int(2.5)+1 =
    ''' 3.
    ''' </summary>
    Public Sub mousegetxy(ByRef tx As Short, ByRef ty As Short)
        Dim ax As Single
        Dim ay As Short
        Dim zz As Integer
        scrparametr(screenmode, ay, ax, zz)
        tx = Int(oDim(avIndex).AvMouseX / ax) + 1
        ty = Int(oDim(avIndex).AvMouseY / ay) + 1
    End Sub
    
    ''' <summary>
    ''' m1 is passed without parentheses, so gMouse can write its reply back to the caller. With
    ''' MouseType 5000 the caller's value is left untouched.
    ''' </summary>
    Public Sub mouseinstall(ByRef m1 As Short)
        If oDim(avIndex).MouseType <> 5000 Then
            m1 = 0
            oModCyrazo(avIndex).gMouse(m1, (0), (0), (0), (True))
        End If
    End Sub
    
    ''' <summary>
    ''' mouseshow, mousehide and mouseput each forward a different function code to gMouse, and only
    ''' when MouseType isn't 5000. mouseput also sends the stored AvMouseX and AvMouseY.
    ''' </summary>
    Public Sub mouseshow()
        If oDim(avIndex).MouseType <> 5000 Then
            oModCyrazo(avIndex).gMouse((1), (0), (0), (0), (True))
        End If
    End Sub
    
    Public Sub mousehide()
        If oDim(avIndex).MouseType <> 5000 Then
            oModCyrazo(avIndex).gMouse((2), (0), (0), (0), (True))
        End If
    End Sub
    
    Public Sub mouseput()
        If oDim(avIndex).MouseType <> 5000 Then
            oModCyrazo(avIndex).gMouse((4), (0), (oDim(avIndex).AvMouseX), (oDim(avIndex).AvMouseY), (True))
        End If
    End Sub
    
    ''' <summary>
    ''' Sends two gMouse requests, code 7 for the horizontal bounds and code 8 for the vertical
    ''' ones. The horizontal span covers 80 cells, so ax 8 gives x from 0 to 639. The vertical span
    ''' runs from one cell height down to lastline-1 cells.
    ''' </summary>
    Public Sub mouserange()
        If oDim(avIndex).MouseType <> 5000 Then
            Dim ax As Single
            Dim ay As Short
            Dim zz As Integer
            scrparametr(screenmode, (ay), ax, zz)
            Dim x2 As Short
            Dim y2 As Short
            Dim x1 As Short
            Dim y1 As Short
            Dim mtp As Short
            Dim z1 As Short
            Dim z2 As Short
            Dim z3 As Short
            x1 = 0
            x2 = ax * 80 - 1
            y1 = ay
            y2 = (lastline - 1) * ay - 1
            mtp = 7
            z1 = 0
            z2 = 8
            z3 = 0
            oModCyrazo(avIndex).gMouse((mtp), (z1), (x1), (x2), (True))
            oModCyrazo(avIndex).gMouse((z2), (z3), (y1), (y2), (True))
        End If
    End Sub
    
    
    ''' <summary>
    ''' Sets noMouse only for the duration of the wrapped call.
    ''' </summary>
    Public Sub kleidi(ByRef cs As String)
        noMouse = 1
        kleidimouse(cs)
        noMouse = 0
    End Sub
    
    Public Sub keystroke(ByRef cs As String)
        oModCyrazo(avIndex).WinKeyStroke(cs)
    End Sub
    
    ''' <summary>
    ''' Refreshes the mouse through MouseNow before passing the key string to WinKeyStroke.
    ''' </summary>
    Public Sub kleidimouse(ByRef cs As String)
        Dim MenNowUnusable As Short
        oModSxd1(avIndex).MouseNow((MenNowUnusable))
        keystroke(cs)
    End Sub
    
    
    ''' <summary>
    ''' Calls driv only when drive is still empty, so an existing drive value is kept.
    ''' </summary>
    Public Sub SetSwapProgram()
        If Len(drive) = 0 Then Call driv(drive)
        swapexecfl = oDim(avIndex).sComDir & "n_swap.exe"
    End Sub
    
    
    ''' <summary>
    ''' Writes 13 values in a fixed order. getcomdata reads them back in the same order, so any
    ''' change here must be mirrored there and in every reply file parsed with getcomdata.
    ''' </summary>
    Public Sub setcomdata(ByRef nm As Short)
        PrintLine((nm), oDim(avIndex).sCyrazoFile)
        PrintLine((nm), oDim(avIndex).sDirOpt)
        PrintLine((nm), drive)
        PrintLine((nm), SerialNum)
        PrintLine((nm), lastline)
        PrintLine((nm), screenmode)
        ' nomnow is never assigned, so this slot is always written as 0. It keeps the field count
        ' at 13.
        Dim nomnow As Short
        PrintLine((nm), nomnow)
        PrintLine((nm), init)
        PrintLine((nm), xrv)
        PrintLine((nm), mauro)
        PrintLine((nm), oDim(avIndex).AvMouseX)
        PrintLine((nm), oDim(avIndex).AvMouseY)
        PrintLine((nm), sNumber((oDim(avIndex).MouseType)))
    End Sub
    
    ''' <summary>
    ''' Mirrors setcomdata field by field. The nomnow slot is read only to keep the following reads
    ''' aligned, and its value is discarded.
    ''' </summary>
    Public Sub getcomdata(ByRef nm As Short)
        Dim cs As String
        Input(nm, cs)
        oDim(avIndex).sCyrazoFile = cs
        Input(nm, cs)
        oDim(avIndex).sDirOpt = cs
        Input(nm, drive)
        Input(nm, SerialNum)
        Input(nm, lastline)
        Input(nm, screenmode)
        Dim nomnow As Short
        Input(nm, nomnow)
        Input(nm, init)
        ComInputInt4(nm, xrv, mauro, (oDim(avIndex).AvMouseX), (oDim(avIndex).AvMouseY))
        Dim mtp As Single
        ' MouseType is read into a Single and then stored back into the shared property.
        Input(nm, mtp)
        oDim(avIndex).MouseType = mtp
    End Sub
    
    ''' <summary>
    ''' Opens comfile for output and writes the common header. nm receives the file number, and the
    ''' caller must append its own lines and close the file.
    ''' </summary>
    Public Sub KoinoComFile(ByRef comfile As String, ByRef nm As Short)
        OpenForOutAsciiFile(comfile, nm)
        setcomdata(nm)
    End Sub
    
    ''' <summary>
    ''' Converts the selection, exports it to ascfl and, if that produced a file, opens the editor
    ''' on it. An empty ascfl ends the method. energty 76 shows message 73 instead of editing. A
    ''' successful edit removes the selection's fast lines, and a failed one shows message 41.
    ''' </summary>
    Public Sub NearGiveMeTextAsciiFile(ByRef energty As Short, ByRef SelText As String, ByRef ascfl As String, ByRef SelectStr As String)
        SelText = sRealCyrazoText(SelText, avIndex)
        oModCyrazo(avIndex).GiveMeTextAsciiFile(SelText, ascfl, (0), (vbNullString), (False), (False), (False), (False), 0, 0, 0)
        If Len(ascfl) = 0 Then Exit Sub
        If energty = 76 Then oModSxd1(avIndex).ShowMessage((73)) : Exit Sub
        Dim e As String
        e = "[ED]"
        Dim editnok As Short
        ExecEditor(e, ascfl, editnok)
        If editnok = 0 Then Call KillTmpFromSelStr(SelectStr) Else oModSxd1(avIndex).ShowMessage(41)
        e = vbNullString
    End Sub
    
    
    ''' <summary>
    ''' SelectStr holds 3-character records: one character for the text kind, then two characters
    ''' decoded by cvi into a line number. A length of 6 gives records at positions 1 and 4. The
    ''' Short loop bound rounds Len/3, so a length of 7 yields 2 records.
    ''' </summary>
    Public Sub KillTmpFromSelStr(ByRef SelectStr As String)
        Dim kindtext As Short
        Dim zoi As Short
        Dim Indi As Short
        Dim LineNb As Short
        zoi = 3
        For Indi = 1 To Len(SelectStr) / zoi
            kindtext = Asc(Mid$(SelectStr, (Indi - 1) * zoi + 1, 1))
            LineNb = cvi(Mid$(SelectStr, (Indi - 1) * zoi + 2, 2))
            oModSxd2(avIndex).KillFastLines((kindtext), (LineNb))
        Next Indi
    End Sub
    
    ''' <summary>
    ''' Runs the editor directly, with execfrom 0 and kindc 0, so ExecSxdProg uses excfl and ascfl
    ''' unchanged.
    ''' </summary>
    Public Sub ExecEditor(ByRef excfl As String, ByRef ascfl As String, ByRef editnok As Short)
        ExecSxdProg((0), (0), vbNullString, vbNullString, (excfl), (ascfl), editnok)
    End Sub
    
    ''' <summary>
    ''' The request holds only the common header, and the av3D component receives its path. The
    ''' reply's first line must be "ok", with the DXF file name on the next line. If the component
    ''' returns False or throws, the method returns before the reply is read, the scratch files are
    ''' deleted and AfterExec runs.
    ''' </summary>
    Public Sub Exec3D(ByRef dxffl As String)
        BeforeExec()
        parakalo()
        dxffl = vbNullString
        Dim execfl As String
        execfl = oDim(avIndex).sComDir & "n_3d.exe"
        
        Dim file1 As String
        file1 = oDim(avIndex).sWorkDir & "n_3d.tmp"
        Dim nm As Short
        KoinoComFile(file1, nm)
        FileClose((nm))
        
        ' Any exception from the component jumps to L717. That sets nok to 1 and resumes at the
        ' following statement, so the check below exits.
        On Error GoTo L717
        
        Dim cmd As String
        Dim nok As Short
        Dim ok As Boolean
        
        Dim oc3D As New av3D.c3D
        ok = oc3D.get3D((file1))
        If ok = False Then nok = 1 Else nok = 0
        oc3D = Nothing
        
        If nok Then
            Exit Sub
        End If
        ' FnExist is used throughout with 0 meaning the file is present and 1 meaning it is
        ' missing.
        If FnExist((file1)) = 0 Then
            FileOpen(nm, file1, OpenMode.Input)
            cmd = LineInput(nm)
            If cmd = "ok" Then
                dxffl = LineInput(nm)
                dejikena(dxffl)
            End If
            FileClose(nm)
            Kill(file1)
        End If
        file1 = vbNullString
        ' execfl is reused as a scratch path for several temp names, including the 3-*.tmp and
        ' w-*.tmp patterns passed to DeleteFile.
        execfl = oDim(avIndex).sWorkDir & "sxd3D.tmp"
        DeleteFile(execfl)
        execfl = oDim(avIndex).sWorkDir & "3d_Vert.tmp"
        DeleteFile(execfl)
        execfl = oDim(avIndex).sWorkDir & "t_com.tmp"
        DeleteFile(execfl)
        execfl = oDim(avIndex).sWorkDir & "3-*.tmp"
        DeleteFile(execfl)
        execfl = oDim(avIndex).sWorkDir & "w-*.tmp"
        DeleteFile(execfl)
        execfl = vbNullString
        AfterExec()
        Exit Sub
L717: 
        ok = False
        nok = 1
        Resume Next
        
    End Sub
    
    ''' <summary>
    ''' ContinueWithWhat is a Static local, so it keeps its value between calls on the same
    ''' instance. Once n_file runs without writing a reply, every later call skips n_file and goes
    ''' straight to the file dialog.
    ''' </summary>
    Public Sub ExecFile(ByRef ext As String)
        Static ContinueWithWhat As Short
        Dim awhat As String
        Dim olddrive As String
        Dim nom As Short
        Dim nmid As Short
        Dim nomfakelou As Short
        Dim ret As Short
        Dim ok As Short
        Dim MenNowUnusable As Short
        Dim dot As Single
        Dim currdrive As String
        Dim execfl As String
        Dim file1 As String
        Call driv(currdrive)
        
        BeforeExec()
        
        If ContinueWithWhat <> 1 Then
            execfl = oDim(avIndex).sComDir & "n_file.exe"
            file1 = oDim(avIndex).sWorkDir & "n_file.tmp"
            Dim nm As Short
            KoinoComFile(file1, nm)
            mikra(ext)
            PrintLine((nm), ext)
            Dim cmd As String
            ' The AVX extension sends the current drawing name trimmed by TrimDataDir. Any other
            ' extension sends the library directory.
            If UCase(ext) = UCase("AVX") Then
                cmd = TrimDataDir((oDim(avIndex).sCyrazoFile), avIndex)
            Else
                cmd = oDim(avIndex).sLibDir
            End If
            PrintLine((nm), cmd)
            FileClose((nm))
            Call ExecProgram(execfl, file1, nom)
            ' A non-zero result from ExecProgram jumps to L0, which skips the mouse restore and
            ' AfterExec.
            If nom <> 0 Then
                GoTo L0
            End If
            ' A reply file means n_file chose a drawing. Its name replaces sCyrazoFile and the
            ' file dialog is skipped.
            If FnExist((file1)) = 0 Then
                OpenForInAsciiFile(file1, nm)
                Input(nm, awhat)
                oDim(avIndex).sCyrazoFile = awhat
                FileClose((nm))
                Kill((file1))
                GoTo L1
            Else
                ContinueWithWhat = 1
            End If
            ' If running n_file left a different drive current, the method changes to the parent
            ' directory and refreshes drive.
            Call driv(olddrive)
            If currdrive <> olddrive Then
                ChDir(".."): Call driv(drive)
            End If
            If FnExist((file1)) = 0 Then
                Kill((file1))
            End If
        End If
        nmid = 112
        nomfakelou = 1
        oModCyrazo(avIndex).GetFileDialogBox(nmid, ret, nomfakelou, (oDim(avIndex).sCyrazoFile))
        DejikenaMikra((oDim(avIndex).sCyrazoFile))
        oModCyrazo(avIndex).CheckFileName((oDim(avIndex).sCyrazoFile), ok)
        dot = InStr(oDim(avIndex).sCyrazoFile, ".")
        ' A name rejected by CheckFileName, or one holding a dot, is cleared, so callers get an
        ' empty sCyrazoFile.
        If ok = 0 Or dot <> 0 Then
            oDim(avIndex).sCyrazoFile = vbNullString
        End If
' MouseNow runs immediately before BeforeExec. So AfterExec restores the pointer to where it is
' now, not to where it was when ExecFile began.
L1: 
        execfl = vbNullString
        file1 = vbNullString
        olddrive = vbNullString
        currdrive = vbNullString
        Call mousehide()
        oModSxd1(avIndex).MouseNow((MenNowUnusable))
        BeforeExec()
        AfterExec()
L0: 
    End Sub
    
    ''' <summary>
    ''' Tools 0 runs the help through the avEdit component. Tools 1 runs n_tools and Tools 2 runs
    ''' n_calc, both through ExecProgram. Tools is ByRef, so Tools 2 also sets the caller's variable
    ''' to 0, and the calc reply is then handled like help. When eidos is 0 on the help path, eidos
    ''' is read back from the reply file.
    ''' </summary>
    Public Sub ExecHelp(ByRef Tools As Short, ByRef eidos As Short, ByRef textfile As String, ByRef Fwhat As String)
        Dim execfl As String
        Dim file1 As String
        Dim nm As Short
        Dim nok As Short
        Dim memnow As Short
        Dim nokfakelou As Short
        BeforeExec()
        If Tools = 0 Then
            execfl = oDim(avIndex).sComDir & "n_help.exe"
            file1 = oDim(avIndex).sWorkDir & "n_help.tmp"
            nokfakelou = 1
        ElseIf Tools = 1 Then 
            execfl = oDim(avIndex).sComDir & "n_tools.exe"
            file1 = oDim(avIndex).sWorkDir & "n_tools.tmp"
            nokfakelou = 2
        ElseIf Tools = 2 Then 
            execfl = oDim(avIndex).sComDir & "n_calc.exe"
            file1 = oDim(avIndex).sWorkDir & "n_calc.tmp"
            Tools = 0
            nokfakelou = 3
        End If
        KoinoComFile(file1, nm)
        PrintLine((nm), eidos)
        PrintLine((nm), textfile)
        PrintLine((nm), Fwhat)
        FileClose((nm))
        mousehide()
        
        ' The cEdit instance is created for every Tools value but is only used on the help path.
        Dim oEd As New avEdit.cEdit
        Dim ok As Boolean
        If nokfakelou = 1 Then
            ' The error handler is installed only on the help path, so an exception from oEd.Edit
            ' sets nok to 1.
            On Error GoTo LNoVbHelp
            ok = oEd.Edit(file1)
            oEd = Nothing
            If ok Then nok = 0 Else nok = 1
            
        Else
            Call ExecProgram(execfl, file1, nok)
        End If
        ' On failure the method returns before the request file is deleted and before AfterExec.
        If nok Then Exit Sub
        If eidos = 0 And Tools = 0 Then
            FileOpen(nm, file1, OpenMode.Input)
            Input(nm, eidos)
            FileClose((nm))
        End If
        Kill((file1))
        execfl = vbNullString
        file1 = vbNullString
        
        ' A non-zero eidos with a real mouse refreshes the position and saves it again, so
        ' AfterExec keeps the current pointer position.
        If eidos Then
            If oDim(avIndex).MouseType <> 5000 Then
                oModSxd1(avIndex).MouseNow((memnow))
                BeforeExec()
            End If
        End If
        AfterExec()
LEdtree: 
        Exit Sub
        
LNoVbHelp: 
        ok = False
        nok = 1
        Resume Next
    End Sub
    
    ''' <summary>
    ''' Writes a request with the source DXF, the block directory, BakRnd, the block name, the text
    ''' width, a font scale and the tag "AVX". It then runs the avDxfIn component with the chosen
    ''' skip flags, language, fonts and palette. blockname is cleared after it is written, so it
    ''' comes back empty unless the reply file supplies a new name.
    ''' </summary>
    Public Sub ExecDxfIn(ByRef Fdxf As String, ByRef blockname As String, ByRef BakRnd As Short, ByRef sProperties() As String, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean)
        Dim execfl As String
        Dim swhat As String
        Dim file1 As String
        Dim nm As Short
        Dim nok As Short
        Dim FontScale As Single
        Dim arrfaces() As String
        Dim arrCharset() As Integer
        Dim arrPalette() As Integer
        Dim FakeUse_Props As Boolean
        BeforeExec()
        parakalo()
        execfl = oDim(avIndex).sComDir & "n_dxfin.exe"
        file1 = oDim(avIndex).sWorkDir & "n_dxfin.tmp"
        KoinoComFile(file1, nm)
        PrintLine((nm), Fdxf)
        Call oModSxd1(avIndex).BlockDir(swhat)
        PrintLine((nm), swhat)
        swhat = vbNullString
        PrintLine((nm), BakRnd)
        PrintLine((nm), blockname)
        PrintLine((nm), sNumber(DTextWX))
        PrintLine((nm), FontScale)
        PrintLine((nm), "AVX")
        FileClose((nm))
        blockname = vbNullString
        On Error GoTo LNoAvDxfIn
        
        Dim ok As Boolean
        Dim oDxfIn As avDxfIn.cDxfIn
        Dim Language As Integer
        Dim WinFontsEnabled As Boolean
        
        oDxfIn = New avDxfIn.cDxfIn
        Language = oProp(avIndex).Language
        WinFontsEnabled = oProp(avIndex).WinFontsEnabled
        
        Call oProp(avIndex).GetFonts(arrfaces, arrCharset)
        Call oProp(avIndex).GetPalette(arrPalette)
        ' Slot 0 of the font tables is overwritten with the current font, after GetFonts has
        ' filled the arrays.
        arrfaces(0) = oProp(avIndex).FontName
        arrCharset(0) = oProp(avIndex).FontCharset
        FakeUse_Props = oDim(avIndex).Properties_On
        
        Call oDxfIn.SetMethods(fNoText, fNoBlock, fNoDimension)
        Call oDxfIn.SetProperties(Language, WinFontsEnabled, arrfaces, arrCharset, arrPalette)
        ok = oDxfIn.DxfIn(file1, FakeUse_Props, sProperties)
        oDxfIn = Nothing
        
        ' A False result, or an exception routed through LNoAvDxfIn, returns early without
        ' deleting the request file or calling AfterExec.
        If ok Then nok = 0 Else nok = 1
        If nok Then
            Exit Sub
        End If
        If FnExist((file1)) = 0 Then
            FileOpen(nm, file1, OpenMode.Input)
            Input(nm, blockname)
            FileClose((nm))
            Kill((file1))
        End If
        file1 = vbNullString
        execfl = vbNullString
        AfterExec()
        Exit Sub
LNoAvDxfIn: 
        ok = False
        nok = 1
        Resume Next
    End Sub
    
    ''' <summary>
    ''' Dialog selects the option-file prefix: 1 gives "setup", 2 gives "ins" and 3 gives "~", and
    ''' any other value leaves it empty. For Dialog 1 the request lists "dim.opt", "setup.opt", then
    ''' "setupm" &amp; Fnsti(language) &amp; ".opt", then the Dialog number.
    ''' </summary>
    Public Sub ExecBox(ByRef Dialog As Short)
        Dim language As Short
        Dim nom As Short
        Dim exestring As String
        Dim execfl As String
        Dim file1 As String
        Dim menfakelou As Short
        Dim ok As Boolean
        BeforeExec()
        Call GetCountry(language, avIndex)
        execfl = oDim(avIndex).sComDir & "n_box.exe"
        file1 = oDim(avIndex).sWorkDir & "n_box.tmp"
        KoinoComFile(file1, nom)
        PrintLine((nom), "dim.opt")
        If Dialog = 1 Then exestring = "setup"
        If Dialog = 2 Then exestring = "ins"
        If Dialog = 3 Then exestring = "~"
        PrintLine((nom), exestring & ".opt")
        PrintLine((nom), exestring & "m" & Fnsti(language) & ".opt")
        PrintLine((nom), Dialog)
        FileClose((nom))
        
        On Error GoTo LNoAvbox
        Dim oBox As avDialog.cDialog
        oBox = New avDialog.cDialog
        ok = oBox.Dialog((file1))
        ' When Dialog returns False, or the reply file is missing, the check below returns before
        ' deleting the file and before AfterExec. The reply is still read into the shared settings
        ' first.
        If ok = True Then menfakelou = 0 Else menfakelou = 1
        oBox = Nothing
        
        ' The reply is parsed with getcomdata, so the dialog must write back the same 13-field
        ' layout that setcomdata produces.
        If IsFile((file1)) Then
            FileOpen(nom, file1, OpenMode.Input)
            getcomdata((nom))
            FileClose((nom))
        Else
            menfakelou = 1
        End If
        If menfakelou Then Exit Sub
        Kill((file1))
LBoxend: 
        file1 = vbNullString
        exestring = vbNullString
        AfterExec()
        Exit Sub
LNoAvbox: 
        ok = False
        menfakelou = 1
        Resume Next
    End Sub
    
    ''' <summary>
    ''' Saves the current mouse position for AfterExec. Exec methods call it before handing control
    ''' to a helper.
    ''' </summary>
    Public Sub BeforeExec()
        mx = oDim(avIndex).AvMouseX
        my_Renamed = oDim(avIndex).AvMouseY
    End Sub
    
    ''' <summary>
    ''' Mouseins may reinstall the mouse or fall back to (8,16). The saved coordinates are therefore
    ''' restored after it runs, and only then does mouseput move the pointer and ReSetClick run.
    ''' </summary>
    Public Sub AfterExec()
        parakon = 0
        Mouseins()
        mousehide()
        Call putmhn((Space(80)))
        EraseMhnSxd()
        oDim(avIndex).AvMouseX = mx
        oDim(avIndex).AvMouseY = my_Renamed
        mouseput()
        oModSxd(avIndex).ReSetClick()
    End Sub
    
    Public Sub putmhn(ByRef mhn As String)
    End Sub
    
    Public Sub EraseMhnSxd()
        oModSxd2(avIndex).sxdputmhn(("@"))
    End Sub
    
    ''' <summary>
    ''' Icon 0 writes SelText raw to conv.tmp and converts it in-process with avConv, using the
    ''' current dimension parameters. Any other Icon treats SelText as a file path and runs n_icon.
    ''' The request and reply share one .dat file, and the reply is "ok" followed by the DXF path.
    ''' An empty result shows message 66 for text or 69 for icons. Any failure beeps instead.
    ''' </summary>
    Public Sub ConvertText(ByRef SelText As String, ByRef dxffl As String, ByRef GrClr As Short, ByRef Icon As Short)
        dxffl = vbNullString
        Dim ay As Short
        Dim dx As Single
        Dim kl As Single
        Dim OnN As Single
        Dim Mxx As Single
        Dim Myy As Short
        Dim ll As Single
        Dim nik As Single
        Dim Xscal As Double
        Dim Yscal As Double
        Dim hgt As Short
        Dim hgttx As Single
        Dim wdtx As Single
        Dim angl As Single
        Dim inifn As Short
        Dim gapy As String
        Dim mx1 As Single
        Dim can1 As Single
        Dim seperax As Short
        Dim seperay As Short
        Dim strcg As String
        Dim lenx As Single
        Dim nok As Short
        Dim nokfakelou As Short
        Dim file1 As String
        Dim atext As String
        Dim execfl As String
        Dim exefile As String
        Dim typeabl As String
        lenx = Len(SelText)
        If lenx = 0 Then Exit Sub
        parakalo()
        FileFree(ay)
        FileClose((ay))
        If Icon = 0 Then
            file1 = oDim(avIndex).sWorkDir & "conv.tmp"
            If FnExist((file1)) = 0 Then Kill((file1))
            atext = Space(lenx)
            FileOpen(ay, file1, OpenMode.Binary)
            ' LSet pads or cuts SelText to exactly lenx characters, so the binary write stores the
            ' text without a length prefix.
            atext = LSet(SelText, Len(atext))
            FilePut(ay, atext, 1)
            FileClose((ay))
            atext = vbNullString
            execfl = oDim(avIndex).sComDir & "n_conv.exe"
            exefile = oDim(avIndex).sWorkDir & "n_conv.dat"
            nokfakelou = 1
        Else
            execfl = oDim(avIndex).sComDir & "n_icon.exe"
            exefile = oDim(avIndex).sWorkDir & "n_icon.dat"
            nokfakelou = 2
            file1 = SelText
        End If
        
        BeforeExec()
        
        FileOpen(ay, exefile, OpenMode.Output)
        
        Dim strok As String
        MakeOkPassW(strok)
        PrintLine((ay), strok)
        strok = vbNullString
        PrintLine((ay), SerialNum)
        PrintLine((ay), file1)
        PrintLine((ay), oDim(avIndex).sDirOpt)
        PrintLine((ay), GrClr)
        ' The scale lines are written only when Icon is exactly 1. For example, ParX 1, ScaleMM 1,
        ' LGrRes 360 and inchs 25.4 give 360/25.4, about 14.17.
        If Icon = 1 Then
            Xscal = ParX * ScaleMM * LGrRes / inchs
            Yscal = ParY * ScaleMM * LGrRes / inchs
            PrintLine((ay), Notoff)
            PrintLine((ay), sNumber(Xscal))
            PrintLine((ay), sNumber(Yscal))
        End If
        FileClose((ay))
        
        Dim OKRet As Boolean
        Dim oConv As New avConv.cConv
        If nokfakelou = 1 Then
            On Error GoTo LNoAvConv
            Call oModSxd1(avIndex).GetDimensionParam(dx, seperax, inifn, mx1, kl, OnN, can1, seperay, ll, nik, gapy, wdtx, strcg, hgttx, hgt, angl, Mxx, Myy)
            Call oConv.SetDimData(dx, seperax, inifn, mx1, kl, OnN, can1, seperay, ll, nik, gapy, wdtx, strcg, hgttx, hgt, angl, Mxx, Myy)
            OKRet = oConv.Convert(exefile)
            oConv = Nothing
            If OKRet = True Then
                nok = 0
            Else
                nok = 1
            End If
        Else
            Call ExecProgram(execfl, exefile, nok)
        End If
        ' A successful run that leaves no reply file is still treated as a failure.
        If nok = 0 And FnExist((exefile)) = 1 Then nok = 1
        If nok = 0 Then
            FileOpen(ay, exefile, OpenMode.Input)
            typeabl = LineInput(ay)
            If typeabl = "ok" Then
                dxffl = LineInput(ay)
                dejikena(dxffl)
            End If
            FileClose((ay))
            Kill((exefile))
            Dim mid As Short
            If Icon = 0 Then mid = 66 Else mid = 69
            If Len(dxffl) = 0 Then oModSxd1(avIndex).ShowMessage((mid))
        Else
            Call Beep()
        End If
        ' conv.tmp is removed only on the text path. On the icon path file1 is the caller's own
        ' file.
        If FnExist((file1)) = 0 And Icon = 0 Then Kill((file1))
LConvto3d: 
        file1 = vbNullString
        execfl = vbNullString
        exefile = vbNullString
        typeabl = vbNullString
        strok = vbNullString
LConvtext: 
        AfterExec()
        Exit Sub
LNoAvConv: 
        OKRet = False
        nok = 1
        Resume Next
    End Sub
    
    ''' <summary>
    ''' GetPlotAllStatus and SetPlotAllStatus read and override the flag that SetPrintProperties
    ''' derives from PrintAllOn.
    ''' </summary>
    Public Sub GetPlotAllStatus(ByRef PltAll As Short)
        PltAll = PlotAll
    End Sub
    
    Public Sub SetPlotAllStatus(ByRef PltAll As Short)
        PlotAll = PltAll
    End Sub
    
    ''' <summary>
    ''' Chooses WantEktyp, which starts from kinkEktyp. energty 123..126 map to 2..5, 143 maps to 6,
    ''' and 150 or 151 map to 7 after running ExecBox with 3 or 4. It returns boxans 0 when there is
    ''' no drawing name, when the box's ~op~si.tmp is missing, or when the user declines to
    ''' overwrite, and 1 otherwise. An incoming boxans of -1 forces the overwrite check.
    ''' </summary>
    Public Sub CheckOverPltFiles(ByRef dxffl As String, ByRef boxans As Short, ByRef energty As Short, ByRef fNoCheck As Boolean)
        Dim atmp As String
        Dim what As String
        WantEktyp = kinkEktyp
        If energty >= 123 And energty <= 126 Then
            WantEktyp = energty - 121
        End If
        If energty = 143 Then WantEktyp = 6
        If energty = 150 Or energty = 151 Then
            Call ExecBox((energty - 147))
            atmp = oDim(avIndex).sWorkDir & "~op~si.tmp"
            If FnExist((atmp)) = 1 Then
                boxans = 0
                GoTo LNoReplace
            End If
            WantEktyp = 7
        End If
        
        Dim AutomaticNo As Short
        If boxans = -1 Then AutomaticNo = 1
        boxans = 0
        If Len(oDim(avIndex).sCyrazoFile) = 0 Then GoTo LNoReplace
        boxans = 1
        ' And binds tighter than Or, so the check runs for types 2 through 6, or whenever
        ' AutomaticNo is set.
        If WantEktyp >= 2 And WantEktyp <= 6 Or AutomaticNo = 1 Then
            Dim dot As String
            ' Each extension takes three characters. WantEktyp 2 picks "PLT" at position 1 and 4
            ' picks "BMP" at position 7. With AutomaticNo the extension stays empty, so the target
            ' name ends in a bare dot.
            If AutomaticNo = 0 Then dot = Mid$("PLTPICBMPPCXAPL", (WantEktyp - 2) * 3 + 1, 3)
            If energty = 102 Or energty = 215 Then
                what = dxffl
            Else
                what = oDim(avIndex).sCyrazoFile & "." & dot
            End If
            ' The overwrite prompt appears only for an existing target when fNoCheck is False. Any
            ' answer other than 1 cancels.
            If FnExist((what)) = 0 And fNoCheck = False Then
                Dim txt As Short
                Dim retans As Short
                txt = 3
                oModCyrazo(avIndex).SaveDialog(txt, what, retans)
                If retans <> 1 Then boxans = 0
            End If
            what = vbNullString
            dot = vbNullString
        End If
LNoReplace: 
        atmp = vbNullString
    End Sub
    
    ''' <summary>
    ''' Loads print settings from oProp and fixes the remaining plotter and serial defaults.
    ''' PLTTextInit, SetPLTText and PlotExec rely on the ScaleMM, paper size, PlrPens and PlrClr
    ''' values set here.
    ''' </summary>
    Public Sub SetPrintProperties()
        ScaleMM = oProp(avIndex).PrintUnit_MM
        If oProp(avIndex).PrintLandScapeOn = True Then
            LandScape = 1
        Else
            LandScape = 0
        End If
        LptNb = 1
        kindprinter = 3
        ParX = oProp(avIndex).PrintFactorX
        ParY = oProp(avIndex).PrintFactorY
        LGrRes = 360
        PaperXp = oProp(avIndex).PrintPaperX_MM
        PaperYp = oProp(avIndex).PrintPaperY_MM
        inchs = 25.4!
        If oProp(avIndex).PrintAllOn = True Then
            PlotAll = 1
        Else
            PlotAll = 0
        End If
        
        ComOn = 0
        ComSpeed = 9600
        ComParity = "N"
        ComDataB = 8
        ComStopB = 1
        PlrUnit = oProp(avIndex).PltUnit
        PlrPens = 4
        Dim Indi As Short
        ReDim PlrClr(8)
        For Indi = 1 To 8
            PlrClr(Indi) = 1
        Next Indi
        DotCom = 4
        NoPrintW = oProp(avIndex).PrintPaperMarginXY_MM
        Notoff = 0
    End Sub
    
    ''' <summary>
    ''' Resets the text queue to 2001 empty slots and records the drawing extents. It then sizes
    ''' oZoom so that those extents map onto the paper, with the origin at the lower left. The
    ''' plotter extent is 10*ScaleMM*Paper/PlrUnit, so ScaleMM 1, PaperXp 297 and PlrUnit 0.025 give
    ''' 118800.
    ''' </summary>
    Public Sub PLTTextInit(ByVal MinPx As Single, ByVal MinPy As Single, ByVal MaxPx As Single, ByVal MaxPy As Single)
        If PlrUnit = 0 Then PlrUnit = 0.025
        MaxAdditionalPltLines = 0
        ReDim AdditionalPltLines(2000)
        Dim PltMaxX As Integer
        Dim PltMaxY As Integer
        PltMinPx = MinPx
        PltMinPy = MinPy
        PltMaxPx = MaxPx
        PltMaxPy = MaxPy
        PltMaxX = 10 * ScaleMM * PaperXp / PlrUnit
        PltMaxY = 10 * ScaleMM * PaperYp / PlrUnit
        
        oZoom.OriginDownLeft = True
        
        oZoom.SetZoomFactor(PltMaxX, PltMaxY, MinPx, MinPy, MaxPx, MaxPy)
        
        oZoom.NormalizeZoom(MinPx, MinPy, MaxPx, MaxPy, PltMaxX, PltMaxY)
    End Sub
    
    ''' <summary>
    ''' Drops all queued text and leaves a one-slot array. SetPLTText enlarges it again on its next
    ''' call.
    ''' </summary>
    Public Sub PLTTextErase()
        MaxAdditionalPltLines = 0
        ReDim AdditionalPltLines(0)
    End Sub
    
    ''' <summary>
    ''' Appends four HP-GL commands at indexes Max-3 to Max. They are a pen-up move to the position
    ''' with a pen select, a text direction from the angle's cosine and sine, a character size, and
    ''' the label terminated by Chr(3). When the count passes the upper bound, the array grows to
    ''' count+2000 slots.
    ''' </summary>
    Public Sub SetPLTText(ByRef sText As String, ByVal X As Single, ByVal Y As Single, ByRef Width As Single, ByRef Height As Single, ByRef Angle As Single, ByRef atr As Short)
        Dim cx As Double, cy As Double
        Dim tx As Integer
        Dim ty As Integer
        Dim PlrClrAtr As Short
        Dim value As Short
        MaxAdditionalPltLines = MaxAdditionalPltLines + 4
        If MaxAdditionalPltLines > UboundStrX((AdditionalPltLines)) Then ReDim Preserve AdditionalPltLines(MaxAdditionalPltLines + 2000)
        
        PlrClrAtr = atr
        ' The attribute wraps around the pen count before PlrClr is indexed from 1. With 4 pens,
        ' atr 5 becomes 1 and selects PlrClr(2). A stored colour of 0 is replaced by pen 1.
        If PlrClrAtr >= PlrPens Then PlrClrAtr = PlrClrAtr Mod PlrPens
        value = PlrClr(PlrClrAtr + 1)
        If value = 0 Then value = 1
        
        oZoom.PointToLong(X, Y, tx, ty)
        cx = tx / 10
        cy = ty / 10
        
        Strogil(cx, (7))
        Strogil(cy, (7))
        
        AdditionalPltLines(MaxAdditionalPltLines - 3) = "PU;PA" & sNumber(cx) & "," & sNumber(cy) & "SP" & VB6.Format(value, "") & ";"
        
        cx = FnCos((Angle))
        cy = FnSin((Angle))
        
        Strogil(cx, (7))
        Strogil(cy, (7))
        
        AdditionalPltLines(MaxAdditionalPltLines - 2) = "DI" & sNumber(cx) & "," & sNumber(cy) & ";"
        
        ' Width 5 with ScaleMM 1 gives 0.72*5/10 = 0.36 for the size value.
        cx = 0.72 * Width * ScaleMM / 10
        cy = 0.72 * Height * ScaleMM / 10

        Strogil(cx, (7))
        Strogil(cy, (7))
        
        AdditionalPltLines(MaxAdditionalPltLines - 1) = "SI" & sNumber(cx) & "," & sNumber(cy) & ";"
        AdditionalPltLines(MaxAdditionalPltLines) = "LB" & RTrim(sText) & Chr(3)
    End Sub
    
    ''' <summary>
    ''' A missing sCyrazoFile.TPL sets ern to -1 and beeps. Otherwise plot.dat is written field by
    ''' field, and the plot component reads that layout in order. The reply's first value is
    ''' "&lt;error&gt;" when an error number follows. The queued text is written after its count and
    ''' is erased only on success, so a failed plot keeps it for the next attempt.
    ''' </summary>
    Public Sub PlotExec(ByRef ern As Short)
        If FnExist((oDim(avIndex).sCyrazoFile & ".TPL")) = 1 Then
            ern = -1
            Call Beep()
        Else
            BeforeExec()
            parakalo()
            Dim execfl As String
            execfl = oDim(avIndex).sComDir & "n_plot.exe"
            Dim file1 As String
            file1 = oDim(avIndex).sWorkDir & "plot.dat"
            ern = 0
            Dim nm As Short
            Dim nok As Short
            Dim memnow As Short
            Dim n_ttr As String
            ' memnow is fixed at 1 for this request.
            memnow = 1
            Dim strok As String
            OpenForOutAsciiFile(file1, nm)
            MakeOkPassW(strok)
            PrintLine((nm), strok)
            strok = vbNullString
            PrintLine((nm), SerialNum)
            PrintLine((nm), oDim(avIndex).sCyrazoFile & ".TPL")
            PrintLine((nm), oDim(avIndex).sDirOpt)
            PrintLine((nm), screenmode)
            PrintLine((nm), init)
            PrintLine((nm), xrv)
            PrintLine((nm), mauro)
            PrintLine((nm), oDim(avIndex).MouseType)
            PrintLine((nm), sNumber(ScaleMM))
            PrintLine((nm), memnow)
            PrintLine((nm), LandScape)
            PrintLine((nm), sNumber(LptNb))
            PrintLine((nm), sNumber(WantEktyp))
            PrintLine((nm), sNumber(kindprinter))
            PrintLine((nm), sNumber(inchs))
            PrintLine((nm), sNumber(ParX))
            PrintLine((nm), sNumber(ParY))
            PrintLine((nm), sNumber(LGrRes))
            PrintLine((nm), sNumber(PaperXp))
            PrintLine((nm), sNumber(PaperYp))
            Dim tx As Single
            Dim ty As Single
            Call oModSxd2(avIndex).GetStyleParaM(tx, ty)
            PrintLine((nm), sNumber(tx))
            PrintLine((nm), sNumber(ty))
            PrintLine((nm), ComOn)
            PrintLine((nm), sNumber(ComSpeed))
            PrintLine((nm), (ComParity))
            PrintLine((nm), (ComDataB))
            PrintLine((nm), sNumber(ComStopB))
            PrintLine((nm), sNumber(PlrUnit))
            PrintLine((nm), (PlrPens))
            Dim Indi As Short
            For Indi = 1 To 8
                PrintLine((nm), (PlrClr(Indi)))
            Next Indi
            PrintLine((nm), (DotCom))
            PrintLine((nm), sNumber(NoPrintW))
            PrintLine((nm), oDim(avIndex).sPlotFile)
            PrintLine((nm), (MaxAdditionalPltLines))
            ' Trims the spare slots so that the array upper bound equals the number of queued
            ' lines.
            ReDim Preserve AdditionalPltLines(MaxAdditionalPltLines)
            Dim Line As Integer
            For Line = 1 To MaxAdditionalPltLines
                PrintLine((nm), (AdditionalPltLines(Line)))
            Next Line
            FileClose((nm))
            
            On Error GoTo LNoAvPlot
            
            Dim ok As Boolean
            Dim oPlt As avPlot.cPlot
            oPlt = New avPlot.cPlot
            ok = oPlt.Plot((file1))
            oPlt = Nothing
            If ok = True Then nok = 0 Else nok = 1
            ' On failure the method returns before plot.dat is deleted, before AfterExec and
            ' before the text queue is erased.
            If nok Then
                ern = -1
                Call Beep()
                Exit Sub
            Else
                FileOpen(nm, file1, OpenMode.Input)
                Input(nm, n_ttr)
                dejikena(n_ttr)
                If n_ttr = "<error>" Then Input(nm, ern)
                FileClose((nm))
            End If
            Kill((file1))
LAvPlot: 
            file1 = vbNullString
            execfl = vbNullString
            n_ttr = vbNullString
            AfterExec()
            PLTTextErase()
            Exit Sub
LNoAvPlot: 
            ok = False
            nok = 1
            Resume Next
        End If
    End Sub
    
    ''' <summary>
    ''' Produces "X:\dir\" only when both the drive and the directory were found, and returns an
    ''' empty string otherwise.
    ''' </summary>
    Public Sub FindPoliDir(ByRef polidir As String)
        polidir = vbNullString
        Dim poldrv As String
        Dim poldrct As String
        SearchExistPoli(poldrv, poldrct)
        If Len(poldrv) <> 0 And Len(poldrct) <> 0 Then polidir = poldrv & ":\" & poldrct & "\"
    End Sub
    
    ''' <summary>
    ''' Looks for poli.bat in the first PATH entry only. If it is missing there, it tries the root
    ''' path "\poli.bat" and returns empty values if that is also missing. From the file it skips
    ''' two fields, takes the first character of the third as the drive, and takes the fourth as the
    ''' directory when it starts with "cd\". For example, "cd\POLI" gives "POLI".
    ''' </summary>
    Public Sub SearchExistPoli(ByRef pdrv As String, ByRef pdrct As String)
        pdrv = vbNullString
        pdrct = vbNullString
        Dim fileb As String
        Dim strfl As String
        Dim pEsi As String
        
        Dim fdir As String
        Dim getdolares As String
        
        pEsi = "poli.bat"
        
        fdir = Environ("PATH")
        Call dejikena(fdir)
        
        Dim [nExt] As Short
        Dim moustaki As Single
        If Len(fdir) Then
            ' A trailing ";" guarantees that InStr finds the end of the first entry. "C:\BIN;D:\X"
            ' yields "C:\BIN\". With an empty PATH the plain relative name "poli.bat" is opened.
            If Right(fdir, 1) <> ";" Then fdir = fdir & ";"
            moustaki = InStr((fdir), ";")
            If moustaki Then
                fileb = Mid$(fdir, 1, moustaki - 1)
                If Right(fileb, 1) <> "\" Then fileb = fileb & "\"
                strfl = fileb & pEsi
                If FnExist((strfl)) = 1 Then
                    fileb = "\"
                    strfl = fileb & pEsi
                    If FnExist((strfl)) = 1 Then
                        fileb = vbNullString
                        pEsi = vbNullString
                        Exit Sub
                    End If
                End If
            End If
        End If
        strfl = fileb & pEsi
        OpenForInAsciiFile(strfl, [nExt])
        Input([nExt], getdolares)
        Input([nExt], getdolares)
        Input([nExt], pdrv)
        dejikena(pdrv)
        If pdrv <> "" Then pdrv = Mid$(pdrv, 1, 1)
        Input([nExt], getdolares)
        If Mid$(getdolares, 1, 3) = "cd\" Then
            pdrct = Mid$(getdolares, 4, Len(getdolares) - 3)
            dejikena(pdrct)
        End If
        FileClose(([nExt]))
        fileb = vbNullString
        pEsi = vbNullString
        getdolares = vbNullString
    End Sub
    
    Public Sub ArxiExe()
        oXmem(avIndex).InstallXmem()
    End Sub
    
    ''' <summary>
    ''' Clears all per-instance drawing data and then deletes temp files. Regions are cleared only
    ''' when SelectRegionOn is set.
    ''' </summary>
    Public Sub ClearAllData()
        oModSxd(avIndex).CloseSxdFiles((True))
        oModSxd(avIndex).ResetSxdData()
        oHandle(avIndex).ResetHandle()
        oMemAnimation(avIndex).DeleteAllData()
        If oProp(avIndex).SelectRegionOn Then oMarkRegion(avIndex).KillRegions()
        oAvControls(avIndex).KillControls()
        oDim(avIndex).KillShapeRecorder()
        oXmem(avIndex).CloseAllXmem()
        oModSxd2(avIndex).KillAllFastMem()
        KillAllTemp()
    End Sub
    
    Public Sub TelosExe()
        oModSxd(avIndex).CloseSxdFiles((False))
        oXmem(avIndex).CloseAllXmem()
        KillAllTemp()
        On Error Resume Next
        If Len(oDim(avIndex).sWorkDir) = 0 Then Exit Sub
        If isDirectory((oDim(avIndex).sWorkDir)) And InStr(UCase$(oDim(avIndex).sWorkDir), "\@AV") And InStr(UCase$(oDim(avIndex).sWorkDir), ".TMP") Then
            Dim SvgFileDir As String
            SvgFileDir = NormalizePath((oDim(avIndex).sWorkDir)) & "~OPTAVAX\"
            If isDirectory(SvgFileDir) And Len(SvgFileDir) Then
                Kill(SvgFileDir & "*.*")
                RmDir(SvgFileDir)
            End If
            DeleteFiles((oDim(avIndex).sWorkDir), ("*.* "))
            RmDir(oDim(avIndex).sWorkDir)
        End If
        Dim sTemp As String
        sTemp = oDim(avIndex).sLibDir
        CleanSVGBlockFiles((sTemp))
        Call DeleteAllTmpDirs()
    End Sub
    
    Public Sub DeleteAllTmpDirs()
        On Error Resume Next
        Dim fnd As String
        Dim fil1 As String
        Dim lockfl As String
        Dim curdir As String
        Dim shmy As String
        fil1 = "sxd1.tmp"
        lockfl = "lock.tmp"
        curdir = GetTempDir & "@AV*.tmp"
        shmy = Dir$(curdir, vbDirectory)
        While Len(shmy)
            If Len(shmy) Then
                fnd = GetTempDir & shmy
                curdir = fnd & "\" & fil1
                DeleteFile(curdir)
                If Not IsFile(curdir) Then
                    curdir = fnd & "\TMP\"
                    If isDirectory(curdir) Then DeleteFiles((fnd & "\TMP\"), ("*.*")): RmDir(fnd & "\TMP")
                    curdir = fnd & "\~OPTAVAX\"
                    If isDirectory(curdir) Then DeleteFiles((fnd & "\~OPTAVAX\"), ("*.*")): RmDir(fnd & "\~OPTAVAX")
                    curdir = fnd & "\~PRINTFILES\"
                    If isDirectory(curdir) Then DeleteFiles((fnd & "\~PRINTFILES\"), ("*.*")): RmDir(fnd & "\~PRINTFILES")
                    curdir = fnd & "\AVF\"
                    If isDirectory(curdir) Then DeleteFiles((fnd & "\AVF\"), ("*.*")): RmDir(fnd & "\AVF")
                    If isDirectory(fnd) Then DeleteFiles((fnd), ("*.*")): RmDir(fnd)
                End If
                curdir = fnd & "\" & lockfl
                DeleteFile(curdir)
                If Not IsFile(curdir) Then
                    curdir = oDim(avIndex).sAVFDir
                    If isDirectory(curdir) Then DeleteFiles(oDim(avIndex).sAVFDir, "*.*"): RmDir(oDim(avIndex).sAVFDir)
                    DeleteFiles((fnd), ("*.*")): RmDir(fnd)
                End If
            End If
            shmy = Dir$
        End While
    End Sub
    
    Public Sub KillAllTemp()
        On Error GoTo LNotTmp
        If Len(oDim(avIndex).sWorkDir) Then
            oModCyrazo(avIndex).CheckForOpenPrintFile()
            Dim shmy As String
            If isDirectory((oDim(avIndex).sWorkDir)) And InStr(UCase$(oDim(avIndex).sWorkDir), "\@AV") And InStr(UCase$(oDim(avIndex).sWorkDir), ".TMP") Then
                shmy = oDim(avIndex).sWorkDir & "TMP\"
                If isDirectory(shmy) Then DeleteFiles(shmy, ("*.*")): RmDir(shmy)
                DeleteFiles((oDim(avIndex).sWorkDir), ("*.*"))
            Else
                DeleteFiles((oDim(avIndex).sWorkDir), ("*.TMP"))
                DeleteFiles((oDim(avIndex).sWorkDir), ("*.TPL"))
            End If
            DeleteFiles((oDim(avIndex).sWorkDir), ("~*.TMP"))
        End If
        If Len(oDim(avIndex).sLibDir) Then DeleteFiles((oDim(avIndex).sLibDir), ("@*.BLK"))
        Exit Sub
        
LNotTmp: 
        Resume Next
    End Sub
    
    ''' <summary>
    ''' Does nothing when there is no current drawing name. Otherwise KlFl is split at "*." into a
    ''' directory and a pattern, so "C:\LIB\*.BLK" deletes *.BLK in C:\LIB.
    ''' </summary>
    Public Sub KillAllBlk(ByRef KlFl As String)
        If Len(oDim(avIndex).sCyrazoFile) = 0 Then Exit Sub
        On Error GoTo LNotTmp
        Dim dir1 As String
        Dim fi1 As String
        dir1 = IO.Path.GetDirectoryName(KlFl)
        fi1 = KlFl.Substring(KlFl.IndexOf("*."), KlFl.Length - KlFl.IndexOf("*."))
        DeleteFiles((dir1), (fi1))
        Exit Sub
LNotTmp: 
        Resume Next
    End Sub
    
    ''' <summary>
    ''' With execfrom 1, the launch request comes from ~ExecDt.tmp. That file holds kind, drive,
    ''' directory, program and command, each normalised by DejikenaMikra, and it is deleted after
    ''' reading. If the file is missing, nokexec is set to 1. kindc 1 changes to the target drive
    ''' and directory before the program runs, and kindc 2 prefixes the directory to the program
    ''' name. The original drive and directory are restored afterwards.
    ''' </summary>
    Public Sub ExecSxdProg(ByRef execfrom As Short, ByRef kindc As Short, ByRef excdrv As String, ByRef excdirct As String, ByRef excfile As String, ByRef exccmnd As String, ByRef nokexec As Short)
        Dim curdrv As String
        Dim nm As Short
        nokexec = 0
        If execfrom = 1 Then
            Dim ExecPro As String
            ExecPro = oDim(avIndex).sWorkDir & "~ExecDt.tmp"
            If FnExist((ExecPro)) = 1 Then
                nokexec = 1
                ExecPro = vbNullString
                Exit Sub
            End If
            OpenForInAsciiFile(ExecPro, nm)
            Input(nm, kindc)
            excdrv = LineInput(nm)
            DejikenaMikra(excdrv)
            excdirct = LineInput(nm)
            DejikenaMikra(excdirct)
            excfile = LineInput(nm)
            DejikenaMikra(excfile)
            exccmnd = LineInput(nm)
            DejikenaMikra(exccmnd)
            FileClose((nm))
            DeleteFile(ExecPro)
            ExecPro = vbNullString
        End If
        ' A "COM" directory with a non-empty command writes the common header into the command
        ' file before the program runs.
        If excdirct = "COM" AndAlso Len(exccmnd) Then
            KoinoComFile(exccmnd, nm)
            FileClose((nm))
        End If
        Call GetMyDriveDir(drve, curdrv)
        ' A target drive equal to the current one is cleared, so SetMyDriveDir receives an empty
        ' drive.
        If excdrv = drve Then excdrv = vbNullString
        If kindc = 1 Then
            Call SetMyDriveDir(excdrv, excdirct)
        End If

        If kindc = 2 Then excfile = excdirct & "\" & excfile
        ExecProgram(excfile, exccmnd, nokexec)
        Call SetMyDriveDir(drve, curdrv)
        SetScrollLock(1)
        curdrv = vbNullString
        ' Request-file values are cleared after the run so that they do not reach the caller.
        If execfrom = 1 Then
            excfile = vbNullString
            exccmnd = vbNullString
            excdrv = vbNullString
            excdirct = vbNullString
        End If
    End Sub
    
    ''' <summary>
    ''' Fixes the index from o_index and creates oZoom, which PLTTextInit and SetPLTText use.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        avIndex = o_index
        oZoom = New cZoom
    End Sub
    
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    
    Private Sub Class_Terminate_Renamed()
    End Sub
    
End Class

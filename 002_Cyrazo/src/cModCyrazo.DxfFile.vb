' Writes drawing exchange (DXF) files as numbered group-code and value line pairs, and hands DXF
' import off to another module. OpenDxf decides between the plain and the 2000-style layout,
' copies header template lines, fills in insertion base, extents and limits, and writes the STYLE
' table when the template reaches TABLES. Entity writers then use the stored Layer, DxfClr and
' DxfStyle through the Set methods and DxfPutLayerColor. CloseDxf writes the footer and closes
' dxffl, and UpdateDXFHeader can later patch placeholder tokens in a file on disk. IsDXF2000,
' lDXFHandle, dxffl and m_DxfImageDef are shared by all of these steps.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class cModCyrazo
	
	''' <summary>
	''' Writes a complete STYLE table into dxffl, and OpenDxf calls it right after it copies the
	''' TABLES line. In 2000 mode the first new handle is set aside for the shape-file style written
	''' last, and each font entry takes the next one. With lDXFHandle at 156, the shape style gets
	''' 157 (hex 9D), STANDARD gets 158 (9E) and FONT1 gets 159 (9F).
	''' </summary>
	Public Sub CreateDxfTables(ByVal Dxffile As String)
        If IsDXF2000 Then
            lDXFHandle = lDXFHandle + 1
            lDXFComplexStyleHandle = lDXFHandle
        End If
        oModSxd2(avIndex).DxfStyles(dxffl)
        Dim maxfonts As Integer
        Dim FontNames() As String
        Dim FontAngles() As Integer
        ' FontNames must have an index for every value from 0 to maxfonts, because the loop below
        ' reads each of them.
        maxfonts = oProp(avIndex).GetFonts(FontNames, FontAngles)
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "TABLE")
        PrintLine(dxffl, "  2")
        PrintLine(dxffl, "STYLE")
        ' Handle 3 is given to the table itself, and each entry below names 3 as its owner under
        ' group 330.
        If IsDXF2000 Then
            PrintLine(dxffl, "  5")
            PrintLine(dxffl, "3")
            PrintLine(dxffl, "330")
            PrintLine(dxffl, "0")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbSymbolTable")
        End If
        PrintLine(dxffl, " 70")
        PrintLine(dxffl, "    2")
        Dim nf As Integer
        ' Index 0 is always written as STANDARD with the current property font. Higher indexes are
        ' written only when they have a name, so gaps in the array leave their FONTn numbers
        ' unused.
        For nf = 0 To maxfonts
            If (FontNames(nf) <> vbNullString) Or (nf = 0) Then
                lDXFHandle = lDXFHandle + 1
                PrintLine(dxffl, "  0")
                PrintLine(dxffl, "STYLE")
                If IsDXF2000 Then
                    PrintLine(dxffl, "  5")
                    PrintLine(dxffl, Hex(lDXFHandle))
                    PrintLine(dxffl, "330")
                    PrintLine(dxffl, "3")
                    PrintLine(dxffl, "100")
                    PrintLine(dxffl, "AcDbSymbolTableRecord")
                    PrintLine(dxffl, "100")
                    PrintLine(dxffl, "AcDbTextStyleTableRecord")
                End If
                PrintLine(dxffl, "  2")
                If nf = 0 Then
                    PrintLine(dxffl, "STANDARD")
                Else
                    PrintLine(dxffl, "FONT" + VB6.Format(nf))
                End If
                PrintLine(dxffl, " 70")
                PrintLine(dxffl, "    64")
                PrintLine(dxffl, " 40")
                PrintLine(dxffl, " 0.0")
                PrintLine(dxffl, " 41")
                PrintLine(dxffl, " 1.0")
                PrintLine(dxffl, " 50")
                PrintLine(dxffl, " 0.0")
                PrintLine(dxffl, " 71")
                PrintLine(dxffl, "    0")
                PrintLine(dxffl, " 42")
                PrintLine(dxffl, " 0.2")
                PrintLine(dxffl, "  3")
                If nf = 0 Then
                    PrintLine(dxffl, oProp(avIndex).FontName)
                Else
                    PrintLine(dxffl, FontNames(nf))
                End If
                PrintLine(dxffl, "  4")
                PrintLine(dxffl, vbNullString)
            End If
        Next nf
        ' This extra style has group 70 flag 1, which marks it as a shape-file style. Its shape
        ' file takes the output file's base name, upper-cased, and WriteSHXFile creates it next to
        ' the DXF file.
        If IsDXF2000 Then
            Dim fnm As String
            PrintLine(dxffl, "  0")
            PrintLine(dxffl, "STYLE")
            PrintLine(dxffl, "  5")
            PrintLine(dxffl, Hex(lDXFComplexStyleHandle))
            PrintLine(dxffl, "330")
            PrintLine(dxffl, "3")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbSymbolTableRecord")
            PrintLine(dxffl, "100")
            PrintLine(dxffl, "AcDbTextStyleTableRecord")
            PrintLine(dxffl, "  2")
            PrintLine(dxffl, vbNullString)
            PrintLine(dxffl, " 70")
            PrintLine(dxffl, "    1")
            PrintLine(dxffl, " 40")
            PrintLine(dxffl, "0.0")
            PrintLine(dxffl, " 41")
            PrintLine(dxffl, "1.0")
            PrintLine(dxffl, " 50")
            PrintLine(dxffl, "0.0")
            PrintLine(dxffl, " 71")
            PrintLine(dxffl, "    0")
            PrintLine(dxffl, " 42")
            PrintLine(dxffl, "2.5")
            PrintLine(dxffl, "  3")
            PrintLine(dxffl, UCase(sTrimFName(Dxffile)) + ".SHX")
            fnm = sTrimFPath(Dxffile) + sTrimFName(Dxffile) + ".SHX"
            WriteSHXFile(fnm, avIndex)
            PrintLine(dxffl, "  4")
            PrintLine(dxffl, vbNullString)
        End If
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "ENDTAB")
	End Sub
	''' <summary>
	''' Writes the layer (8), optional linetype (6) and colour (62) group pairs for the current
	''' entity, taken from the state stored by SetDxfLayer, SetDxfStyle and SetDxfColor. It does
	''' nothing when no output file is open.
	''' </summary>
	Public Sub DxfPutLayerColor()
		If dxffl = 0 Then Exit Sub
		PrintLine(dxffl, "  8")
		' An empty layer becomes layer "0", and the shared Layer field itself is changed, so later
		' entities also get "0".
		If Len(Layer) = 0 Then Layer = "0"
		PrintLine(dxffl, Layer)
		Dim linetype As String
		linetype = oModSxd2(avIndex).sLineStyleName(DxfStyle)
		If Len(linetype) <> 0 Then
			PrintLine(dxffl, "  6")
			PrintLine(dxffl, linetype)
		End If
		PrintLine(dxffl, "  62")
		' Str adds a leading space for non-negative numbers, so a colour of 1 is written as "
		' 1".
		PrintLine(dxffl, "   " & Str(DxfClr))
	End Sub
	''' <summary>
	''' Starts a DXF export. It first decides the format, then opens the output, then fills in the
	''' header from up to two template files. The gotos form a loop over stages, and ifd records the
	''' stage: 1 or 3 means the first template is done, so the header variables come next, and 2 or
	''' 4 means the second template is done, so the Sub ends.
	''' </summary>
	Public Sub OpenDxf(ByVal Dxffile As String, ByRef FirstX As Single, ByRef FirstY As Single, ByRef FirstZ As Single, ByRef dminx As Single, ByRef dminy As Single, ByRef dminz As Single, ByRef dmaxx As Single, ByRef dmaxy As Single, ByRef dmaxz As Single)
        Dim dxfp As Short
        Dim lDXF As String
        Dim ifd As Short
        Dim aamsg As String
        Dim hd As String
        Dim hd2 As String
        ' Sets the starting point for handle numbering, which CreateDxfTables and UpdateDXFHeader
        ' count on from.
        lDXFHandle = 156
        ' This order matters: CheckForComplexLineTypes resets IsDXF2000 to False, and
        ' CheckForImages can only set it to True. Images therefore still force the 2000 layout
        ' even when no line style is complex.
        CheckForComplexLineTypes()
        CheckForImages()
        OpenForOutAsciiFile(Dxffile, dxffl)
        m_DxfFile = Dxffile
        m_DxfImageDef = vbNullString
        If IsDXF2000 Then
            hd = oDim(avIndex).sDirOpt + "dxfhead2000_1.opt"
            If Not IsFile(hd) Then CreateOptFile(oDim(avIndex).sDirOpt, "dxfhead2000_1.opt")
            hd2 = oDim(avIndex).sDirOpt + "dxfhead2000_2.opt"
            If Not IsFile(hd2) Then CreateOptFile(oDim(avIndex).sDirOpt, "dxfhead2000_2.opt")
            hd = oDim(avIndex).sDirOpt + "dxfhead2000_1.opt"
            If IsFile(hd) Then
                OpenForInAsciiFile(oDim(avIndex).sDirOpt + "dxfhead2000_1.opt", dxfp)
                ifd = 3
                GoTo SmallDxf_Ret
            End If
        Else
            hd = oDim(avIndex).sDirOpt + "dxfhead1.opt"
            If Not IsFile(hd) Then CreateOptFile(oDim(avIndex).sDirOpt, "dxfhead1.opt")
            hd2 = oDim(avIndex).sDirOpt + "dxfhead2.opt"
            If Not IsFile(hd2) Then CreateOptFile(oDim(avIndex).sDirOpt, "dxfhead2.opt")
            hd = oDim(avIndex).sDirOpt + "dxfhead1.opt"
            If IsFile(hd) Then
                OpenForInAsciiFile(oDim(avIndex).sDirOpt + "dxfhead1.opt", dxfp)
                ifd = 1
                GoTo SmallDxf_Ret
            End If
        End If
' Writes the insertion base, extents and limits between the two templates. When a template cannot
' be opened, control comes straight here or goes to the end, so the file still gets these header
' variables.
SmallDxf:
        aamsg = "  9"
        PrintLine(dxffl, aamsg)
        PrintLine(dxffl, "$INSBASE")
        DXfxyz1(FirstX, FirstY, FirstZ)
        PrintLine(dxffl, aamsg)
        PrintLine(dxffl, "$EXTMIN")
        DXfxyz1(dminx, dminy, dminz)
        PrintLine(dxffl, aamsg)
        PrintLine(dxffl, "$EXTMAX")
        DXfxyz1(dmaxx, dmaxy, dmaxz)
        PrintLine(dxffl, aamsg)
        PrintLine(dxffl, "$LIMMIN")
        DXfxy1(dminx, dminy)
        PrintLine(dxffl, aamsg)
        PrintLine(dxffl, "$LIMMAX")
        DXfxy1(dmaxx, dmaxy)
        If IsDXF2000 Then
            hd2 = oDim(avIndex).sDirOpt + "dxfhead2000_2.opt"
            If IsFile(hd2) Then
                OpenForInAsciiFile(oDim(avIndex).sDirOpt + "dxfhead2000_2.opt", dxfp)
                ifd = 4
                GoTo SmallDxf_Ret
            End If
        Else
            hd2 = oDim(avIndex).sDirOpt + "dxfhead2.opt"
            If IsFile(hd2) Then
                OpenForInAsciiFile(oDim(avIndex).sDirOpt + "dxfhead2.opt", dxfp)
                ifd = 2
                GoTo SmallDxf_Ret
            End If
        End If
SmallDxf_End:
        aamsg = vbNullString
        Exit Sub
SmallDxf_Ret:
        ' A handle of 0 means the template could not be opened, so the copy is skipped and the
        ' stage for ifd carries on.
        If dxfp = 0 Then
            Select Case ifd
                Case 1
                    GoTo SmallDxf
                Case 2
                    GoTo SmallDxf_End
                Case 3
                    GoTo SmallDxf
                Case 4
                    GoTo SmallDxf_End
                Case Else
                    MsgBox("SmallDxf_Ret error at OpenDxf")
            End Select
        End If
        ' Each template line goes through dejikena before it is used. The ENDDXF marker ends a
        ' template and is not copied to the output. A line reading TABLES is first copied and then
        ' followed by the generated STYLE table.
        Do While Not EOF(dxfp)
            lDXF = LineInput(dxfp)
            dejikena(lDXF)
            If lDXF = "ENDDXF" Then
                FileClose(dxfp)
                lDXF = vbNullString
                Select Case ifd
                    Case 1
                        GoTo SmallDxf
                    Case 2
                        GoTo SmallDxf_End
                    Case 3
                        GoTo SmallDxf
                    Case 4
                        GoTo SmallDxf_End
                    Case Else
                        MsgBox("SmallDxf_Ret error at OpenDxf")
                End Select
            Else
                PrintLine(dxffl, lDXF)
            End If
            If lDXF = "TABLES" Then
                CreateDxfTables(Dxffile)
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Sets IsDXF2000 only if at least one of line styles 1 to maxst is complex. It stops at the
    ''' first complex style it finds.
    ''' </summary>
    Private Sub CheckForComplexLineTypes()
        Dim lStyles() As String
        Dim maxst As Short
        Dim i As Short
        IsDXF2000 = False
        maxst = oProp(avIndex).GetLineStyles(lStyles)
        For i = 1 To maxst
            If oProp(avIndex).IsComplexLineStyle(i) Then
                IsDXF2000 = True
                Exit Sub
            End If
        Next i
    End Sub
    Private Sub CheckForImages()
        If oMemWMF(avIndex).MaxItems + oMemBMP(avIndex).MaxItems > 0 Then
            IsDXF2000 = True
        End If
    End Sub
    ''' <summary>
    ''' Writes the demo message as height 0.2 text in colour 1 at the top-left corner (dminx, dmaxy)
    ''' of the extents. The function never assigns a result, so it returns 0.
    ''' </summary>
    Private Function AddDemoMode(ByVal dminx As Single, ByVal dminy As Single, ByVal dmaxx As Single, ByVal dmaxy As Single) As Integer
        Dim clr As Short
        clr = 1
        SetDxfColor(clr)
        Dim angle As Single
        Dim Height As Single
        Dim obl As Single
        Dim Style As String
        angle = 0
        Height = 0.2
        obl = 0
        Style = Nothing
        DxfTEXT(dminx, dmaxy, angle, Height, obl, Style, D_DemoMSG)
    End Function
    ''' <summary>
    ''' Ends the export. The demo text is written first, so it lands among the entities and not
    ''' after the section end. Only the 2000 layout copies a footer template. Both layouts then
    ''' write ENDSEC and EOF and close dxffl.
    ''' </summary>
    Public Sub CloseDxf(ByVal dminx As Single, ByVal dminy As Single, ByVal dmaxx As Single, ByVal dmaxy As Single)
        Dim dxfp As Short
        Dim lDXF As String
        Dim hd As String
        If dxffl = 0 Then Exit Sub
        If oDim(avIndex).fDemoMode Then
            AddDemoMode(dminx, dminy, dmaxx, dmaxy)
        End If
        If IsDXF2000 Then
            hd = oDim(avIndex).sDirOpt + "dxffoot2000.opt"
            If Not IsFile(hd) Then CreateOptFile(oDim(avIndex).sDirOpt, "dxffoot2000.opt")
            hd = oDim(avIndex).sDirOpt + "dxffoot2000.opt"
            If IsFile(hd) Then
                OpenForInAsciiFile(oDim(avIndex).sDirOpt + "dxffoot2000.opt", dxfp)
                Dim dim_i As Short
                dim_i = 1
                If dxfp = 0 Then
                    Select Case dim_i
                        Case 1
                            GoTo CloseFooter
                        Case Else
                            MsgBox("SmallDxf_Ret error at CloseDxf")
                    End Select
                End If
                Do While Not EOF(dxfp)
                    lDXF = LineInput(dxfp)
                    dejikena(lDXF)
                    ' Image definitions gathered in m_DxfImageDef are written just before the
                    ' footer ends. A trailing CrLf is cut off first because PrintLine adds its
                    ' own. Text of two characters or fewer is not written.
                    If lDXF = "ENDDXF" Then
                        If Len(m_DxfImageDef) > Len(vbCrLf) Then
                            If Right(m_DxfImageDef, Len(vbCrLf)) = vbCrLf Then
                                m_DxfImageDef = Mid(m_DxfImageDef, 1, Len(m_DxfImageDef) - Len(vbCrLf))
                            End If
                            PrintLine(dxffl, m_DxfImageDef)
                            m_DxfImageDef = vbNullString
                        End If
                        Exit Do
                    Else
                        PrintLine(dxffl, lDXF)
                    End If
                Loop
            End If
        End If
CloseFooter:
        ' dxfp is still 0 in the plain layout or when the template failed to open, so nothing
        ' needs closing then.
        If dxfp > 0 Then FileClose(dxfp)
        lDXF = vbNullString
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "ENDSEC")
        PrintLine(dxffl, "  0")
        PrintLine(dxffl, "EOF")
        FileClose(dxffl)
    End Sub
    ''' <summary>
    ''' Fills four placeholder tokens in a 2000-layout file: the next handle number as HANDSEED, the
    ''' viewport centre and the view height. For x extents 0..100 and y extents 0..40, the centre is
    ''' (50, 20), and the view height is 1.1 × 100 = 110.
    ''' </summary>
    Public Sub UpdateDXFHeader(ByRef blockname As String, ByRef dminx As Single, ByRef dminy As Single, ByRef dmaxx As Single, ByRef dmaxy As Single)
        If IsDXF2000 = False Then Exit Sub
        If IsFile(blockname) = False Then Exit Sub
        lDXFHandle = lDXFHandle + 1
        Dim fmn As Short
        Dim mx As Single
        Dim my As Single
        Dim Mview As Single
        Dim aablock As String
        Dim alblock As String
        Dim fma As Short
        Dim avTempfile As String
        mx = (dmaxx + dminx) / 2
        my = (dmaxy + dminy) / 2
        ' Mview starts at 0, so after these two checks it holds the larger of the two absolute
        ' extents.
        If System.Math.Abs(dmaxx - dminx) > Mview Then Mview = System.Math.Abs(dmaxx - dminx)
        If System.Math.Abs(dmaxy - dminy) > Mview Then Mview = System.Math.Abs(dmaxy - dminy)
        Mview = 1.1 * Mview
        fmn = FreeFile()
        FileOpen(fmn, blockname, OpenMode.Binary)
        ' Files over 10,000,000 bytes are not loaded whole. They are rewritten one line at a time
        ' into a temporary file, which is then copied back over the original.
        If LOF(fmn) > 10000000 Then 'Large files
            'Going line by line
            FileClose(fmn)
            fmn = FreeFile()
            FileOpen(fmn, blockname, OpenMode.Input)
            avTempfile = GetTempFile("~gv", vbNullString)
            fma = FreeFile()
            FileOpen(fma, avTempfile, OpenMode.Output)
            Do While Not EOF(fmn)
                aablock = LineInput(fmn)
                alblock = Trim(Hex(lDXFHandle))
                Replacement(aablock, "[[[HANDSEED}}]", alblock)
                alblock = sDxfNumber(mx)
                Replacement(aablock, "[[[VPORT12}}]", alblock)
                alblock = sDxfNumber(my)
                Replacement(aablock, "[[[VPORT22}}]", alblock)
                alblock = sDxfNumber(Mview)
                Replacement(aablock, "[[[VPORT40}}]", alblock)
                PrintLine(fma, aablock)
            Loop
            FileClose(fmn)
            FileClose(fma)
            FileCopy(avTempfile, blockname)
            DeleteFile(avTempfile)
            Exit Sub
        End If
        ' A buffer of LOF spaces makes the fixed-length FileGet read the whole file in one call,
        ' with no length prefix.
        aablock = Space(LOF(fmn))
        FileGet(fmn, aablock, -1, False)
        FileClose(fmn)
        alblock = Trim(Hex(lDXFHandle))
        Replacement(aablock, "[[[HANDSEED}}]", alblock)
        alblock = sDxfNumber(mx)
        Replacement(aablock, "[[[VPORT12}}]", alblock)
        alblock = sDxfNumber(my)
        Replacement(aablock, "[[[VPORT22}}]", alblock)
        alblock = sDxfNumber(Mview)
        Replacement(aablock, "[[[VPORT40}}]", alblock)
        ' Only this branch resets the handle counter. After the large-file branch above,
        ' lDXFHandle keeps its increased value.
        lDXFHandle = 0
        ' The file is deleted before it is written again. Opening an existing file in Binary mode
        ' does not shorten it, so a shorter patched text would otherwise leave old bytes at the
        ' end.
        DeleteFile(blockname)
        fmn = FreeFile()
        FileOpen(fmn, blockname, OpenMode.Binary)
        FilePut(fmn, aablock, 1, False)
        FileClose(fmn)
    End Sub


	''' <summary>
	''' An empty file name does nothing. Otherwise, message 27 is shown through sxdmsg before
	''' ExecDxfIn does the import with all the options passed through.
	''' </summary>
	Public Sub InsertDXF(ByRef Fdxf As String, ByRef blockname As String, ByRef BakRnd As Short, ByRef sProperties() As String, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean)
		Dim aamsg As String
		
		If Len(Fdxf) = 0 Then Exit Sub
		GetMessage(27, aamsg, avIndex)
		oModSxd(avIndex).sxdmsg(aamsg, 0)
		aamsg = vbNullString
		oModLb1(avIndex).ExecDxfIn(Fdxf, blockname, BakRnd, sProperties, fNoText, fNoBlock, fNoDimension)
	End Sub
	
	''' <summary>
	''' Works like DxfPutLayerColor, but the caller gives the layer and linetype names. It does not
	''' check whether dxffl is open. An empty sLay is changed to "0" in the caller's variable.
	''' </summary>
	Public Sub PutDXFLayerStyleColor(ByRef sLay As String, ByRef sStyl As String)
		If Len(sLay) = 0 Then sLay = "0"
		PrintLine(dxffl, "  8")
		PrintLine(dxffl, sLay)
		If Len(sStyl) <> 0 Then
			PrintLine(dxffl, "  6")
			PrintLine(dxffl, sStyl)
		End If
		PrintLine(dxffl, "  62")
		PrintLine(dxffl, "   " & Str(DxfClr))
	End Sub
	
	''' <summary>
	''' Stores the layer name for iLayer, which DxfPutLayerColor writes for the following entities.
	''' </summary>
	Public Sub SetDxfLayer(ByRef iLayer As Short)
		Layer = oProp(avIndex).GetLayerName(iLayer)
	End Sub
	
	Public Sub SetDxfColor(ByRef cclr As Short)
		DxfClr = cclr
	End Sub
	
	Public Sub SetDxfStyle(ByRef iStyle As Short)
		DxfStyle = iStyle
	End Sub
	
	''' <summary>
	''' Sets the layer, colour and style for one line, and writes the line only when isBlock is 0.
	''' After cclr has been used as the DXF colour, the caller's variable is overwritten with
	''' DrawClr.
	''' </summary>
	Public Sub NearDXFline(ByRef DrawLay As Short, ByRef isBlock As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef cclr As Short, ByRef DrawClr As Short, ByRef iStyle As Short)
		Layer = oProp(avIndex).GetLayerName(DrawLay)
		SetDxfColor(cclr)
		SetDxfStyle(iStyle)
		If isBlock = 0 Then
			DXFLine(x1, y1, z1, x2, y2, z2)
		End If
		cclr = DrawClr
	End Sub
	
End Class

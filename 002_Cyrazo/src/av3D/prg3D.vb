' Reads a parameter file and an optional t_com.tmp command, has a projection routine build a 3D
' transform, opens conv~dxf.tmp as a DXF for Studio3D, and reports that file name back through the
' parameter file. DXF writing keeps a fixed order: SetDxfLayer, then openDxf, which opens file 5
' and copies two header templates around the extents variables, then the POINT, LINE, CIRCLE and
' TEXT writers, then closeDxf. Each writer emits pairs of group-code and value lines through
' dxfLayColor and DxfNb. The output number in fl and the layer in LAYER are module-wide, and file
' number 1 is reused for every input file.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace av3D
Module prg3D
	Private countr As Short
    Private fl As Short
    Private LAYER As String
	'--------------------------------------------------------------------------------
	
	Sub GetCountry(ByRef country As Short)
		Dim f1 As String
		' countr caches the result, and the file is read only while countr is 0. A result of 1
		' from FnExist sets countr to 1 without opening country.opt; otherwise the first value of
		' that file is read. A stored 0 causes a reread on the next call.
		If countr = 0 Then
			f1 = sDirOpt & "country.opt"
			If FnExist(f1) = 1 Then
				countr = 1
			Else
                FileOpen(1, f1, OpenMode.Input)
                Input(1, countr)
				LibFileIO.FileClose(1)
			End If
		End If
		country = countr
	End Sub
	
	'-------------------------------------------------------------------------------
	Sub DxfNb(ByRef nb As Short, ByRef X As Single)
		Dim st As String
        PrintLine(fl, " " & Str(nb))
        ' Magnitudes below 1 get seven fixed decimals, e.g. 0.25 gives 0.2500000 and -0.5 gives
        ' -0.5000000. VB6.Format follows the culture's decimal separator, and the text is then
        ' passed through AllagiCha with "," and ".".
        If Math.Abs(X) < 1 Then
            st = VB6.Format(X, "###0.0000000")
            AllagiCha(st, ",", ".")
            PrintLine(fl, st)
        Else
            PrintLine(fl, Fnst0(X))
        End If
	End Sub
	
	Sub dxfPOINT(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
        PrintLine(fl, "  0")
        PrintLine(fl, "POINT")
		dxfLayColor()
		DXfxyz1(X, Y, z)
	End Sub
	
	''' <summary>
	''' Codes 10 and 20 carry X and Y, and openDxf reuses this pair for the header's 2D variables.
	''' DXfxyz1 adds 30 for Z, and DXfxyz2 writes 11, 21 and 31 for a line's end point.
	''' </summary>
	Sub DXfxy1(ByRef X As Single, ByRef Y As Single)
		Dim nb As Short
		nb = 10
		DxfNb(nb, X)
		nb = 20
		DxfNb(nb, Y)
	End Sub
	
	Sub DXfxyz1(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
		Dim nb As Short
		DXfxy1(X, Y)
		nb = 30
		DxfNb(nb, z)
	End Sub
	Sub DXfxyz2(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
		Dim nb As Short
		nb = 11
		DxfNb(nb, X)
		nb = 21
		DxfNb(nb, Y)
		nb = 31
		DxfNb(nb, z)
	End Sub
	
	Sub dxfLINE(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        PrintLine(fl, "  0")
        PrintLine(fl, "LINE")
		dxfLayColor()
		DXfxyz1(x1, y1, z1)
		DXfxyz2(x2, y2, z2)
	End Sub
	
	Sub dxfCIRCLE(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef r As Single)
        PrintLine(fl, "  0")
        PrintLine(fl, "CIRCLE")
		dxfLayColor()
		DXfxyz1(X, Y, z)
		Dim nb As Short
		nb = 40
		DxfNb(nb, r)
	End Sub
    ''' <summary>
    ''' After the insertion point come 40 for text height, 1 for the string, 50 for rotation, 41 for
    ''' a fixed width factor of 1, and 7 for the style name. ITEXT and style must each fit on one
    ''' line, since each is written as a single value line.
    ''' </summary>
    Sub dxfTEXT(ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef h As Single, ByRef theta As Single, ByRef style As String, ByRef ITEXT As String)
        PrintLine(fl, "  0")
        PrintLine(fl, "TEXT")
        dxfLayColor()
        DXfxyz1(X, Y, z)
        Dim nb As Short
        nb = 40
        DxfNb(nb, h)
        PrintLine(fl, "  1")
        PrintLine(fl, ITEXT)
        nb = 50
        DxfNb(nb, theta)
        PrintLine(fl, "  41")
        PrintLine(fl, "1")
        PrintLine(fl, "  7")
        PrintLine(fl, style)
    End Sub
	
	''' <summary>
	''' The layer comes from LAYER, so SetDxfLayer must run before any entity is written; group 62
	''' writes the local color at its default of 0.
	''' </summary>
	Sub dxfLayColor()
		Dim color As Short
        PrintLine(fl, "  8")
        PrintLine(fl, LAYER)
        PrintLine(fl, " 62")
        PrintLine(fl, Str(color))
	End Sub
	
	
	'************************************************************************
    Sub openDxf(ByRef dxffile As String, ByRef firstx As Single, ByRef firsty As Single, ByRef firstz As Single, ByRef dminx As Single, ByRef dminy As Single, ByRef dminz As Single, ByRef dmaxx As Single, ByRef dmaxy As Single, ByRef dmaxz As Single)
		Dim s As String
		Dim token As Short
		'*******************************************************************
        fl = 5
        ' The output stays open as file 5 in fl after this sub returns, so the entity writers and
        ' closeDxf can use it; each header template is read in turn as file 1.
        FileOpen(fl, dxffile, OpenMode.Output)
		FileOpen(1, sDirOpt & "dxfhead1.opt", OpenMode.Input)
		
		Dim KMNT As Short
        ' KMNT tells SmallDxf_Ret where to jump after the copy loop: 1 goes back to write the
        ' header variables, 2 exits.
        KMNT = 1
        GoTo SmallDxf
SmallDxf_Ret1:
        ' Header variables under group 9 each get a 10/20 pair: the insertion base from
        ' firstx/firsty, and the extents and limits from the min and max corners.
        PrintLine(fl, "  9")
        PrintLine(fl, "$INSBASE")
        DXfxy1(firstx, firsty)
        PrintLine(fl, "  9")
        PrintLine(fl, "$EXTMIN")
        DXfxy1(dminx, dminy)
        PrintLine(fl, "  9")
        PrintLine(fl, "$EXTMAX")
        DXfxy1(dmaxx, dmaxy)
        PrintLine(fl, "  9")
        PrintLine(fl, "$LIMMIN")
        DXfxy1(dminx, dminy)
        PrintLine(fl, "  9")
        PrintLine(fl, "$LIMMAX")
        DXfxy1(dmaxx, dmaxy)
        FileOpen(1, sDirOpt & "dxfhead2.opt", OpenMode.Input)
        KMNT = 2
        GoTo SmallDxf
SmallDxf_Ret2:
        Exit Sub
SmallDxf:
        ' Copies template lines until end of file or until a line reads ENDDXF after dejikena; the
        ' ENDDXF line itself is not written.
        Do Until EOF(1)
            s = LineInput(1)
            dejikena(s)
            If s = "ENDDXF" Then token = 3 : GoTo mtet
            PrintLine(fl, s)
        Loop
        ' Both ENDDXF and the end of file set token to 3, and mtet returns to the caller only when token is
        ' 3. Nothing resets token.
        token = 3
        GoTo mtet
SmallDxf_Ret:
        Select Case KMNT
            Case 1
                GoTo SmallDxf_Ret1
            Case 2
                GoTo SmallDxf_Ret2
            Case Else
                MsgBox("SmallDxf_Ret error at openDxf")
        End Select
mtet:
        LibFileIO.FileClose(1)
        If token = 3 Then GoTo SmallDxf_Ret
        MsgBox("mtet_Ret error at openDxf")
	End Sub

    Public Sub SetDxfLayer(ByRef lr As String)
        LAYER = lr
    End Sub
	
	''' <summary>
	''' Ends the current section with ENDSEC, adds the EOF marker and closes file fl.
	''' </summary>
	Sub closeDxf()
        PrintLine(fl, "  0")
        PrintLine(fl, "ENDSEC")
        PrintLine(fl, "  0")
        PrintLine(fl, "EOF")
		LibFileIO.FileClose(fl)
	End Sub
    '---------------------------------------------------------------------------------------
    '  3 D     modifications
    '---------------------------------------------------------------------------------------
    Function Start3D(ByRef afile As String) As Boolean
        ' Returns True only after the DXF is built and its name written to afile; every other path
        ' leaves the default False.
        Dim dist, x1, y1, z1, bzcoord, phi, theta, useLayer As Single
        If afile = vbNullString Then Exit Function
        If IsFile(afile) = False Then Exit Function
        ' Fields are read in this fixed order, and the third is read only to move past it. The
        ' file is deleted afterwards and, on success, recreated as the reply.
        FileOpen(1, afile, OpenMode.Input)
        Input(1, prgGlobals.file)
        Input(1, sDirOpt)
        Dim nulfn As String
        Input(1, nulfn)
        Input(1, prgGlobals.SerialNum)
        Input(1, prgGlobals.lastline)
        Input(1, prgGlobals.screenmode)
        Dim k As Short
        Input(1, k)
        Input(1, prgGlobals.init)
        Input(1, prgGlobals.xrv)
        Input(1, prgGlobals.mauro)
        Input(1, prgGlobals.xMouse)
        Input(1, prgGlobals.yMouse)
        Input(1, prgGlobals.moustyp)
        LibFileIO.FileClose(1)
        DeleteFile(afile)
        If prgGlobals.init = 0 Then
            prgGlobals.init = 2
            prgGlobals.SerialNum = 1000
            prgGlobals.lastline = 25
            k = 1
            prgGlobals.xrv = 112
            prgGlobals.mauro = 15
        End If
        '---------------------------------------------------------------------------------
        Dim country As Short
        GetCountry(country)
        '--------------------------------------------------------------------------------
        Dim tcom As String
        Dim ln As String
        Dim is3dopt As Short = 0
        Dim pnt As Short
        Dim w As Single
        Dim iRet As Short
        Dim persp As Short
        tcom = "t_com.tmp"
        ' A nonzero FnExist result skips t_com.tmp; with is3dopt and useLayer still 0, this leads
        ' to the default oblique view with layer choice 0.
        If FnExist(tcom) Then GoTo 90
        FileOpen(1, tcom, OpenMode.Input)
        ln = LineInput(1)
        ' The command is the text between a leading * and the first space: for "*3d_Oblique 1", w
        ' is 12 and Mid(ln, 2, 10) gives 3d_Oblique. Any other first line leaves is3dopt at 0.
        w = modUpgradeFunctions.InStr(ln, " ")
        If Mid(ln, 1, 1) = "*" And w > 2 Then
            ln = Mid(ln, 2, w - 2)
            If ln = "3d_Perspective" Then
                is3dopt = 1
                GoTo 800
            ElseIf ln = "3d_Oblique" Then 
                is3dopt = 2
                GoTo 810
            ElseIf ln = "3d_Orthographic" Then 
                is3dopt = 3
                bzcoord = 0
                theta = 0
                GoTo 830
            ElseIf ln = "3d_Axonometric" Then 
                is3dopt = 4
                GoTo 820
            End If
        End If
        GoTo 100
800:    iRet = 1
        GoTo InpLine
801:    dist = Val(ln)
        iRet = 2
        GoTo InpLine
802:    x1 = Val(ln)
        iRet = 3
        GoTo InpLine
803:    y1 = Val(ln)
        iRet = 4
        GoTo InpLine
804:    z1 = Val(ln)
        iRet = 5
        GoTo InpLine
805:    bzcoord = Val(ln)
        iRet = 6
        GoTo InpLine
806:    phi = Val(ln)
        iRet = 7
        GoTo InpLine
807:    useLayer = Val(ln)
        GoTo 100
810:    iRet = 8
        GoTo InpLine
811:    bzcoord = Val(ln)
        iRet = 9
        GoTo InpLine
812:    theta = Val(ln)
        iRet = 10
        GoTo InpLine
813:    useLayer = Val(ln)
        GoTo 100
830:    iRet = 11
        GoTo InpLine
831:    useLayer = Val(ln)
        GoTo 100
820:    iRet = 12
        GoTo InpLine
821:    bzcoord = Val(ln)
        iRet = 13
        GoTo InpLine
822:    phi = Val(ln)
        iRet = 14
        GoTo InpLine
823:    useLayer = Val(ln)
100:    LibFileIO.FileClose(1)
90:     If useLayer Then pnt = CShort(useLayer) Else pnt = 0
        ' CShort rounds the layer value, and only 1 or 2 are kept: 2.4 gives 2, 3 gives 0.
        If pnt <> 1 And pnt <> 2 Then pnt = 0
        Dim hiddopt As Short
        Dim tran(4, 4) As Single
        ' is3dopt 0 means no usable command, so oblique runs with bzcoord 15 and theta 1. persp
        ' tells Studio3D which routine filled tran: 1 for oblique or orthographic, 2 for
        ' perspective, 3 for axonometric.
        If is3dopt = 0 Then
            persp = 1
            bzcoord = 15#
            theta = 1.0#
            oblique(bzcoord, theta, hiddopt, tran)
        Else
            If is3dopt = 1 Then
                persp = 2
                perspective(x1, y1, z1, bzcoord, phi, dist, hiddopt, tran)
            ElseIf is3dopt = 2 Or is3dopt = 3 Then
                persp = 1
                oblique(bzcoord, theta, hiddopt, tran)
            ElseIf is3dopt = 4 Then
                persp = 3
                axonometric(bzcoord, phi, hiddopt, tran)
            End If
        End If
        frmemory()
        ' A hiddopt of 0 from the projection routine means no output, only a beep.
        If hiddopt = 0 Then
            LibApi.Beep()
        Else
            Dim toFuSoft As String = "sxd3d.tmp"
            Dim dosoft As String = "conv~dxf.tmp"
            Dim kx As Integer = 1
            Dim fstx, fsty, fstz As Single
            Dim dminx, dminy, dminz As Single
            Dim dmaxx, dmaxy, dmaxz As Single
            Dim dxfname As String = "0"
            ' Entities go on layer "0"; the header's insertion base, extents and limits are all
            ' written as 0 from the unset locals.
            SetDxfLayer(dxfname)
            openDxf(dosoft, fstx, fsty, fstz, dminx, dminy, dminz, dmaxx, dmaxy, dmaxz)
            Dim ns As Short
            If kx = 1 Then
                ns = 1
            Else
                ns = 0
            End If
            ' ns is tested again after Studio3D returns: 0 deletes conv~dxf.tmp, and any other
            ' value writes "ok" and that file name into afile as the reply.
            Studio3D(pnt, toFuSoft, tran, persp, ns)
            If kx = 1 Then
                closeDxf()
                If ns = 0 Then
                    Kill(dosoft)
                Else
                    If afile <> vbNullString Then
                        FileOpen(1, afile, OpenMode.Output)
                        PrintLine(1, "ok")
                        PrintLine(1, dosoft)
                        LibFileIO.FileClose(1)
                        Start3D = True
                    End If
                End If
            End If
        End If
        Exit Function
' At end of file is3dopt drops to 0. From then on this skips the read and jumps straight back, so
' every remaining field reuses the last line and the default oblique view replaces the requested
' one.
InpLine:
        If is3dopt = 0 Then
            Select Case iRet
                Case 1
                    GoTo 801
                Case 2
                    GoTo 802
                Case 3
                    GoTo 803
                Case 4
                    GoTo 804
                Case 5
                    GoTo 805
                Case 6
                    GoTo 806
                Case 7
                    GoTo 807
                Case 8
                    GoTo 811
                Case 9
                    GoTo 812
                Case 10
                    GoTo 813
                Case 11
                    GoTo 831
                Case 12
                    GoTo 821
                Case 13
                    GoTo 822
                Case 14
                    GoTo 823
                Case Else
                    MsgBox("InpLine_Ret error at Start3D")
            End Select
        End If
        If Not EOF(1) Then ln = LineInput(1) Else is3dopt = 0
        Select Case iRet
            Case 1
                GoTo 801
            Case 2
                GoTo 802
            Case 3
                GoTo 803
            Case 4
                GoTo 804
            Case 5
                GoTo 805
            Case 6
                GoTo 806
            Case 7
                GoTo 807
            Case 8
                GoTo 811
            Case 9
                GoTo 812
            Case 10
                GoTo 813
            Case 11
                GoTo 831
            Case 12
                GoTo 821
            Case 13
                GoTo 822
            Case 14
                GoTo 823
            Case Else
                MsgBox("InpLine_Ret error at Start3D")
        End Select
    End Function
    Sub frmemory()
    End Sub
    Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)
    End Sub
    Sub kleidimouse(ByRef cs As String)
    End Sub
    ''' <summary>
    ''' textgraphics reads mmy as the cell height and bits as the cell width; both come out as 8
    ''' whatever scr is.
    ''' </summary>
    Sub scrparametr(ByRef scr As Short, ByRef mmy As Short, ByRef bits As Single, ByRef gradr As Short)
        mmy = 8
        gradr = -20480
        bits = 8
        Dim hs As Short = 8
        If scr <> 0 Then
            bits = hs
        End If
    End Sub
    ''' <summary>
    ''' Turns a 1-based text cell into a pixel box. In every screenmode the cell is 8 by 8, so X=3
    ''' and Y=2 give 16,8 to 23,15.
    ''' </summary>
    Sub textgraphics(ByRef X As Short, ByRef Y As Short, ByRef gx1 As Short, ByRef gy1 As Short, ByRef gx2 As Short, ByRef gy2 As Short)
        Dim csx As Short
        Dim csy As Short
        Dim hs As Single
        scrparametr(screenmode, csy, hs, csx)
        csy = csy
        gx1 = (X - 1) * hs
        gy1 = (Y - 1) * csy
        gx2 = gx1 + hs - 1
        gy2 = gy1 + csy - 1
    End Sub
End Module
End Namespace

' Builds a binary file of line records from a drawing. StartDxfToApl reads a parameter file,
' decodes its command into clip and edge-line flags, and passes the drawing to InsertDXFtoAPL. It
' then rewrites that same path with the record file name and the final extents. The record file's
' path comes from SetAplFile or from the parameter file. OpenAplFile, PushAplLine and CloseAplFile
' then work in that order, sharing the handle, the extents and the Sav flag held at module level.
' PushAplLine may clip each line, widens the running extents and writes the line through
' PlotRecWrite.
#If WITH_LABEL_NOTES_PACKAGE <> 1 Then
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Cyrazo.avGenUtilities
Imports Cyrazo.avGraphics
Imports Cyrazo.avDrawObjects
Imports Cyrazo.avMath
Imports Cyrazo.avWindows
Namespace avDxfApl
'****************************************************************************
' DXF - APL FILES TAKE
'****************************************************************************
'*** WRITES GRAPHICS IN A .APL FILE THAT CAN BE DISPLAYED AFTERWARDS BY A
'    DRAWING EDITOR
'    THE FILE IS WRITTEN IN APL - LANGUAGE
'
' LOCAL VARIABLES
'
Friend Module prgDxfApl
    Private fApl As String      'APPLICATION FILE
    ''' <summary>
    ''' Sav is 0 until the first accepted line and 1 after it. CloseAplFile sets it to -1 briefly so
    ''' that OpenAplFile reopens the file without deleting it, then puts it back to 0.
    ''' </summary>
    Private Sav As Short        'VARIABLE TO DETECT FIRST APL LINE
    ''' <summary>
    ''' These are the running extents of all accepted line ends. They start from the first line and
    ''' are only widened after that.
    ''' </summary>
    Private MaxPx As Single     'EXTENT OF SURFACE MAX
    Private MinPx As Single     'EXTENT OF SURFACE MIN
    Private MinPy As Single     'EXTENT OF SURFACE MIN
    Private MaxPy As Single     'EXTENT OF SURFACE MAX
    Private phandle As Short        'HANDLE OF APL FILE (SAME AS DXF)
    ''' <summary>
    ''' When NoWrite is 1, lines still widen the extents but no record is written; command -1 sets
    ''' it.
    ''' </summary>
    Private NoWrite As Short
    Private MakeDnLn As Short       'IF 1 MAKES DOWN  LINE TO CUT SURFACE
    Private MakeUpLn As Short       'IF 1 MAKES UPPER LINE TO CUT SURFACE
    ''' <summary>
    ''' Colour of the edge lines added on close. StartDxfToApl keeps it different from the object's
    ''' attribute.
    ''' </summary>
    Private atr As Short
    Public Sub SetAplFile(ByRef fileApl As String)
        fApl = fileApl
        Sav = 0
    End Sub
    Public Sub KillAplFile()
        DeleteFile(fApl)
    End Sub
    Public Sub OpenAplFile()
        Dim format As Short, CheckExist As Single, tempAplFile As String
        tempAplFile = fApl
        ' A first open starts a fresh file; a reopen from CloseAplFile keeps the records already
        ' written.
        If Sav = 0 Then
            DeleteFile(tempAplFile)
        End If
        If Sav = 0 Then
            CheckExist = 0
        Else
            CheckExist = 1
        End If
        Openf(0, 2, tempAplFile, phandle, format, CheckExist, False)
        tempAplFile = CStr(Nothing)
        SwapSingle(MinPx, MinPy, MaxPx, MaxPy)
        ' The leading record holds the extent rectangle with colour and width zero.
        ' fConvertAplToWMF takes its first record as the window, not as a line.
        Dim zero As Short = 0
        'to draw window
        PlotRecWrite(MinPx, MinPy, MaxPx, MaxPy, zero, zero)
    End Sub
    Public Sub PushAplLine(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef Lxrv As Short, ByRef paxos As Short)
        Dim ok As Short
        ' With command 1 the segment is clipped to the br box, and its ends are moved in place in
        ' the caller's variables. A result of 2 means the segment lies wholly outside, and it is
        ' dropped.
        If goodlay <> 0 Then
            If (nCmnd = 1) Then
                Call psalidisiline(0, 0, brXmin, brYmin, brXmax, brYmax, sx1, sy1, sx2, sy2, ok)
                If ok = 2 Then Exit Sub
            End If
            ' The first accepted line is handed to Equal4Single together with the extents, before
            ' both of its ends widen them.
            If Sav = 0 Then
                Sav = 1
                Equal4Single(MinPx, MinPy, MaxPx, MaxPy, sx1, sy1, sx2, sy2)
            End If
            findmaxminXY(sx1, sy1, MaxPx, MinPx, MaxPy, MinPy)
            findmaxminXY(sx2, sy2, MaxPx, MinPx, MaxPy, MinPy)
            If NoWrite = 0 Then PlotRecWrite(sx1, sy1, sx2, sy2, Lxrv, paxos)
        End If
    End Sub
    Public Sub PlotRecWrite(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef Lxrv As Short, ByRef paxos As Short)
        Dim Lret As Integer, lngtostr As String
        ' The field order matches AplData in prgConvert: x1, y1, x2, y2, colour, width. This lets
        ' fConvertAplToWMF read the records back.
        lngtostr = (Mks(sx1) & Mks(sy1) & Mks(sx2) & Mks(sy2) & Mki(Lxrv) & Mki(paxos))
        Dim Sret As Short, sgm As Short, ireclen As Short
        ireclen = CShort(Len(lngtostr))
        Dim ofs As Short
        SegOffStr(lngtostr, sgm, ofs)
        mLong(sgm, ofs, Lret)
        Sret = 1
        If MBF_Format Then
            CTransIEEE(Sret, Lret)
        End If
        asmwritefFromString(phandle, lngtostr, ireclen)
        lngtostr = CStr(Nothing)
    End Sub
    Public Sub CloseAplFile()
        Dim Zm As Short
        ' Edge lines are added only if some line was accepted. They span the full extent width at
        ' MaxPy (top) and MinPy (bottom), with width 1.
        If Sav = 1 Then
            If MakeUpLn = 1 Then
                PlotRecWrite(MinPx, MaxPy, MaxPx, MaxPy, atr, 1)
            End If
            If MakeDnLn = 1 Then
                PlotRecWrite(MinPx, MinPy, MaxPx, MinPy, atr, 1)
            End If
        End If
        Closef(phandle, Zm)
        ' Sav -1 makes OpenAplFile keep the file and write the window record again, now with the
        ' final extents. Sav then returns to 0 for the next file.
        Sav = -1
        OpenAplFile()
        Sav = 0
        Closef(phandle, Zm)
    End Sub
    Public Sub findmaxminXY(ByRef sx1 As Single, ByRef sy1 As Single, ByRef MaxPx As Single, ByRef MinPx As Single, ByRef MaxPy As Single, ByRef MinPy As Single)
        findmaxminApl(sx1, MaxPx, MinPx)
        findmaxminApl(sy1, MaxPy, MinPy)
    End Sub
    ''' <summary>
    ''' This only widens the bounds. With max 5 and min 1, a value of 7 makes max 7, and a value of
    ''' 3 changes nothing.
    ''' </summary>
    Public Sub findmaxminApl(ByRef aX1 As Single, ByRef amaxx As Single, ByRef aminx As Single)
        If aX1 > amaxx Then
            amaxx = aX1
        End If
        If aX1 < aminx Then
            aminx = aX1
        End If
    End Sub
    Public Function StartDxfToApl(ByRef afile As String) As Boolean
        Dim nm As Short
        Dim AtrOb As Short
        Dim pphi1 As Single
        Dim xx As Single
        Dim yy As Single
        Dim zz As Single
        If afile = CStr(Nothing) Then
            Beep()
            Exit Function
        End If
        If Not IsFile(afile) Then Beep() : Exit Function
        nm = FreeFile()
        ' Fields are read one by one in a fixed order, so this must match the parameter file's
        ' layout exactly. The file is deleted after reading and later rewritten with the results.
        FileOpen(nm, afile, OpenMode.Input)
        file = LineInput(nm)
        Input(nm, sDirOpt)
        drive = LineInput(nm)
        Input(nm, serialnum)
        Input(nm, lastline)
        Input(nm, screenmode)
        Dim format As Short
        Input(nm, format)
        Input(nm, init)
        Input(nm, xrv)
        Input(nm, mauro)
        Input(nm, xmouse)
        Input(nm, ymouse)
        Input(nm, moustyp)
        Dim sNot As String
        '***** Application File
        sNot = LineInput(nm)
        fApl = LineInput(nm)
        '******
        Input(nm, AtrOb)
        Dim Scomment As String
        Scomment = LineInput(nm)
        dejikena(Scomment)
        Input(nm, pphi1)
        Input(nm, nCmnd)
        Input(nm, brXmin)
        Input(nm, brXmax)
        Input(nm, brYmin)
        Input(nm, brYmax)
        Input(nm, brZmin)
        Input(nm, brZmax)
        avDxfIn.prgSxd.SetTextW(pphi1)
        FileClose(nm)
        DeleteFile(afile)
        If init = 0 Then
            init = 2
            serialnum = 1000
            lastline = 25
            format = 1
            xrv = 112
            mauro = 15
            If drive = CStr(Nothing) Then
                driv(drive)
            End If
        End If
        NoWrite = 0
        MakeUpLn = 0
        MakeDnLn = 0
        ' Command codes: -1 records extents only; 1 clips to the br box; 2, 3 and 4 also clip, and
        ' add both edge lines, the bottom one or the top one.
        If nCmnd = -1 Then
            nCmnd = 0
            NoWrite = 1
        End If
        If nCmnd = 1 Then
            MakeUpLn = 0
            MakeDnLn = 0
        End If
        If nCmnd = 2 Then
            MakeUpLn = 1
            MakeDnLn = 1
            nCmnd = 1
        End If
        If nCmnd = 3 Then
            MakeDnLn = 1
            nCmnd = 1
        End If
        If nCmnd = 4 Then
            MakeUpLn = 1
            nCmnd = 1
        End If
        ' When only the bottom edge line is wanted, the top of the clip box is raised by 0.5.
        If MakeUpLn = 0 And MakeDnLn = 1 And nCmnd = 1 Then
            brYmax = CSng(brYmax + 0.5)
        End If
        ' atr ends up 1 when AtrOb is 0 and 0 otherwise, so the edge lines never share the
        ' object's attribute.
        atr = 0
        If atr = AtrOb Then
            atr = atr + 1
            If atr = 16 Then
                atr = 0
            End If
        End If
        zz = 0
        xx = 0
        yy = 0
        Dim Error1 As Boolean
        InsertDXFtoAPL(fApl, xx, yy, zz, sNot, atr, AtrOb, Scomment, Error1)
        ' On success the parameter path is rewritten with the record file name and MinPx, MinPy,
        ' MaxPx, MaxPy. On error the function returns False, and the parameter file is already
        ' gone.
        If Not Error1 Then
            If afile = CStr(Nothing) Then Exit Function
            nm = FreeFile()
            FileOpen(nm, afile, OpenMode.Output)
            PrintLine(nm, fApl)
            PrintLine(nm, sNumber(MinPx))
            PrintLine(nm, sNumber(MinPy))
            PrintLine(nm, sNumber(MaxPx))
            PrintLine(nm, sNumber(MaxPy))
            FileClose(nm)
            StartDxfToApl = IsFile(afile)
        End If
    End Function
    Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)
    End Sub
    Public Sub keystroke(ByRef cs As String)
        cs = CStr(Nothing)
    End Sub
    Public Sub FileFree(ByRef nm As Short)
        ' Probes file numbers 1 to 30, skipping 7. LOF on an unopened number raises an error,
        ' whose handler sets Latos to 11, and that marks the number as free.
        On Error GoTo L1
        Dim f As Short, cError As Single
        cError = Latos
        nm = 0
        For f = 1 To 30
            Latos = 0
            Dim mn As Single
            mn = VB.LOF((f))
            If Latos = 11 And f <> 7 Then
                nm = f
                Exit For
            End If
        Next
        ' With no free number it beeps three times and returns 1. Latos is restored to its value
        ' on entry.
        If nm = 0 Then Beep() : Beep() : Beep() : nm = 1
        On Error Resume Next
        Latos = cError
        Exit Sub
L1:
        Latos = 11
        Resume Next
    End Sub
End Module
End Namespace
#End If

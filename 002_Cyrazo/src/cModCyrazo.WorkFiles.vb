' Holds the input dialogs, file-name checks and record writers of the drawing module. Each dialog
' builds labelled fields ending in "_", shows them through InputSxdBox, then parses the returned
' text with Val and checks its range. The 3D temporary file follows the order Open3DFile, then
' Write3Dxyz for each record, then Close3DFile. The TPL plot file follows OpenPrintFile, then
' PushPlotLine, then ClosePrintFile. Each writer keeps its running extents in shared fields
' (close3d and dMinPx… for 3D, Sav and MinPx… for plots) and writes the extents record again when
' the file is closed. The Near… routines clear or save object data held in extended memory or in
' the swap files.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Cyrazo.EVS.prgMath.LibMath
Imports Cyrazo.EVS.prgText.LibText
Imports Cyrazo.EVS.prgMemory.LibMemory
Imports Cyrazo.EVS.prgGen.LibGen
Imports Cyrazo.EVS.prgFileIO.LibFileIO

Partial Friend Class cModCyrazo

    ''' <summary>
    ''' Asks for a vertex count. Only entries from 3 to 60 are kept; for example, "2" or "61" shows
    ''' message 14 and sets boxans to 0. The value stays a Single, so "7.5" passes as 7.5.
    ''' </summary>
    Public Sub VerticesDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef numberVrt As Single)
        Dim mtext As String
        Dim maxVrt As String
        Dim boxname(1) As String
        Dim dw71 As String
        Dim ansewer, clok, okmax, maxle, maxint As Short

        GetMessage(51, mtext, avIndex)
        boxname(1) = mtext & Space(4) & "_"
        boxans = 1
        oModSxd1(avIndex).InputSxdBox(boxname, boxans, viewcl, 0)
        dw71 = boxname(1)
        Erase boxname
        numberVrt = Val(dw71)
        mtext = vbNullString
        If boxans = 1 Then
            ' The range is tested only when the dialog returned boxans = 1, so a cancelled box
            ' never shows the warning.
            If numberVrt < 3 Or numberVrt > 60 Then
                oModSxd1(avIndex).ShowMessage(14)
                boxans = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for array repeat counts in X and Y. Zero inputs are first replaced by 2 and 1 so the
    ''' fields never open empty. The returned text is truncated with Int(Val(...)), so "3.9" becomes
    ''' 3 and non-numeric text becomes 0.
    ''' </summary>
    Public Sub ArrayDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef MultiMx As Single, ByRef MultiMy As Single)
        Dim mrs As Short
        Dim maxle As Single
        Dim mtext, mx, my_Renamed As String
        Dim boxname(2) As String
        Dim dw71 As String

        '            ALWAYS MULTIPLE
        If MultiMx = 0 Then
            MultiMx = 2
        End If
        If MultiMy = 0 Then
            MultiMy = 1
        End If
        ' Each number is padded to at least 3 characters so both fields open with the same width.
        maxle = 3
        MakeTwoNumbers(maxle, MultiMx, MultiMy, mx, my_Renamed)
        GetMessage(52, mtext, avIndex)
        boxname(1) = mtext & " X= " & mx & "_"
        boxname(2) = mtext & " Y= " & my_Renamed & "_"
        boxans = 1
        oModSxd1(avIndex).InputSxdBox(boxname, boxans, viewcl, 0)
        mx = boxname(1)
        my_Renamed = boxname(2)
        Erase boxname
        MultiMx = Int(Val(mx))
        MultiMy = Int(Val(my_Renamed))
        mx = vbNullString
        my_Renamed = vbNullString
        mtext = vbNullString
    End Sub

    ' Convert to Fst, two numbers
    Public Sub MakeTwoNumbers(ByRef maxle As Single, ByRef MultiMx As Single, ByRef MultiMy As Single, ByRef mx As String, ByRef my_Renamed As String)
        MakeOneNumber(maxle, MultiMx, mx)
        MakeOneNumber(maxle, MultiMy, my_Renamed)
    End Sub

    ' Convert to Fst, one number
    Public Sub MakeOneNumber(ByRef maxle As Single, ByRef m1 As Single, ByRef M As String)
        ' A result of a single space is shown as "0". Shorter text is padded on the right, so
        ' maxle = 6 turns "12" into "12" followed by four spaces; longer text is left as is.
        M = Fnst(m1)
        If M = " " Then
            M = "0"
        End If
        If maxle > Len(M) Then
            M = M & Space(maxle - Len(M))
        End If
    End Sub

    ''' <summary>
    ''' Parses mx as a 0..255 value with Int(Val(mx)), so "12.7" gives 12. Outside that range (for
    ''' example "-1", or "-0.5", which Int makes -1), hxos is called and GrClr falls back to
    ''' oldgrclr. Non-numeric text gives 0, which is accepted.
    ''' </summary>
    Public Sub GetDtByteValue(ByRef GrClr As Short, ByRef oldgrclr As Short, ByRef mx As String)
        Dim mxint As Single

        mxint = Int(Val(mx))
        If mxint < 0 Or mxint > 255 Then
            hxos()
            GrClr = oldgrclr
            Exit Sub
        End If
        GrClr = mxint
    End Sub

    '     By GrClr and LayerNo, also considers OldGrclr and Oldlayer
    Public Sub LayerColorDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef GrClr As Short, ByRef GrPax As Short, ByRef GrStyle As Short, ByRef GrPtype As Short, ByRef LayerNo As Short, ByRef MaxLayer As Short, ByRef GrSthZ1 As Single, ByRef GrSthZ2 As Single, ByRef GrTxtSt As Short, ByRef GrtxtScl As Single)
        Dim grxal, OldGrclr, clok, oklayer, Oldlayer, oldGrPax, oldGrStyle, oklayerNor, MaxWitKi As Short
        Dim oldGrPtype, oldGrTxtSt As Short
        Dim GrPtypeCap As String
        Dim mtext As String
        Dim mtext2 As String
        Dim mtext3 As String
        Dim boxname(9) As String
        Dim dtcmd(7) As String
        Dim boxuo As String
        Dim maxle, maxint, lblLen As Single
        Dim sGrClr, sLayerNo, sGrPax, sGrStyle, sGrTxtSt, sGrPtype As Single
        Dim allmx, ally, allGrPtype, mkilm, allGrSthZ1, allGrSthZ2, allGrTxtScl, allGrStyle As String
        Dim allGrTxtSt As String

        ' The incoming values are kept so that each field can fall back to its old value if
        ' GetDtByteValue rejects it.
        OldGrclr = GrClr
        Oldlayer = LayerNo
        oldGrStyle = GrStyle
        oldGrPax = GrPax
        sGrClr = GrClr
        sLayerNo = LayerNo
        sGrPax = GrPax
        sGrStyle = GrStyle
        sGrTxtSt = GrTxtSt

        ' The fields are padded to 6 characters; maxint is the limit passed to elegmhkos for the
        ' two longer labels.
        maxle = 6
        maxint = 32

        MakeTwoNumbers(maxle, sGrClr, sLayerNo, allmx, ally)
        sGrPtype = GrPtype
        oldGrPtype = GrPtype
        MakeOneNumber(maxle, sGrPtype, allGrPtype)
        MakeTwoNumbers(maxle, sGrPax, sGrStyle, mkilm, allGrStyle)
        MakeTwoNumbers(maxle, GrSthZ1, GrSthZ2, allGrSthZ1, allGrSthZ2)
        MakeTwoNumbers(maxle, sGrTxtSt, GrtxtScl, allGrTxtSt, allGrTxtScl)

        GetMessage(56, mtext2, avIndex)
        GetMessage(57, mtext3, avIndex)
        GetMessage(42, mtext, avIndex)

        ' Message 42 holds seven labels packed at equal width, so each label is Len/7 characters
        ' long. For a 70-character message elen is 10, and label k is characters (k-1)*10+1
        ' through k*10.
        Dim elen As Short = Len(mtext) / 7
        lblLen = Len(mtext3)
        If lblLen < Len(mtext2) Then
            lblLen = Len(mtext2)
        End If
        lblLen = lblLen + 1
        elegmhkos(mtext2, lblLen, maxint)
        elegmhkos(mtext3, lblLen, maxint)

        ' The short labels are padded by the gap to the longer label width. For example, if lblLen
        ' ends as 15 and elen is 10, boxuo is five spaces, so every "= " lines up; a negative gap
        ' gives no padding.
        If lblLen > elen Then
            lblLen = lblLen - elen
        Else
            lblLen = 0
        End If
        boxuo = Space(lblLen)
        mtext2 = mtext2 & "= "
        mtext3 = mtext3 & "= "

        For grxal = 1 To 7
            dtcmd(grxal) = Mid(mtext, (grxal - 1) * elen + 1, elen) & boxuo & "= "
        Next grxal
        mtext = vbNullString

        ' Field 1 is the layer and field 2 is the colour, which is why allmx and ally are read
        ' back from boxname(2) and boxname(1).
        boxname(1) = dtcmd(1) & ally & "_"
        boxname(2) = dtcmd(2) & allmx & "_"
        boxname(3) = dtcmd(3) & mkilm & "_"
        boxname(4) = dtcmd(4) & allGrStyle & "_"
        boxname(5) = dtcmd(5) & allGrPtype & "_"
        boxname(6) = dtcmd(6) & allGrSthZ1 & "_"
        boxname(7) = dtcmd(7) & allGrSthZ2 & "_"
        boxname(8) = mtext2 & allGrTxtSt & "_"
        boxname(9) = mtext3 & allGrTxtScl & "_"

        boxans = 1
        oModSxd1(avIndex).InputSxdBox(boxname, boxans, viewcl, 0)
        allmx = boxname(2)
        ally = boxname(1)
        mkilm = boxname(3)
        allGrStyle = boxname(4)
        allGrPtype = boxname(5)
        allGrSthZ1 = boxname(6)
        allGrSthZ2 = boxname(7)
        allGrTxtSt = boxname(8)
        allGrTxtScl = boxname(9)
        Erase boxname
        Erase dtcmd
        ' The entries are applied only when the dialog returned boxans = 1; otherwise the caller's
        ' values and oProp stay unchanged.
        If boxans = 1 Then
            GetDtByteValue(GrClr, OldGrclr, allmx)
            If GrClr > 255 Then
                GrClr = GrClr Mod 256
            End If
            GetDtByteValue(LayerNo, Oldlayer, ally)
            ' The layer must lie within 0..MaxLayer. If it doesn't, hxos is called and the old
            ' layer is restored.
            If LayerNo > MaxLayer Or LayerNo < 0 Then
                hxos()
                LayerNo = Oldlayer
            End If
            GetDtByteValue(GrPax, oldGrPax, mkilm)
            ' A pen width of 0 is raised to 1.
            If GrPax = 0 Then
                GrPax = 1
            End If
            GetDtByteValue(GrStyle, oldGrStyle, allGrStyle)
            GetDtByteValue(GrPtype, oldGrPtype, allGrPtype)
            ' Text style has no caller fallback: a rejected entry and any value below 1 both end
            ' as 1.
            oldGrTxtSt = 1
            GetDtByteValue(GrTxtSt, oldGrTxtSt, allGrTxtSt)
            If GrTxtSt < 1 Then
                hxos()
                GrTxtSt = 1
            End If
            ' The elevation, height and text scale are taken with Val and are not range-checked.
            GrSthZ1 = Val(allGrSthZ1)
            GrSthZ2 = Val(allGrSthZ2)
            GrtxtScl = Val(allGrTxtScl)

            ' The accepted values are copied into the current view's oProp, so later drawing uses
            ' them.
            oProp(avIndex).WidthPen = GrPax
            oProp(avIndex).ColorPenIndex = GrClr
            oProp(avIndex).LineStyle = GrStyle
            oProp(avIndex).PointStyle = GrPtype
            oProp(avIndex).LayerPen = LayerNo
            oProp(avIndex).TextScale = GrtxtScl
            oProp(avIndex).FontNumber = GrTxtSt

            oProp(avIndex).Elevation3D = GrSthZ1
            oProp(avIndex).Height3D = GrSthZ2
        End If
        FreStrings6(allmx, ally, mkilm, allGrStyle, allGrSthZ1, allGrPtype)
        FreStrings6(allGrTxtSt, allGrTxtScl, allGrSthZ2, mtext2, mtext3, boxuo)
    End Sub

    ''' <summary>
    ''' Sets six strings to vbNullString in one call; the dialogs use it to drop their work strings.
    ''' </summary>
    Public Sub FreStrings6(ByRef v1 As String, ByRef v2 As String, ByRef v3 As String, ByRef v4 As String, ByRef v5 As String, ByRef v6 As String)
        v1 = vbNullString
        v2 = vbNullString
        v3 = vbNullString
        v4 = vbNullString
        v5 = vbNullString
        v6 = vbNullString
    End Sub

    ''' <summary>
    ''' Asks for a divide count. Values from 0 to 32000 are truncated with Int; anything else, or a
    ''' cancelled box, gives DivideCount = 0. hxos is called for any result of 1 or less, even when
    ''' boxans stays 1.
    ''' </summary>
    Public Sub DivideDialogBox(ByRef viewcl As Short, ByRef boxans As Short, ByRef DivideCount As Short)
        Dim boxname(1) As String
        Dim mtext As String
        Dim dw71 As String
        Dim clok As Short
        Dim maxint As Single

        GetMessage(53, mtext, avIndex)
        boxname(1) = mtext & Space(4) & "_"
        mtext = vbNullString
        boxans = 1
        oModSxd1(avIndex).InputSxdBox(boxname, boxans, viewcl, 0)
        dw71 = boxname(1)
        Erase boxname
        maxint = Val(dw71)
        If maxint > 32000 Or maxint < 0 Then
            boxans = 0
        End If
        If boxans = 1 Then
            DivideCount = Int(maxint)
        Else
            DivideCount = 0
        End If
        If DivideCount <= 1 Then
            hxos()
        End If
    End Sub

    ' Checks if it exists, if not it adds the right extension.
    Public Sub CheckExistFileAddExt(ByRef cfl As String, ByRef chext As String, ByRef okchk As Short)
        ' okchk ends as 1 only when cfl, or cfl with ".chext" appended, passes FnExist with 0.
        ' Every other path leaves it 0.
        Dim dtnext As String
        Dim sved As String
        Dim okgo, okpo As Short
        Dim juac, clupos, sokl, sokli As Single

        okchk = 0
        dejikena(cfl)
        If Len(cfl) = 0 Or Len(chext) = 0 Then
            Exit Sub
        End If
        ' If the file already exists, make it okchk=1
        If FnExist(cfl) = 0 Then
            okchk = 1
            Exit Sub
        End If
        ' The extension search works on copies that have gone through mikra, so cfl itself is
        ' changed only by the append.
        sved = cfl
        mikra(sved)
        dtnext = chext
        mikra(dtnext)
        ' Find the extension in the filename
        clupos = InStr(sved, "." & dtnext)
        ' If the extension is not there - add the right extension
        Dim p1 As Single
        If clupos = 0 Then
            ' A leading ".." is skipped so that a parent-folder prefix is not taken as an
            ' extension dot. For example, "..\plan" with chext "dxf" becomes "..\plan.dxf".
            If Mid(sved, 1, 2) = ".." Then
                p1 = 3
            Else
                p1 = 1
            End If
            clupos = InStr(p1, sved, ".")
            ' A dot before the last character means the name already has some other extension,
            ' such as "plan.old", and it is left alone. A trailing dot, as in "plan.", does not
            ' count.
            If clupos <> 0 And clupos < Len(sved) Then
                GoTo gtofin
            End If
            cfl = cfl & "." & chext
            If FnExist(cfl) = 0 Then
                okchk = 1
            Else
                ' When the extended name is not found, cfl is set back to the mikra-processed copy
                ' held in sved, not to the text the caller passed.
                cfl = sved
            End If
        End If
        sved = vbNullString
        dtnext = vbNullString
gtofin:
    End Sub

    ' CHECKS Dxf and TPL file :  no weirdos or wrong format. Also no path
    Public Sub CheckFileName(ByRef dtFile As String, ByRef boxans As Short)
        ' An empty name returns with boxans unchanged.
        Dim mkr, chlen, mko, Los As Single
        Dim okbad As String

        If Len(dtFile) = 0 Then
            Exit Sub
        End If
        mkr = InStr(dtFile, ":")
        ' A colon is accepted only when it is absent or at position 2, as in "C:\a.tpl"; "ab:c" is
        ' rejected. A backslash is not in the rejected set.
        If mkr = 0 Or mkr = 2 Then
            okbad = "/={[]}()*?"
            chlen = Len(okbad)
            For Los = 1 To chlen
                If InStr(dtFile, Mid(okbad, Los, 1)) <> 0 Then
                    GoTo landf
                End If
            Next Los
            ' Allow file to be saved
            If boxans = 0 Then
                boxans = 1
            End If
            okbad = vbNullString
            Exit Sub
        End If
landf:
        ' An invalid name beeps only if the caller was about to accept it, then forces boxans to
        ' 0.
        If boxans = 1 Then
            LibApi.Beep()
        End If
        boxans = 0
        okbad = vbNullString
    End Sub

    Public Sub Open3DFile()
        Dim mtempx2, mtempx1, dirfcr As Single

        Dim clupos As String = oDim(avIndex).sWorkDir & "sxd3D.tmp"
        ' While close3d is 1, the 3D file is reopened with dirfcr = 1 and is not deleted. In every
        ' other state the old sxd3D.tmp is deleted first and dirfcr is 0.
        If close3d = 1 Then
            dirfcr = 1
        Else
            DeleteFile(clupos)
            dirfcr = 0
        End If
        mtempx1 = 0
        mtempx2 = 2
        Openf(mtempx1, mtempx2, clupos, dhandle, 0, dirfcr, False)
        clupos = vbNullString
    End Sub

    ' Read the 3D information into Zstathm(1) - Zstathm(2) and the plane
    Public Sub Zet3d(ByRef ssegkm As Short, ByRef soff0 As Short, ByRef clipos As Short, ByRef StartPos As Short, ByRef xyzw As Short, ByRef one As Short, ByRef Zstathm() As Single, ByRef NowPlane As Short)
        ' Reads two Singles (8 bytes, so Zstathm(1) and Zstathm(2)) and the plane byte that
        ' follows them. The read position is clipos + StartPos - xyzw - one inside the buffer
        ' segment ssegkm:soff0; for clipos 10, StartPos 5 and xyzw = one = 1, the Z values start
        ' at 13.
        Dim segakm, segcoll, zseg, zoff As Short
        Dim Sakografo As Short
        Dim semikos As Short
        Dim ikos As Short
        Dim ko As Single

        ' move to current position
        ko = Fnr(clipos) + Fnr(StartPos - xyzw - one)
        semikos = Fni(ko)
        Sakografo = 8
        ptr86(zseg, zoff, VarPtr(Zstathm, 1))
        AddToOffset(ssegkm, soff0, semikos, segakm, segcoll)
        ' Move 8 bytes of the current position to Zstathm
        MoveBytes(Sakografo, segakm, segcoll, zseg, zoff, 0)
        ' Convert to IEEE ?
        If MBF_Format Then
            ' When MBF_Format is set, the stored values are converted with IEEEs before use.
            Zstathm(1) = IEEEs(Zstathm(1))
            Zstathm(2) = IEEEs(Zstathm(2))
        End If
        ' Move the byte after the Z values to NowPlane
        ko = Fnr(semikos) + Fnr(Sakografo + one)
        ikos = Fni(ko)
        ByteGetMidArr(ssegkm, soff0, ikos, NowPlane)
    End Sub

    ' Write one 3D record to the 3D file and keep the 3D extents
    Public Sub Write3Dxyz(ByRef PolyOn As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef Sz1 As Single, ByRef Sz2 As Single, ByRef NowPlane As Short, ByRef Lxrv As Short, ByRef Paxos As Short, ByRef DrawSt As Short)
        Dim Write_Renamed As String
        Dim lok As Short
        Dim lenW As Short
        Dim itemp, rset As Short
        Dim mMax3dz As Single

        ' An ordinary record with no height (Sz2 = 0) and plane 0 is not written. A PolyOn of -1
        ' marks the extents record from Close3DFile, which always passes this test and is stored
        ' with PolyOn 0.
        If Sz2 = 0 And NowPlane = 0 And PolyOn <> -1 Then
            Exit Sub
        End If
        If PolyOn = -1 Then
            PolyOn = 0
        End If
        If close3d <> 0 Then
            GoTo gtofin
        End If
        ' When close3d is 0 the record is written first. lok = 1 then sends control back to label
        ' 1, which seeds the extents from the first point and sets close3d to 1.
        lok = 1
        GoTo 2
1:
        dMaxPx = x1
        dMinPx = x1
        dMaxPy = y1
        dMinPy = y1
        dMaxPz = z1
        dMinPz = z1
        close3d = 1
gtofin:
        ' close3d = 2 is set only while Close3DFile writes the extents record, so that record does
        ' not widen the extents it reports.
        If close3d <> 2 Then
            ' Both the base (z + Sz1) and the top (z + Sz1 + Sz2) of each segment are added to the
            ' 3D extents.
            LineMinMaxXYZ(dMinPx, dMaxPx, dMinPy, dMaxPy, dMinPz, dMaxPz, x1, y1, z1 + Sz1, x2, y2, z2 + Sz1)
            ' Now with elevation
            mMax3dz = Sz1 + Sz2
            LineMinMaxXYZ(dMinPx, dMaxPx, dMinPy, dMaxPy, dMinPz, dMaxPz, x1, y1, z1 + mMax3dz, x2, y2, z2 + mMax3dz)
        End If
        lok = 2
2:
        ' The record holds PolyOn, both endpoints, Sz1, Sz2, the plane as one character, then
        ' Lxrv, Paxos and DrawSt. Zet3d reads the two Singles and the plane byte back out of a
        ' buffer holding this data.
        Write_Renamed = Mki(PolyOn) & FnMks6(x1, y1, z1, x2, y2, z2) & Mks(Sz1) & Mks(Sz2) & Chr(NowPlane) & Mki(Lxrv) & Mki(Paxos) & Mki(DrawSt)
        lenW = Len(Write_Renamed)
        ' Write on 3D file
        asmwritefFromString(dhandle, Write_Renamed, lenW)
        Write_Renamed = vbNullString
        ' lok acts as a return address for the GoTo-based subroutine at label 2. Any other value
        ' reaches the MsgBox.
        Select Case lok
            Case 1
                GoTo 1
            Case 2
                Exit Sub
        End Select
        MsgBox("WrtRec_Ret error at Write3Dxyz")
    End Sub

    Public Sub Close3DFile()
        Dim SetPos As Short
        Dim Setcur, SetNum, SetStyl As Short
        Dim fi1st, fi8th As Single

        ' The file is closed and reopened through Open3DFile while close3d is still 1, so the
        ' written records are kept. The extents are then written as one more record, with both
        ' heights passed as 0.
        Closef(dhandle, SetPos)
        Open3DFile()

        close3d = 2
        Write3Dxyz(-1, dMinPx, dMinPy, dMinPz, dMaxPx, dMaxPy, dMaxPz, fi1st, fi8th, 0, Setcur, SetNum, SetStyl)
        Closef(dhandle, SetPos)
        ' close3d returns to 0, so the next Write3Dxyz call starts the extents again.
        close3d = 0
    End Sub

    ''' <summary>
    ''' lPlot = 1 turns on clipping in PushPlotLine; the corners pass through SwapSingle before they
    ''' are stored in clMinPx….
    ''' </summary>
    Public Sub SetPlotClip(ByRef lPlot As Short, ByRef pzX1 As Single, ByRef pzY1 As Single, ByRef pzX2 As Single, ByRef pzY2 As Single)
        clPlot = lPlot
        SwapSingle(pzX1, pzY1, pzX2, pzY2)
        Equal4Single(clMinPx, clMinPy, clMaxPx, clMaxPy, pzX1, pzY1, pzX2, pzY2)
    End Sub

    Public Sub OpenPrintFile()
        Dim cfx, dirfcr, mfile As Single

        Dim mkil As String = oDim(avIndex).sCyrazoFile & ".TPL"
        ' Sav = 0 means a new plot, so the old TPL file is deleted. ClosePrintFile sets Sav = -1
        ' before calling here, which keeps the file and opens it with mfile = 1.
        If Sav = 0 Then
            DeleteFile(mkil)
        End If
        dirfcr = 0
        cfx = 2
        If Sav = 0 Then
            mfile = 0
        Else
            mfile = 1
        End If
        Openf(dirfcr, cfx, mkil, phandle, 0, mfile, False)
        mkil = vbNullString
        ' Every open writes a kind-0 rectangle record with the current MinPx… extents.
        SwapSingle(MinPx, MinPy, MaxPx, MaxPy)
        PlotRecWrite(0, MinPx, MinPy, MaxPx, MaxPy, 0, 0, 0)
    End Sub

    ' Add the line to the *.TPL file
    Public Sub PushPlotLine(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef Paxos As Short, ByRef DrawStl As Short, ByRef Lxrv As Short)
        Dim sPDrLine As Short

        ' Clip to the plot window
        If clPlot = 1 Then
            ' psalidisilineW returns sPDrLine = 2 for a line that is dropped by the plot window.
            psalidisilineW(clMinPx, clMinPy, clMaxPx, clMaxPy, sx1, sy1, sx2, sy2, sPDrLine)
            If sPDrLine = 2 Then
                Exit Sub
            End If
        End If
        ' *.TPL rectangle
        If Sav = 0 Then
            Sav = 1
            Equal4Single(MinPx, MinPy, MaxPx, MaxPy, sx1, sy1, sx2, sy2)
        End If
        FindMaxMinXY(sx1, sy1, MaxPx, MinPx, MaxPy, MinPy)
        FindMaxMinXY(sx2, sy2, MaxPx, MinPx, MaxPy, MinPy)
        PlotRecWrite(0, sx1, sy1, sx2, sy2, Lxrv, Paxos, DrawStl)
    End Sub

    ' To write the line in the *.TPL file
    Public Sub PlotRecWrite(ByRef kind As Short, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef Lxrv As Short, ByRef Paxos As Short, ByRef DrawStl As Short)
        Dim TPLbuffer As String
        Dim lenW As Short

        ' Each record is kind, four coordinates, then Lxrv, Paxos and DrawStl. OpenPrintFile uses
        ' kind 0 with zero attributes for the rectangle.
        TPLbuffer = Mki(kind) & FnMks4(sx1, sy1, sx2, sy2) & Mki(Lxrv) & Mki(Paxos) & Mki(DrawStl)
        lenW = Len(TPLbuffer)
        asmwritefFromString(phandle, TPLbuffer, lenW)
        TPLbuffer = vbNullString
    End Sub

    Public Sub ClosePrintFile()
        Dim Setcur As Short

        ' Reopening with Sav = -1 keeps the written lines and writes the rectangle again with the
        ' extents gathered by PushPlotLine. Sav returns to 0 and phandle to 0, which
        ' CheckForOpenPrintFile reads as "no file open".
        Closef(phandle, Setcur)
        Sav = -1
        OpenPrintFile()
        Sav = 0
        Closef(phandle, Setcur)
        phandle = 0
    End Sub

    Public Sub CheckForOpenPrintFile()
        Dim Setcur As Short

        If phandle <> 0 Then
            Closef(phandle, Setcur)
            phandle = 0
        End If
    End Sub

    ''' <summary>
    ''' Moves a pen colour that matches the background to the next colour in a 16-colour range. For
    ''' example, 3 on background 3 becomes 4, and 15 on background 15 wraps to 0.
    ''' </summary>
    Public Sub CheckGrClr(ByRef BakRnd As Short, ByRef GrClr As Short)
        If GrClr = BakRnd Then
            GrClr = GrClr + 1
            If GrClr = 16 Then
                GrClr = 0
            End If
        End If
    End Sub

    Public Sub CheckZoomBoxAv(ByRef energty As Short, ByRef okZb As Short)
        Dim dwdb As String
        Dim atosDil As String
        ' Code 112 is checked as if it were code 2.
        If energty = 112 Then
            energty = 2
        End If
        dwdb = "," & "1" & "," & "2" & "," & "63" & "," & "5" & "," & "72" & "," & "103" & "," & "111" & "," & "42" & "," & "7" & "," & "43" & "," & "44" & "," & "6" & "," & "49" & "," & "48" & "," & "108" & "," & "116" & "," & "8" & "," & "9" & "," & "10" & "," & "11" & "," & "12" & "," & "64" & "," & "66" & "," & "56" & "," & "58" & "," & "59" & "," & "105" & "," & "87" & "," & "88" & "," & "89" & "," & "106" & "," & "131" & "," & "144" & ","
        ' Commas on both sides make the code match only a whole entry of the list, so ",4," is not
        ' found inside ",44,".
        atosDil = "," & Fnsti(energty) & ","
        okZb = 0
        If InStr(dwdb, atosDil) <> 0 Then
            okZb = 1
        End If
        atosDil = vbNullString
    End Sub

    ' Close the SxdFile(s) - Global reset, mostly for errors (?)
    Public Sub NearCloseSxdFiles(ByRef sxdhndl() As Short, ByRef sxdfile() As String, ByRef maxHandle As Single, ByRef sxdarr() As Short, ByRef yesxms As Short, ByRef objpoi As Single, ByRef sxdheader As String, ByRef wasopen As Short, ByRef ContRedo As Short, ByRef ContUndo As Short, ByRef BFKill As String, ByRef LVSel As String, ByRef aaChange As Short, ByRef MaxLayer As Short, ByRef LayerNo As Short, ByRef LayerOff() As Short, ByRef LayerLock() As Short, ByRef LayerNonPrintable() As Short, ByRef filelabel As String, ByRef SelectAllPoi As Single)
        Dim Los As Single
        Dim clokWO As Single
        Dim xmshndl, heapseg, okT, UndType, chgNo As Short
        Dim grk, i As Integer
        Dim mtext As String
        Dim temp As String
        ' Closes and deletes the swap file of every handle from 1 to maxHandle.
        Los = maxHandle
        For clokWO = 1 To Los
            Closef(sxdhndl(clokWO), okT)
            DeleteFile(sxdfile(clokWO))
        Next clokWO
        ' sxdheader is read in 5-character entries: a flag character, then a 4-character handle.
        ' Only entries flagged 1 hold an extended-memory block, and those blocks are closed here.
        If yesxms = 1 And Len(sxdheader) <> 0 Then
            For clokWO = 1 To Len(sxdheader) Step 5.0#
                mtext = Mid(sxdheader, clokWO, 1)
                If Asc(mtext) = 1 Then
                    mtext = Mid(sxdheader, clokWO + 1, 4)
                    grk = cvl(mtext)
                    oXmem(avIndex).closeXmem(grk, heapseg)
                End If
            Next clokWO
        End If
        sxdheader = vbNullString
        objpoi = 0
        filelabel = vbNullString
        UndType = 3
        ' The undo buffer is cleared with type 3, and the undo and redo counters are reset to
        ' match.
        oModSxd1(avIndex).UndoBuffer(UndType, temp)
        ContUndo = 0
        ContRedo = 0
        ' BFKill holds block file names in 8-character slices, each passed to KillBlockFiles.
        If Len(BFKill) <> 0 Then
            For clokWO = 1 To Len(BFKill) Step 8.0#
                mtext = Mid(BFKill, clokWO, 8)
                KillBlockFiles(mtext)
            Next clokWO
            BFKill = vbNullString
        End If
        ' The change files ~CH1.tmp through ~CH<aaChange>.tmp are removed when FnExist reports
        ' them, before aaChange is reset.
        For chgNo = 1 To aaChange
            mtext = oDim(avIndex).sWorkDir & "~CH" & Fnsti(chgNo) & ".tmp"
            If FnExist(mtext) = 0 Then
                Kill(mtext)
            End If
        Next chgNo
        DeleteWildcardedFiles(oDim(avIndex).sWorkDir, "~SEL*.tmp")
        SelectAllPoi = 0
        DeleteWildcardedFiles(oDim(avIndex).sWorkDir, "~*.tmp")
        mtext = vbNullString
        MaxLayer = 0
        LayerNo = 0
        aaChange = 0
        oModSxd(avIndex).EraseRedoStr()
        temp = "@"
        oModSxd2(avIndex).sxdputmhn(temp)
        temp = vbNullString
        LVSel = vbNullString
        wasopen = 0
        oModSxd2(avIndex).CloseSxdFonts()
    End Sub

    ' If verticles-selected layer is removed, recreate a new one
    Public Sub NearCheckVertSel(ByRef VertexSel As String, ByRef LVSel As String, ByRef VertRec As Short, ByRef BakRnd As Short, ByRef SelectV As Short, ByRef lineon As Short, ByRef lineoff As Short, ByRef firstsec As Short, ByRef points3On As Short, ByRef pointOn As Short, ByRef ArcOn As Short, ByRef LineCnt As Short, ByRef sProperties() As String)
        ' A non-empty vertex selection is saved in LVSel before CancelVertexSel runs, so it can be
        ' used again later.
        If Len(VertexSel) <> 0 Then
            LVSel = VertexSel
        End If
        oModSxd1(avIndex).CancelVertexSel(VertexSel, VertRec, BakRnd, SelectV, sProperties)
        oModSxd1(avIndex).CancelLine(lineon, lineoff, firstsec, points3On, pointOn, ArcOn, LineCnt)
    End Sub

    ' Write the object calculated size (bytes) to the  Sxd File file
    Public Sub NearWriteSxdArrayObject(ByRef tbytes As Short, ByRef asisobj As Short, ByRef objpoi As Single, ByRef kMaxBytes As Single, ByRef svoffset As Short, ByRef svbytes As Short, ByRef dwb() As Short, ByRef arxcc As Short)
        Dim soffset2 As Short
        Dim arrWhat, firstPos As Short
        Dim moffset, StartPos, bb As Short
        Dim wrpos, grd As Short
        Dim buffer As String
        Dim elos, fdola, ba, msegm, diafrax, moff As Single
        ' objpoi = 0 means the array is empty, so the sxd data is reset before the first object
        ' goes in.
        If objpoi = 0 Then
            oModSxd(avIndex).ResetSxdData()
        End If
        ' elos is the room left in the array from objpoi. For example, with kMaxBytes 1000 and
        ' objpoi 901, elos is 100; with objpoi 0 it is 1001.
        elos = kMaxBytes - objpoi + 1
        moff = Fnr(tbytes)
        ' As I start at objpoi = 1
        svoffset = 0
        svbytes = 0
        asisobj = 1
        arrWhat = 254
        firstPos = 1
        moffset = 1
        bb = 1
        buffer = Chr(arrWhat)
        StartPos = 1
        ' While the object is larger than the remaining room, DrawFastInstrVB finds the next piece
        ' of dwb starting at moffset. Its size bb is taken off the remaining count and added to
        ' svbytes, and the search continues after it; bb = 0 ends the loop.
        Do While moff > elos And bb <> 0
            prgNew1.DrawFastInstrVB(arrWhat, moffset, dwb, wrpos, buffer, StartPos, bb)
            moff = moff - Fnr(bb)
            svbytes = Fni(Fnr(svbytes) + Fnr(bb))
            moffset = Fni(Fnr(wrpos) + Fnr(bb))
            ' Once the remainder fits, the pieces gathered so far are written, and svoffset is set
            ' to where the remainder starts.
            If moff <= elos Then
                oModSxd(avIndex).WriteSxdObject()
                svoffset = moffset - firstPos
            End If
        Loop
        ' The part of tbytes not yet counted is then written as a final WriteSxdObject. asisobj is
        ' 1 only for the time of this call.
        If Fnr(svbytes) <= Fnr(tbytes) Then
            svbytes = Fni(Fnr(tbytes) - Fnr(svbytes))
            oModSxd(avIndex).WriteSxdObject()
        End If
        buffer = vbNullString
        asisobj = 0
    End Sub

    ' Saves all possible Array files of objects in a bulk (not single)
    Public Sub NearSaveSxddata(ByRef aard As Single, ByRef sxdarr() As Short, ByRef sxdhndl() As Short, ByRef yesxms As Short, ByRef sxdheader As String, ByRef kMaxBytes As Single)
        Dim elos, mtempx, fdola, ba, mtempx1, mtempx2, grd As Single
        Dim dwn As Short
        Dim msyg As Integer
        Dim diafrax As Integer
        Dim standard, dwb, msegm, offset, buffer, seg As Short
        Dim sin As String
        standard = 0
        fdola = 0
        ' Each array slot has a 5-character header entry; for example, aard = 3 uses characters 11
        ' to 15 of sxdheader.
        ba = (aard - 1) * 5 + 1
        If yesxms = 1 Then
            sin = Mid(sxdheader, ba, 1)
            ' Flag 0 opens a new extended-memory block of kMaxBytes + 1000. Flag 1 reuses the
            ' stored handle. Any other flag sets standard = 1, which sends the array to disk.
            If Asc(sin) = 0 Then
                msyg = kMaxBytes + 1000
                oXmem(avIndex).openXmem(msyg, diafrax, standard)
            Else
                sin = Mid(sxdheader, ba, 1)
                If Asc(sin) = 1 Then
                    sin = Mid(sxdheader, ba + 1, 4)
                    diafrax = cvl(sin)
                Else
                    standard = 1
                End If
            End If
            If standard = 0 Then
                mtempx1 = kMaxBytes
                oXmem(avIndex).moveFromToXmem(0, diafrax, fdola, mtempx1, sxdarr, standard, 0)
                ' A successful move records flag 1 with the block handle and skips the disk write.
                If standard = 0 Then
                    Mid(sxdheader, ba, 5) = Chr(1) & Mkl(diafrax)
                    GoTo alixor
                End If
            End If
        End If
        standard = 0
        ' On the disk path the entry is marked with flag 2 and handle 0. The array is written to
        ' the first swap file at offset (aard - 1) * kMaxBytes, for example 2000 for aard = 3 with
        ' kMaxBytes 1000.
        Mid(sxdheader, ba, 5) = Chr(2) & Mkl(0)
        elos = 1
        mtempx2 = (aard - 1) * kMaxBytes

        buffer = Fni(kMaxBytes)
        SegofDynar(VarPtr(sxdarr, 0), seg, offset)
        WriteStream(sxdhndl(elos), mtempx2, standard, sxdarr, buffer, 0, 0)

alixor:
        ' A nonzero standard left by WriteStream calls threebeeps.
        If standard Then
            threebeeps()
        End If
    End Sub
End Class

' Runs one editing or lookup session from a parameter file: StartEdit reads settings in a fixed
' order, picks a mode from eid, fills buffers, shows frmAvEdit modally and writes a result file.
' Mode 0 edits a text file and reports a status, mode 1 walks help topics with a history of up to
' 20 entries, and list modes write the chosen item to command.tmp, sometimes after a pass through
' mode 0. GoTo jumps between perip, ap0 and klika, so eid, sidos, nate and tele set in one branch
' steer the later ones.
Imports VB = Microsoft.VisualBasic

Namespace avEdit
Friend Module prgedit

    ''' <summary>
    ''' Zero means not loaded yet, so GetCountry rereads the file on each call while the stored
    ''' value is 0.
    ''' </summary>
    Dim countr As Short

    ''' <summary>
    ''' Gives 1 when Min &lt;= num &lt;= Max and 0 otherwise; e.g. 5 with 1 and 5 gives 1, and 6
    ''' gives 0.
    ''' </summary>
    Public Function fnrangeI(ByRef num As Short, _
                             ByRef Min As Short, _
                             ByRef Max As Short _
                             ) As Single
        If num < Min Or num > Max Then
            fnrangeI = 0
        Else
            fnrangeI = 1
        End If
    End Function

    Public Sub titlos()

    End Sub

    Public Sub firma()

    End Sub

    Public Sub fastallagicha(ByRef Temp() As Short, _
                             ByRef a1 As String, _
                             ByRef a2 As String)
    End Sub

    Public Sub LastLineString(ByRef keim As String, _
                               ByRef [Char] As String, _
                               ByRef kxle As Single, _
                               ByRef lastl As Single)
    End Sub

    Public Sub lastlinearray(ByRef Temp() As Short, _
                             ByRef [Char] As String, _
                             ByRef kxle As Single, _
                             ByRef lastl As Single)
    End Sub

    Public Sub gramma(ByRef Temp() As Short, _
                      ByRef kxle As Single, _
                      ByRef otoxle As Single, _
                      ByRef arxx As Short, _
                      ByRef arxy As Short, _
                      ByRef tely As Short, _
                      ByRef method As Single, _
                      ByRef thema As Single, _
                      ByRef hfrasif As String _
                      )
    End Sub

    ''' <summary>
    ''' A missing country.opt gives 1; otherwise the file's first value is cached in countr.
    ''' StartEdit calls this only after closing file number 1.
    ''' </summary>
    Public Sub GetCountry(ByRef country As Short)

        If countr = 0 Then
            Dim xera As String
            xera = sDirOpt & "country.opt"
            If FnExist(xera) = 1 Then
                '-file not found
                countr = 1

            Else
                FileOpen(1, xera, OpenMode.Input)
                Input(1, countr)
                FileClose(1)
            End If
            xera = vbNullString
        End If
        '-out of previous if block
        country = countr
    End Sub

    Public Sub HelpStrFromFile(ByRef Hfile As String, _
                                ByRef F1 As String, _
                                ByRef F2 As String, _
                                ByRef Hkeim As String, _
                                ByRef Hle As Single)
    End Sub

    ''' <summary>
    ''' Returns False only for an empty afile or one IsFile rejects; every other path ends at klika
    ''' and returns True, leaving the outcome in the files written there.
    ''' </summary>
    Public Function StartEdit(ByRef afile As String) As Boolean
        Dim eid, helpon As Short
        Dim tele, p8 As String
        Dim pi, p17 As Single
        Dim mnumed, dcount, nnn, nate As Short
        Dim hkeim, ritemp As String

        If afile = vbNullString Then
            Beep()
            Exit Function
        End If
        If Not IsFile(afile) Then
            Beep()
            Exit Function
        End If

        ' These sixteen values must appear in exactly this order; in mode 0 the same afile is
        ' later overwritten with the result.
        FileOpen(1, afile, OpenMode.Input)
        Input(1, file)
        Input(1, sDirOpt)
        Input(1, drive)
        Input(1, serialnum)
        Input(1, lastline)
        Input(1, screenmode)
        Input(1, helpon)
        Input(1, init)
        Input(1, xrv)
        Input(1, mauro)
        Input(1, xmouse)
        Input(1, ymouse)
        Input(1, moustyp)
        Input(1, eid)
        Input(1, tele)
        Input(1, p8)
        FileClose(1)

        Dim nr As Single, nc As Single, nh As Single
        Dim p11 As Single, p12 As Single
        Dim nk As Single, nm As Single
        Dim p13 As Single, p15 As Single, p7 As Single, nj As Single
        Dim sidos As Short = 0
        If init = 0 Then init = 2
        nc = 80
        nr = 60
        Dim p9 As String
        Dim p1, p2, pint, p5, noxar As Short
        Dim tmp, hlk, ph, gn, p11opt, p11op, kom, tmp1, chcr As String
        Dim Temp(nr * nc / 2) As Short
        Dim pin(nr) As String 'residence for temp arrays when using as array
        p9 = vbNullString
        noxar = 0
        NoShmhn = 0
        GetCountry(dcount)
        Dim dat(20) As String

        If eid <> 0 Then
            nnn = 0
            mnumed = 20
        End If
        If tele = vbNullString And eid = 0 Then
            nate = 0
            GoTo klika
        End If
        ' Mode 0 sets NoShmhn to 1 unless sDirOpt contains OPTAVX in all upper or all lower case.
        If eid = 0 Then NoShmhn = 1 '+++no hama - mouse means frame disabled
        If InStr(sDirOpt, "OPTAVX") <> 0 Or _
                InStr(sDirOpt, "optavx") <> 0 Then
            NoShmhn = 0
        End If


        ' Mode 6 continues as mode 1 but keeps tele as read, without the sDirOpt prefix; modes 1
        ' to 5 and 7 build it from sDirOpt, a stem per mode and the Fnsti(dcount) suffix. With
        ' lastline 25, pint is 22 for mode 6 and 17 otherwise.
        Select Case eid
            Case 0
            Case 6 'PRESET FILE EDITING--WHEN STARTING COMMAND FILE
                eid = 1    '-then convert in like option 1
                NoShmhn = 1 '-disallow mouse actions
                nc = 70
                nh = 66
                p1 = 5
                p2 = 8
                pint = 22 + lastline - 25
            Case Else
                If eid = 1 Then
                    tele = "help" & Fnsti(dcount) & ".opt"
                ElseIf eid = 2 Then
                    tele = "c_list" & Fnsti(dcount) & ".opt"
                ElseIf eid = 3 Then
                    tele = "t_list" & Fnsti(dcount) & ".opt"
                ElseIf eid = 4 Then
                    tele = "v_list" & Fnsti(dcount) & ".opt"
                ElseIf eid = 5 Then
                    tele = "p_list" & Fnsti(dcount) & ".opt"
                ElseIf eid = 7 Then
                    tele = "e_list" & Fnsti(dcount) & ".opt"
                End If
                tele = sDirOpt & tele
                nc = 70
                nh = 66
                p1 = 5
                p2 = 11
                pint = 17 + lastline - 25
        End Select

        ' A missing option file ends non-zero modes with status 0; mode 0 instead edits an empty
        ' buffer and creates tele when it is saved.
        If FnExist(tele) = 1 And Not eid = 0 Then
            Beep()
            nate = 0
            GoTo klika
        End If
perip:  '-entry point for a !>> edit command
        ' Also re-entered from the help restarts and after a list topic is copied to t_com.tmp, so
        ' each branch resets its own layout values.
        If eid = 0 Then
            '-preset/edit file
            p11 = 0
            p12 = 32
            eimai = 0
            nh = 60
            p1 = 5
            p2 = 13
            pint = 17 + lastline - 25
            nc = 80
            nr = 66
            ReDim Temp(nc * nr / 2)
            ReDim pin(nr)
            If FnExist(tele) = 0 Then
                FileOpen(1, tele, OpenMode.Input)
                Do While Not EOF(1)
                    tmp = LineInput(1)
                    ritemp = ritemp & RTrim(tmp) & vbCrLf
                Loop
                FileClose(1)
            End If
        ElseIf eid = 1 Then
            p11 = 0
            p12 = 32
            eimai = 5
            hkeim = vbNullString
            ' noxar 1 steps back one history entry; below 1 the index stays at 1 and hxos is
            ' called.
            If noxar = 1 Then
                nnn = nnn - 1
                If nnn <= 0 Then nnn = 1 : hxos()
                p8 = dat(nnn)
                noxar = 0
            Else
                ' A normalised topic is appended unless it equals the previous entry, and at the
                ' cap of 20 the last slot is overwritten. Example: dat(1) 'a', nnn 1, topic 'a'
                ' again: nnn rises to 2, matches dat(1) and drops back to 1.
                dejikena(p8)
                mikra(p8)
                nnn = nnn + 1
                If nnn > mnumed Then nnn = mnumed
                If nnn <> 1 Then
                    If dat(nnn - 1) <> p8 Then
                        dat(nnn) = p8
                    Else
                        nnn = nnn - 1
                    End If
                Else
                    dat(nnn) = p8
                End If
            End If
            '==================================================
            ph = "Ι"
            If p8 = vbNullString Then
                hlk = "Ί "
            Else
                hlk = "Ί " & p8 & " Ί"
            End If
            Dim eimaiold As Single
            eimaiold = eimai
            eimai = 11
            HelpStrFromFile(tele, hlk, ph, hkeim, nc)
            eimai = eimaiold
            Dim ss, se, fse As Single
            Dim ai As Short
            ' Needs more than three rows of nc characters. Otherwise history and topic are cleared
            ' and the lookup restarts with no topic, or ends with status 1 if it had none.
            If Len(hkeim) > 3 * nc Then
                '-WE fill the first and third line with blanks.
                Mid(hkeim, 1, nc) = Space(nc)
                Mid(hkeim, 2 * nc + 1, nc) = Space(nc)
                ss = nc + 1
metrema1:
                ' Markers are paired from ss onward, which starts on row two; scanning resumes
                ' past each closing marker, and the first missing one ends the pass.
                se = InStr(ss, hkeim, "Ί")
                If se = 0 Then GoTo katalipsi
                fse = InStr(se + 1, hkeim, "Ί")
                If fse = 0 Then GoTo katalipsi
                ' Pairs with at least two characters between them (fse > se + 2) get, one row
                ' above and one below (offset nc), an end character at each marker column and a
                ' fill between. Example with nc 70, se 150, fse 160: above, ends at 80 and 90 with
                ' fill 81 to 89; below, ends at 220 and 230 with fill 221 to 229.
                If fse - nc - 1 > se - nc + 1 Then
                    Mid(hkeim, se - nc, 1) = "Ι"
                    Mid(hkeim, fse - nc, 1) = "»"
                    For ai = (se - nc + 1) To (fse - nc - 1)
                        Mid(hkeim, ai, 1) = "Ν"
                    Next ai
                    Mid(hkeim, se + nc, 1) = "Θ"
                    Mid(hkeim, fse + nc, 1) = "Ό"
                    For ai = (se + nc + 1) To (fse + nc - 1)
                        Mid(hkeim, ai, 1) = "Ν"
                    Next ai
                End If
                ss = fse + 1
                GoTo metrema1
katalipsi:
                '-blank out the "\&: ... &" parts
                se = 1
                Do While se <> 0
                    se = InStr(se, hkeim, "\&:")
                    If se <> 0 Then
                        fse = InStr(se + 3, hkeim, "&")
                        If fse <> 0 Then
                            Mid(hkeim, se, fse - se + 1) = Space(fse - se + 1)
                        End If
                        se = se + 1
                    End If
                Loop
                '==================================================
                gn = Chr(32)
                ' pi cuts the page only when 0 < pi < nr; e.g. 700 characters at nc 70 give nr 10,
                ' and pi 6 lowers it to 6.
                LastLineString(hkeim, gn, nc, pi)
                gn = vbNullString
                nr = Len(hkeim) / nc
                If pi < nr And pi > 0 Then nr = pi
                ReDim Temp(nc * nr / 2)
                nk = 1
                nm = nr * nc
                StoArrString(Temp, nk, nm, hkeim)

                hkeim = vbNullString

                frmemory()
                GoTo ap0
            Else
                If p8 = vbNullString Then
                    nate = 1
                    GoTo klika
                End If
                nnn = 0
                noxar = 0
                p8 = vbNullString
                p9 = vbNullString
                GoTo perip
            End If
        ElseIf eid > 1 Then
            p11 = 0
            p12 = 32
            eimai = 5
            hkeim = vbNullString
            nc = 20
            nh = 20
            p1 = 5
            p2 = 32
            pint = 17 + lastline - 25
            If FnExist(tele) = 0 Then
                FileOpen(1, tele, OpenMode.Input)
                Input(1, nr)
                Input(1, nc)
                ReDim sth(nr)
                ' A list narrower than nh is centred: nc 10 gives p5 5, nh 10 and p2 36.
                If nh > nc Then
                    p5 = Int((nh - nc) / 2)
                    nh = nc
                    p2 = p2 + p5 - 1
                End If
                ' A short list shrinks the window: lastline 25 gives pint 17, so 13 rows from p1
                ' 5; nr 8 lowers pint by 5 to 12.
                If nr < (pint - p1 + 1) Then
                    p5 = pint - p1 + 1 - nr
                    pint = pint - p5
                End If

                '-arrays depending on nc & nr are dimensioned before reading the file
                ReDim Temp(nc * nr / 2) ' for 20 lines
                Do While Not EOF(1)
                    tmp = LineInput(1)
                    dejikena(tmp)
                    p11 = p11 + 1
                    If (p11 = nr + 1) Then Exit Do
                    '-length of the selected text
                    If Len(tmp) > nc Then
                        sth(p11) = Mid(tmp, (nc + 1), (Len(tmp) - nc))
                    End If
                    elegmhkos(tmp, nc, p12)
                    ' Row p11 starts at character (p11 - 1) * nc + 1; row 3 with nc 20 starts at
                    ' 41.
                    nk = (p11 - 1) * nc + 1
                    StoArrString(Temp, nk, nc, tmp)
                Loop
                FileClose(1)
            End If
        End If

ap0:
        p9 = vbNullString

        If eid > 1 Then p17 = 0

        If (eid = 3) Or (eid = 4) Or (eid = 5) Or (eid = 7) Then
            p17 = -1 '-dediomeno arxiki grammh
        End If

        '=================
        '-call editing thingees here
        '=================
        Dim rdre As New frmAvEdit
        ' kako keeps the shown text so mode 0 can tell whether it changed; only the mode 0 branch
        ' fills ritemp, so other modes open the dialog empty.
        Dim kako As String
        kako = ritemp
        rdre.TXT_edit.Text = ritemp
        rdre.ShowDialog()
        ' Cancel or Escape keeps ritemp as loaded, so eid 0 still rewrites the file and reports 2.
        ' In help and list mode the text given on OK is the chosen topic or item; Cancel leaves p9
        ' empty.
        If rdre.fOk Then ritemp = rdre.sText
        If rdre.fOk And eid <> 0 Then p9 = rdre.sText
        rdre = Nothing
        Select Case eid
            Case 0
                ' Print adds no line end. Status 1 needs changed, non-blank text; unchanged text
                ' and text changed to blanks both give 2.
                FileOpen(1, tele, OpenMode.Output)
                Print(1, ritemp)
                FileClose(1)
                If kako <> ritemp Then
                    If Trim(ritemp) = vbNullString Then
                        nate = 2
                    Else
                        nate = 1
                    End If
                Else
                    nate = 2
                End If
                GoTo klika
            Case 1
                Erase Temp
                frmemory()
                ' Chr(0)&Chr(63) restarts with no topic and Chr(0)&Chr(64) steps back in the
                ' history; any other non-empty answer becomes the next topic, and an empty one
                ' ends with status 1.
                If p9 = Chr(0) & Chr(63) Then
                    p8 = vbNullString
                    GoTo perip
                ElseIf p9 = Chr(0) & Chr(64) Then
                    noxar = 1
                    GoTo perip
                ElseIf Not p9 = vbNullString Then
                    p8 = p9
                    GoTo perip
                Else
                    nate = 1
                    GoTo klika
                End If
        End Select

' The body runs once; Continue While repeats it only after eid has been switched to 0 and sidos
' set, so the mode 0 block writes the result. Mode 1 writes no result file.
klika:
        While 1
            ' afile is the parameter file in plain mode 0 but command.tmp after a list mode
            ' switched here. sidos 0 writes the status; 1 and 2 write 'TEXT' or '3D' when nate is
            ' 1, else an empty line; 3 writes p9.
            If eid = 0 Then
                FileOpen(1, afile, OpenMode.Output)
                If sidos = 0 Then
                    PrintLine(1, nate)
                ElseIf sidos = 1 Then
                    If nate = 1 Then
                        p9 = "TEXT"
                    Else
                        p9 = vbNullString
                    End If
                    PrintLine(1, p9)
                ElseIf sidos = 2 Then
                    If nate = 1 Then
                        p9 = "3D"
                    Else
                        p9 = vbNullString
                    End If
                    PrintLine(1, p9)
                ElseIf sidos = 3 Then
                    PrintLine(1, p9)
                End If
                FileClose(1)
            ElseIf eid > 1 Then
                afile = "command.tmp"
                If eid = 3 Or _
                        eid = 4 Or _
                        eid = 5 Or _
                        eid = 7 Then

                    '-if there is a selected region other than vbnullstring
                    If p17 >= 0 AndAlso sth(p17) <> vbNullString Then
                        p9 = sth(p17)
                    End If
                    ' Only modes 3, 5 and 7 with a non-empty answer go on; modes 2 and 4 write the
                    ' answer unchanged.
                    If (eid = 3 Or _
                            eid = 5 Or _
                            eid = 7) And Not p9 = vbNullString Then

                        '-remove extra blanks
                        mikra(p9)
                        dejikena(p9)
                        ' A leading '!' in mode 7 marks a command: for '!run(a,b)', p13 is 4 and
                        ' p15 is 8, so 'a,b' goes to ~ExecDt.tmp with commas turned into CR and
                        ' 'run' is written through sidos 3. Without such a pair after the first
                        ' character, the whole rest is written.
                        If eid = 7 And Mid(p9, 1, 1) = "!" Then
                            p9 = Mid(p9, 2, Len(p9) - 1)
                            '-change commas with CR
                            p13 = InStr(p9, "(")
                            p15 = InStr(p9, ")")
                            If p13 > 1 And p15 <> 0 And p15 > p13 Then
                                tmp1 = Mid(p9, p13 + 1, p15 - p13 - 1)
                                FileOpen(1, "~ExecDt.tmp", OpenMode.Output)
                                kom = ","
                                chcr = Chr(13)
                                AllagiCha(tmp1, kom, chcr)
                                PrintLine(1, tmp1)
                                FileClose(1)
                                p9 = Mid(p9, 1, p13 - 1)
                                dejikena(p9)
                            End If
                            eid = 0
                            sidos = 3
                            Continue While
                        Else
                            ' '[answer]' is looked up in tele and the block is copied from row 3
                            ' on to t_com.tmp, dropping each row's first character; nc 80 and row
                            ' 3 copy 79 characters from position 162. Modes 3 and 7 report via
                            ' sidos 1, mode 5 via 2.
                            p11opt = tele
                            If FnExist(p11opt) = 0 Then
                                p11op = "t_com.tmp"
                                hlk = "[" & p9 & "]"
                                ph = "["
                                nc = 80
                                HelpStrFromFile(p11opt, hlk, ph, hkeim, nc)
                                If hkeim <> vbNullString Then
                                    FileOpen(1, p11op, OpenMode.Output)
                                    p7 = Int(Len(hkeim) / nc)
                                    For nj = 3 To p7
                                        PrintLine(1, Mid(hkeim, (nj - 1) * nc + 2, nc - 1))
                                    Next nj
                                    FileClose(1)
                                    hkeim = vbNullString
                                    If eid = 3 Or _
                                            eid = 7 Then
                                        sidos = 1
                                    Else
                                        sidos = 2
                                    End If
                                    ' Exactly three rows copy one row and report status 1 with no
                                    ' dialog; other sizes reopen the session in mode 0 on
                                    ' t_com.tmp.
                                    If p7 = 3 Then
                                        eid = 0
                                        nate = 1
                                        Continue While
                                    End If
                                    tele = p11op
                                    eid = 0
                                    GoTo perip
                                Else
                                    p9 = vbNullString
                                End If
                            Else
                                p9 = vbNullString
                            End If '--END OF EXIST testing
                        End If
                    End If '-
                End If
                FileOpen(1, afile, OpenMode.Output)
                PrintLine(1, p9)
                FileClose(1)
            End If
            Exit While
        End While
        FileClose()
        Return True
    End Function


    Public Sub hxos()

    End Sub


    Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)
    End Sub
    Public Sub frmemory()

    End Sub


End Module
End Namespace

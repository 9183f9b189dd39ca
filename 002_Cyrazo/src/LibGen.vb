' Shared helpers for running programs, editing strings in place, converting Greek text through
' LibApi, formatting numbers with VB6.Format, hex conversion, upper-bound queries and array
' search. Most routines write their result back into ByRef arguments instead of returning it, so
' callers pass the variable they want changed. The only module state is NowinGreekOn, which
' wingreek and wingreekall read and which turns them off when set to 1 through SetNowinGreekOn.
' The formatting helpers chain: each sFormat function wraps its Format sub, and the AnyAkr
' variants first count the decimals in the Fnst or Fnstd text.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module LibGen
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function CreateProcessA Lib "kernel32" (ByVal lpApplicationName As Integer, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Integer, ByVal lpThreadAttributes As Integer, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As Integer, ByVal lpCurrentDirectory As Integer, ByRef lpStartupInfo As Win.STARTUPINFO, ByRef lpProcessInformation As Win.PROCESS_INFORMATION) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' Runs cmdline as a child process with inheritable handles and normal priority, then blocks
    ''' with an infinite wait (-1) until it exits. The thread and process handles are closed only
    ''' after the wait, because the wait needs the process handle.
    ''' </summary>
    Public Sub ExecCmd(ByRef cmdline As String)
        Dim proc As Win.PROCESS_INFORMATION
        Dim start As Win.STARTUPINFO

        ' Initialize the STARTUPINFO structure:
        start.cb = Len(start)

        ' Start the shelled application (NORMAL_PRIORITY_CLASS):
        CreateProcessA(0, cmdline, 0, 0, 1, &H20, 0, 0, start, proc)

        ' Wait for the shelled application to finish:
        WaitForSingleObject(proc.hProcess, -1)
        CloseHandle(proc.hThread)
        CloseHandle(proc.hProcess)
    End Sub

    ' Opens a command shell from the root directory
    Public Sub ShellDos()
        ' With On Error Resume Next, a failing ChDir or Shell is ignored and the sub simply
        ' returns.
        On Error Resume Next
        Dim TheShell As String
        TheShell = Environ("COMSPEC") 'This returns the Command.com file
        TheShell = Trim(TheShell)
        If Len(TheShell) = 0 Then TheShell = "COMMAND.COM"  'If Comspec is not found then assign default values
        ' This changes the current directory of this process as well, so later relative paths and
        ' driv report the root afterwards.
        ChDir("\") 'Change to the root drive
        ' Unlike ExecCmd, Shell returns at once without waiting for the shell to close.
        Shell(TheShell, vbNormalFocus)
    End Sub

    ''' <summary>
    ''' Rounds through LibMath.strogilS, then formats with sFormatSng, so the text gets group
    ''' separators and a zero value becomes a single space. mNumber is ByVal, so any rounding stays
    ''' in the local copy.
    ''' </summary>
    Public Sub UsingText(ByRef vAkr As Single, ByVal mNumber As Single, ByRef sText As String)
        ' vAkr --> Number Of Digits Required After ".". --> 0 Up To 4
        LibMath.strogilS(mNumber, vAkr)
        sText = sFormatSng(mNumber, vAkr)
    End Sub

    ''' <summary>
    ''' Strings are returned as they are. Other values go through Str, which puts a leading space
    ''' before non-negative numbers (12 gives " 12"). Any comma is then turned into a period.
    ''' </summary>
    Public Function sNumber(ByRef X) As String
        ' Convert A X-->Value V To Numeric String
        If VarType(X) = vbString Then
            sNumber = X
            Exit Function
        End If
        sNumber = Str(X)
        AllagiCha(sNumber, ",", ".")
    End Function

    '********************************************************************************
    ' Replaces every occurrence of apo in K with se
    '********************************************************************************

    Public Sub Replacement(ByRef K As String, ByRef apo As String, ByRef se As String)
        ' Does nothing when K or apo is empty or when K is shorter than apo. An empty se deletes
        ' each match.
        Dim Left As String
        Dim Right As String
        Dim K1 As Short
        If Len(K) <> 0 And Len(apo) <> 0 Then
            If Len(K) >= Len(apo) Then
                K1 = 0
                If Len(se) <> 0 Then
                    ' K1 records that the replacement contains the search text. In that case the
                    ' search must skip past the inserted text, or it would match inside it again.
                    If InStr(se, apo) <> 0 Then K1 = 1
                End If
                Dim apop1 As Integer = 1
                Dim apop2 As Integer = 1
                ' When lengths are equal and there is no self-match, each hit is overwritten in
                ' place with Mid$ and K never changes length.
                If Len(se) = Len(apo) And K1 = 0 Then
                    Do While apop1 <> 0
                        apop1 = InStr(apop2, K, apo)
                        If apop1 > 0 Then
                            Mid$(K, apop1, Len(se)) = se
                            apop2 = apop1 + Len(se)
                        End If
                    Loop 'ApoP1% <> 0
                Else
                    Do While apop1 <> 0
                        apop1 = InStr(apop2, K, apo)
                        If apop1 > 0 Then
                            ' Left and Right are cleared at the end of each pass, so they stay
                            ' empty when a match sits at the start or the end of K.
                            If apop1 > 1 Then Left = Microsoft.VisualBasic.Left(K, apop1 - 1)
                            Dim After As Integer = apop1 + Len(apo) - 1
                            If After < Len(K) Then Right = Microsoft.VisualBasic.Right(K, Len(K) - After)
                            'make free space for new string
                            K = Space(Len(Left) + Len(se) + Len(Right))
                            'put left portion back in variable
                            If Len(Left) > 0 Then Mid$(K, 1, Len(Left)) = Left
                            'put middle portion(the new string) back in the variable
                            If Len(se) > 0 Then Mid$(K, Len(Left) + 1, Len(se)) = se
                            'add rest of variable to end of new string
                            If Len(Right) > 0 Then Mid$(K, Len(Left) + Len(se) + 1, Len(Right)) = Right
                            'free-up memory space
                            Left = vbNullString
                            Right = vbNullString
                            'point Instr search to end of new string!
                            If K1 = 1 Then apop2 = apop1 + Len(se)
                        End If
                    Loop 'ApoP1% <> 0
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a copy through Dosgreek, leaving h itself unchanged.
    ''' </summary>
    Public Function Dgr(ByRef h As String) As String
        Dim vav As String
        vav = h
        Dosgreek(vav)
        Dgr = vav
        vav = vbNullString
    End Function

    Public Sub dejikena(ByRef ss As String)
        ss = RTrim(ss)
    End Sub

    Public Sub ifdinstr(ByRef ss As String, ByRef akrv1 As Single)
        'αν υπαρχει D στο string απο την ελασifop εχει γινει ωστε αν στο
        'string υπαρχει το D να μπει μια ακρίβεια πρωτα και μετα να γινει strogils
        If InStr(ss, "D") <> 0 Then
            Dim dVal As Double
            ' Only text containing "D" is reparsed, rounded by LibMath.Strogil to akrv1 + 1
            ' places, and turned back into text with Str.
            dVal = Val(ss)
            LibMath.Strogil(dVal, akrv1 + 1)
            ss = Str(dVal)
        End If
    End Sub

    ''' <summary>
    ''' Builds a right-aligned field of total width le that ends with the suffix ad. usinnumber
    ''' always returns text of length ley, so the leading Space pads nothing in the normal case.
    ''' Example: a=12.5, akrv1=2, le=10, ad="%" gives ley=9 and "    12.50%".
    ''' </summary>
    Public Sub justifnumber(ByRef a As Double, ByRef akrv1 As Single, ByRef le As Single, ByRef ss As String, ByRef ad As String)
        Dim ley As Single = le - Len(ad)
        ' poi1 = 1 keeps usinnumber from showing its message box. x1, y1 and atr1 are left at
        ' zero.
        Dim poi1 As Single = 1
        ss = Str(a)
        numleft(ss)
        Dim x1 As Single
        Dim y1 As Single
        Dim atr1 As Single
        usinnumber(poi1, ss, akrv1, x1, y1, atr1, ley)
        ss = Space(ley - Len(ss)) & ss & ad
    End Sub

    ''' <summary>
    ''' Returns the start of the last occurrence at or after apo, with apo 0 treated as 1, or 0 if
    ''' none is found. The search advances one character per hit, so overlapping hits count: "abab"
    ''' searched for "ab" yields 3.
    ''' </summary>
    Public Sub findinstrlast(ByRef apo As Single, ByRef keim As String, ByRef fCh As String, ByRef aplast As Single)
        'το aplast θα έχει την τιμή που επέστρεψε
        'η τελευταία επιτυχημένη κλήση της instr
        Dim ap As Single
        Dim apo1 As Single

        aplast = 0
        If Len(keim) <> 0 And Len(fCh) <> 0 Then
            ap = 1
            apo1 = apo
            If apo1 = 0 Then apo1 = 1
            Do While ap <> 0
                ap = InStr(apo1, keim, fCh)
                If ap <> 0 Then
                    aplast = ap
                    apo1 = ap + 1
                End If
            Loop 'ap <> 0
        End If
    End Sub

    Public Sub leftkena(ByRef ss As String)
        If Len(ss) <> 0 Then ss = LTrim(ss)
    End Sub

    Public Sub FileNotFound(ByRef fl As String)
        MsgBox("file not found =" & fl, MsgBoxStyle.Critical, "Error")
    End Sub

    ''' <summary>
    ''' Forces K to exactly le characters, either by truncating it or by padding it with Chr(shr). A
    ''' zero shr becomes 46, a period, and that value is written back to the caller. Example: "ab"
    ''' with le=5 gives "ab...".
    ''' </summary>
    Public Sub elegmhkos(ByRef K As String, ByRef le As Single, ByRef shr As Single)
        If shr = 0 Then shr = 46
        If Len(K) > le Then
            K = Mid(K, 1, le)
        Else
            K = K & New String(Chr(shr), le - Len(K))
        End If
    End Sub

    Public Sub Dosgreek(ByRef h As String)
        ' Empty strings skip the LibApi call.
        If Len(h) <> 0 Then LibApi.CDosGreek(h)
    End Sub

    ' If NowinGreekOn = 1 no conversion to Windows greek is done
    Private NowinGreekOn As Short

    Public Sub SetNowinGreekOn(ByRef vav As Short)
        NowinGreekOn = vav
    End Sub

    Public Function GetNowinGreekOn() As Short
        GetNowinGreekOn = NowinGreekOn
    End Function

    ''' <summary>
    ''' Skipped when the flag is 1 or h is empty. The conversion itself is done by LibApi.CWinGreek.
    ''' </summary>
    Public Sub wingreek(ByRef h As String)
        If NowinGreekOn <> 1 Then
            If Len(h) <> 0 Then LibApi.CWinGreek(h)
        End If
    End Sub

    Public Sub wingreekall(ByRef h As String)
        Dim sGr As String
        Dim tor1 As String
        Dim tor2 As String
        Dim ap2 As Short
        Dim ch As String
        Dim ch1 As String
        Dim po As Single
        ' Returns untouched when the flag is 1 or h is empty, the same as wingreek.
        If NowinGreekOn = 1 Then Return
        If Len(h) = 0 Then Return
        'δυο πινακες απο συμβολα
        sGr = "ΔΪΒΕΏΓΑΐΩ΄Ν»ΙΊΘΌίΫώ"
        tor1 = "-+++++++++-++|++-|+"
        ' ch and tor2 are parallel lookup strings. sGr is appended as the tail of ch and tor1 as
        ' the tail of tor2.
        ch = "€" & ChrW(&H81) & "‚ƒ„" & ChrW(&H81) & "E‡" & ChrW(&H88) & "‰" & ChrW(&H8A) & "‹" & ChrW(&H8C) & ChrW(&H8D) & ChrW(&H8E) & ChrW(&H8F) & ChrW(&H90) & "‘’vbNullString•–—" & ChrW(&H98) & "™" & ChrW(&H9A) & "›" & ChrW(&H9C) & ChrW(&H9D) & ChrW(&H9E) & ChrW(&H9F) & ChrW(&HA0) & "΅Ά£¤¥¦§¨©«¬" & ChrW(&HAD) & "®―ΰαβγεζηιδθ" & ChrW(&HF8F9) & "ύ" & ChrW(&H81) & "E" & Chr(250) & Chr(249) & sGr

        tor2 = "ΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩαβγδεζηθικ" _
           & ChrW(&H81) & "EϋM" & ChrW(&H81) & "Eρστυφχψωάέήί" _
           & ChrW(&H81) & "Eώϊϋς²<" & Chr(15) & Chr(20) & tor1

        ' sGr is no longer needed, and tor1 is cleared for reuse as scratch text below.
        sGr = vbNullString 'free memory
        tor1 = vbNullString 'free memory

        Dim le As Short = Len(h)
        Dim ap As Short
        For ap = 1 To le
            ch1 = Mid(h, ap, 1)
            If ch1 = ChrW(&H81) & "E" Then
                If Len(h) - ap > 0 Then
                    tor1 = Mid(h, ap + 1, Len(h) - ap)
                    Mid(h, ap, 1) = "<"
                    If Len(tor1) > 1 Then
                        For ap2 = 1 To Len(tor1)
                            If Mid(tor1, ap2, 1) = " " Then
                                If ap2 - 1 > 0 Then
                                    tor1 = Mid(tor1, 1, ap2 - 1) & Mid(tor1, ap2 + 1, Len(tor1) - ap2)
                                Else
                                    'remove the leading space of tor1
                                    tor1 = Mid(tor1, ap2 + 1, Len(tor1) - ap2)
                                End If
                                ap2 = Len(tor1)
                            End If
                        Next ' ap2
                    Else
                        If Mid(tor1, 1, 1) = " " Then tor1 = vbNullString
                    End If
                    h = Mid(h, 1, ap) & "=" & tor1
                    tor1 = vbNullString
                Else
                    Mid(h, ap, 1) = "<"
                    h = h & "="
                End If
            Else
                ' InStr gives the first position of the character in ch, so only the first entry
                ' is used when a character appears twice. The character at that same position in
                ' tor2 replaces it.
                po = InStr(ch, ch1)
                If po <> 0 Then
                    ' The Mid statement swaps one character in place, so the length of h stays the
                    ' same here.
                    Mid(h, ap, 1) = Mid(tor2, po, 1)
                End If
            End If
        Next ' ap
        ch = vbNullString 'free memory
        tor2 = vbNullString 'free memory
    End Sub

    Public Sub nulSwapChrC(ByRef keim As String)
        Dim tor1 As String
        Dim tor2 As String
        'ειδικη διαδικασια που αλλαζει tab, linefeed και nul σε κενα

        tor1 = Chr(9) & Chr(10) 'chr(9) tab Chr(10) linefeed
        tor2 = Chr(32) & Chr(32)
        ' Tab and line feed are handed to LibApi.allagichaplus as a pair, with two spaces as their
        ' replacements. NUL then goes through AllagiCha.
        LibApi.allagichaplus(keim, tor1, tor2)

        tor1 = Chr(0) 'chr(0)nul
        tor2 = Chr(32) 'keno
        AllagiCha(keim, tor1, tor2)
        tor1 = vbNullString
        tor2 = vbNullString
    End Sub

    Public Sub numleft(ByRef ss As String)
        ' Removes the first character only when the text parses as positive, which drops the
        ' leading space Str adds: Str(5)=" 5" becomes "5". Zero and negative text keep it.
        If Val(ss) > 0 And Len(ss) <> 0 Then
            ss = Mid(ss, 2, Len(ss) - 1)
        End If
    End Sub

    ''' <summary>
    ''' Fits numeric text into a right-aligned field of width le with akrv1 decimals. Zero,
    ''' unparseable text, or a value that cannot fit becomes blanks. The field always ends up
    ''' exactly le characters long.
    ''' </summary>
    Public Sub usinnumber(ByRef poi1 As Single, ByRef ss As String, ByRef akrv1 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef atr As Single, ByRef le As Single)
        Dim kr1 As Single = Len(ss)
        ' Short text is padded to the width. Longer text first goes through ifdinstr and is then
        ' cut to le.
        If kr1 <= le Then
            ss = ss & Space(le - kr1)
        Else
            ifdinstr(ss, akrv1)
            ss = Mid(ss, 1, le)
        End If
        kr1 = le
        If kr1 <> 0 Then
            Dim ss1 As String
            Dim dVal As Double
            dVal = Val(ss)
            ' Val returns 0 for text that does not parse, so that text also becomes an all-blank
            ' field.
            If dVal <> 0 Then
                ss1 = Str(dVal)
                If dVal > 0 Then ss1 = Mid(ss1, 2, Len(ss1) - 1)
                ' akr is the position of the period in ss1, or 0 when the value has no fraction.
                Dim akr As Single = InStr(ss1, Chr(46))
                Dim Len1 As Single = Len(ss1)
                If akr = 0 Then
                    ' An integer needs its digits, the period and akrv1 zeros. Example: "42",
                    ' akrv1=2, width 8 gives "   42.00". If it does not fit, the field is blanked.
                    If Len(ss1) > kr1 - akrv1 - 1 And akrv1 <> 0 Then
                        ss = Space(kr1)
                    Else
                        ss = Space(kr1)
                        If akrv1 <> 0 Then
                            ss = RSet(ss1 & Chr(46) & New String(Chr(48), akrv1), Len(ss))
                        Else
                            ss = RSet(ss1, Len(ss))
                        End If
                    End If
                Else
                    ' Str writes 0.5 as ".5", so a leading 0 is added and the period moves to
                    ' position 2.
                    If akr = 1 And dVal < 1 And dVal > 0 Then
                        ss1 = Chr(48) & ss1
                        akr = 2
                        Len1 = Len1 + 1
                    End If
                    ' Str writes -0.5 as "-.5", which is rebuilt as "-0.5" with the period at 3.
                    If akr = 2 And dVal > -1 And dVal < 0 Then
                        ss1 = "-" & Chr(48) & Mid(ss1, 2, Len(ss1) - 1)
                        akr = 3
                        Len1 = Len1 + 1
                    End If
                    ' Too few decimals are padded with zeros: "12.5" with akrv1=2 adds 3-4+2 = 1
                    ' zero, giving "12.50".
                    If akr <= Len1 And akr > Len1 - akrv1 - 1 Then
                        ss1 = ss1 & New String(Chr(48), akr - Len1 + akrv1)
                    ElseIf akr <= Len1 - akrv1 - 1 And akr > 1 Then
                        If akrv1 <> 0 Then
                            ss1 = Mid(ss1, 1, akr + akrv1)
                        Else
                            ss1 = Mid(ss1, 1, akr - 1)
                        End If
                    Else
                        ss1 = Space(Len1)
                    End If
                    ss = Space(kr1)
                    ss = RSet(ss1, Len(ss))
                End If
            Else
                ss = Space(kr1)
            End If
            Dim xp1, yp1, atrp1 As Short
            xp1 = CShort(x1)
            yp1 = CShort(y1)
            atrp1 = CShort(atr)

            ' Only when poi1 is 0 and both coordinates are non-zero: it beeps and shows the text
            ' of an ScrDsp call in a message box.
            If poi1 = 0 And xp1 <> 0 And yp1 <> 0 Then
                LibApi.Beep()
                Const cCallScr As String = "Call ScrDsp("
                MsgBox(cCallScr & ss & ", x%, y%, atr1%)")
            End If
            ss1 = vbNullString
        End If
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, and that is what CDblx then receives after
    ''' trimming.
    ''' </summary>
    Public Sub inpnum(ByRef kk As String, ByRef M As Double)
        Dim xx As String
        xx = InputBox(kk, "Εισαγωγή δεδο" & ChrW(&H81) & "EϋN" & ChrW(&H81) & "E") ' Ask for the input
        xx = Trim(xx) ' Cut off leading and trailing spaces
        M = CDblx(xx)
    End Sub

    Public Sub driv(ByRef drive As String)
        drive = CurDir()
    End Sub

    Public Sub ChangeLineToSpace(ByRef h As String)
        If Len(h) <> 0 Then
            ' Each listed character is replaced by a space in its own AllagiCha pass, so the
            ' length of h does not change.
            AllagiCha(h, Chr(179), " ")
            AllagiCha(h, Chr(196), " ")
            AllagiCha(h, Chr(205), " ")
            AllagiCha(h, Chr(254), " ")
            AllagiCha(h, "Ϊ", " ")
            AllagiCha(h, "Ώ", " ")
            AllagiCha(h, "ΐ", " ")
            AllagiCha(h, "Ω", " ")
            AllagiCha(h, "Γ", " ")
            AllagiCha(h, "΄", " ")
            AllagiCha(h, "Β", " ")
            AllagiCha(h, "Α", " ")
            AllagiCha(h, "Ε", " ")
        End If
    End Sub

    Public Sub ReplaceSpacesBeforeChr(ByRef h As String, ByRef ch As String)
        If Len(ch) <> 0 And Len(h) <> 0 Then
            ' A ch made only of spaces is rejected.
            If ch <> Space(Len(ch)) Then
                Dim sp As Short = 0
                ' Only the first occurrence of ch is examined. Spaces are counted backwards from
                ' it until a non-space character is met.
                Dim akr As Short = CShort(InStr(h, ch))
                If akr > 1 Then
                    Dim l As Short
                    For l = akr - 1 To 1 Step -1
                        If Mid(h, l, 1) = " " Then
                            sp = sp + 1
                        Else
                            ' Replacement removes every occurrence of that exact spaces-plus-ch
                            ' sequence, not only the first. Example: "a  :b" with ":" becomes
                            ' "a:b". When only spaces precede ch, the loop ends without this call
                            ' and h is left unchanged.
                            If sp <> 0 Then Replacement(h, Space(sp) & ch, ch)
                            Return
                        End If
                    Next l
                End If
            End If
        End If
    End Sub

    Public Function sInMsg(ByRef sTmp As String, Optional ByRef ichr As Short = 34s) As String
        ' Codes outside 0..255 fall back to 34, a double quote, and this is written back through
        ' the ByRef argument. sInMsg("x") gives ' "x" '.
        If ((ichr < 0) Or (ichr > 255)) Then ichr = 34s
        Return " " & Chr(ichr) & sTmp & Chr(ichr) & " "
    End Function

    Public Sub howmanyinstr(ByRef sText As String, ByRef sFindfr As String, ByRef hmany As Single)
        hmany = 0
        If Len(sText) <> 0 And Len(sFindfr) <> 0 Then
            Dim apop1 As Integer = 1
            Dim apop2 As Integer = 1
            Do While apop1 <> 0
                apop1 = InStr(apop2, sText, sFindfr)
                If apop1 <> 0 Then
                    hmany = hmany + 1
                    ' Resumes after the whole match, so hits do not overlap: "aaaa" searched for
                    ' "aa" counts 2. findinstrlast, by contrast, does count overlapping hits.
                    apop2 = apop1 + Len(sFindfr)
                End If
            Loop
        End If
    End Sub

    Public Sub addstr(ByRef a As String, ByRef B As String, Optional ByRef leline As Single = 0)
        a = a & B
        ' Passing -1 as leline also empties B after the append.
        If leline = -1 Then B = vbNullString
    End Sub

    Public Sub Center(ByRef h As String, ByRef lei As Single)
        ' Κεντραρε ένα κείμενο στο πλατος της οθονης
        'η σε οποιο πλάτος lei θέλεις
        If lei = 0 Then lei = 80
        If Len(h) = 0 Then h = Space(lei)
        'αν το string ειναι μεγαλυτερο απο το πλάτος
        If Len(h) >= lei Then
            h = Mid(h, 1, CInt(lei))
            Exit Sub
        End If
        'αν το string ειναι μικρότερο απο το πλάτος
        Dim dia As Single = lei - Len(h)
        ' The odd extra space goes on the right. Example: "abc" centred in 8 gives "  abc   ".
        Dim dia1 As Single = Int(dia / 2)
        h = Space(dia1) & h & Space(dia - dia1)
    End Sub

    Public Sub AllagiCha(ByRef kh As String, ByRef a1 As String, ByRef a2 As String)
        Dim p1, p2 As Integer
        p1 = 1
        p2 = 1
        Do While p1 <> 0
            p1 = InStr(p2, kh, a1)
            If p1 <> 0 Then
                ' Writes only one character, the first of a2, at the match, so kh keeps its
                ' length. With a multi-character a1, only the first character of each match
                ' changes. The search resumes one position later.
                Mid(kh, p1, 1) = a2
                p2 = p1 + 1
            End If
        Loop ' p1 <> 0
    End Sub


    ''' <summary>
    ''' Performs the same in-place single-character substitution as AllagiCha.
    ''' </summary>
    Public Sub AllagiCha1(ByRef kh As String, ByRef a1 As String, ByRef a2 As String)
        Dim apop1, apop2 As Integer
        apop1 = 1
        apop2 = 1
        Do While apop1 <> 0
            apop1 = InStr(apop2, kh, a1)
            If apop1 <> 0 Then
                Mid(kh, apop1, 1) = a2
                apop2 = apop1 + 1
            End If
        Loop ' ApoP1% <> 0
    End Sub

    Public Sub mikra(ByRef ss As String)
        ss = UCase(ss)
    End Sub

    'ηχος κανει
    Public Sub threebeeps()
        Call LibApi.Beep()
        Call LibApi.Beep()
        Call LibApi.Beep()
    End Sub

    Public Function GetTempFile(ByRef Prefix As String, _
    Optional ByRef PathName As String = vbNullString) As String
        If Prefix = String.Empty Then Prefix = String.Empty
        If PathName = String.Empty Then PathName = GetTempDir()
        ' GetTempFileName creates an empty file. It is deleted at once, so only its name is reused
        ' and nothing is reserved on disk.
        Dim tFileName As String = System.IO.Path.GetTempFileName()
        System.IO.File.Delete(tFileName)
        ' The name is appended directly to PathName, so a caller-supplied path must already end
        ' with a separator.
        Dim tPathName As String = PathName & System.IO.Path.GetFileName(tFileName)
        Dim tFName As String = System.IO.Path.GetFileName(tPathName)
        If Prefix <> String.Empty Then _
        tPathName = tPathName.Replace(tFName, Prefix & Right(tFName, tFName.Length - 3))
        Return tPathName
    End Function

    Public Function GetTempDir() As String
        Dim tPath As String = System.IO.Path.GetTempPath()
        Return NormalizePath(tPath)
    End Function

    Public Sub apnaioxi(ByRef mhnh As String, ByRef apnai As Single)
        Dim tmhhnh, thema As String
        tmhhnh = mhnh & ";"
        ' This is a Yes/No question with No as the default button. apnai becomes 1 only for Yes.
        Dim cStyle As Single = vbQuestion + vbYesNo + vbDefaultButton2
        thema = "Ε" & ChrW(&H81) & "Eτηση"
        If MsgBox(tmhhnh, cStyle, thema) = vbYes Then
            apnai = 1
        Else
            apnai = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns the upper bound, or 0 when the array is Nothing or UBound raises an error. A
    ''' one-element array also gives 0, so that value alone does not mean the array is empty. The
    ''' overloads below follow the same pattern.
    ''' </summary>
    Public Function UboundVarX(ByRef a() As Object) As Integer
        On Error GoTo error1
        If a Is Nothing Then
            UboundVarX = 0
        Else
            UboundVarX = UBound(a)
        End If
        Exit Function
error1:
        UboundVarX = 0
    End Function

    Public Function UboundLngX(ByRef a() As Integer) As Integer
        On Error GoTo error1
        If a Is Nothing Then
            UboundLngX = 0
        Else
            UboundLngX = UBound(a)
        End If
        Exit Function
error1:
        UboundLngX = 0
    End Function

    Public Function UboundSngX(ByRef a() As Single) As Integer
        On Error GoTo error1
        If a Is Nothing Then
            UboundSngX = 0
        Else
            UboundSngX = UBound(a)
        End If
        Exit Function
error1:
        UboundSngX = 0
    End Function

    ''' <summary>
    ''' For the two-dimensional overload, UBound without a dimension reports the first dimension.
    ''' </summary>
    Public Function UboundSngX(ByRef a(,) As Single) As Integer
        On Error GoTo error1
        If a Is Nothing Then
            UboundSngX = 0
        Else
            UboundSngX = UBound(a)
        End If
        Exit Function
error1:
        UboundSngX = 0
    End Function

    Public Function UboundByteX(ByRef a() As Byte) As Integer
        On Error GoTo error1
        If a Is Nothing Then
            UboundByteX = 0
        Else
            UboundByteX = UBound(a)
        End If
        Exit Function
error1:
        UboundByteX = 0
    End Function

    Public Function UboundStrX(ByRef sArray() As String) As Integer
        On Error GoTo error1
        If sArray Is Nothing Then
            UboundStrX = 0
        Else
            UboundStrX = UBound(sArray)
        End If
        Exit Function
error1:
        UboundStrX = 0
    End Function

    Public Function UboundIntX(ByRef sArray() As Short) As Integer
        On Error GoTo error1
        If sArray Is Nothing Then
            UboundIntX = 0
        Else
            UboundIntX = UBound(sArray)
        End If
        Exit Function
error1:
        UboundIntX = 0
    End Function

    ' QBColor of the color number modulo 16
    Public Function QBColorX(ByRef clr As Short) As Integer
        ' Example: clr 18 is passed on as QBColor(2).
        QBColorX = QBColor(clr Mod 16s)
        Return QBColorX
    End Function

    ''' <summary>
    ''' Splits a string into tokens and returns the number of tokens
    ''' </summary>
    ''' <param name="sString">string to split</param>
    ''' <param name="sArr">receives the tokens from index 1 on</param>
    ''' <param name="sDel">delimiter string</param>
    ''' <returns>number of tokens</returns>
    ''' <remarks>for an empty string sArr gets one empty element and 0 is returned</remarks>
    Public Function GetToken(ByRef sString As String, ByRef sArr() As String, ByRef sDel As String) As Integer
        Dim Token As Integer
        Dim sTmp As String = sString
        If Len(sTmp) = 0 Then
            ReDim sArr(0)
            GetToken = Token
            Return GetToken
        End If

        ' A closing delimiter is added only if the text does not already end with one, so "a,"
        ' yields one token, not two.
        If Right$(sTmp, 1) <> sDel Then sTmp = sTmp & sDel

        Dim apop1 As Integer = 1
        Dim apop2 As Integer = 1
        Do While apop1 <> 0
            apop1 = InStr(apop2, sTmp, sDel)
            If apop1 <> 0 Then
                Token = Token + 1
                ReDim Preserve sArr(Token)
                If apop1 > apop2 Then
                    ' Adjacent delimiters store an empty token, and sArr(0) is left unused.
                    ' Example: "a,,b" with "," gives "a", "" and "b" and returns 3.
                    sArr(Token) = Mid$(sTmp, apop2, apop1 - apop2)
                Else
                    sArr(Token) = vbNullString
                End If
                apop2 = apop1 + 1
            End If
        Loop ' ApoP1% <> 0

        GetToken = Token
    End Function


    '---------------------------------------------------------------------------------------
    ' sFormatDblAnyAkr
    ' Format DBL number using all significant digits
    '---------------------------------------------------------------------------------------
    '
    Public Function sFormatDblAnyAkr(ByRef nbr As Double) As String
        Dim ss As String = Fnstd(nbr)
        ' The decimal count is the number of characters after the period in the Fnstd text, or 0
        ' when there is none. Example: "3.125" gives 3.
        Dim akrib As Single = InStr(ss, ".")
        If akrib <> 0 Then akrib = Len(ss) - akrib
        Return sFormatDbl(nbr, akrib)
    End Function
    '
    Public Function sFormatDbl(ByRef nbr As Double, ByRef akrib As Single) As String
        Dim st As String
        FormatDbl(nbr, akrib, st)
        Return st
    End Function
    '
    Public Function sFormatSngAnyAkr(ByRef n As Single) As String
        ' Same decimal counting as sFormatDblAnyAkr, but from the Fnst text of a Single.
        Dim ss As String = Fnst(n)
        Dim akrib As Single = InStr(ss, ".")
        If akrib <> 0 Then akrib = Len(ss) - akrib
        Return sFormatSng(n, akrib)
    End Function
    '
    Public Function sFormatSng(ByRef n As Single, ByRef akrib As Single) As String
        Dim st As String
        FormatSng(n, akrib, st)
        Return st
    End Function
    '
    Public Function sFormatInt(ByRef n As Short) As String
        Dim st As String
        FormatInt(n, st)
        Return st
    End Function
    '
    Public Function sFormatLng(ByRef n As Integer) As String
        Dim st As String
        FormatLng(n, st)
        Return st
    End Function
    '
    Public Sub FormatDbl(ByRef nbr As Double, ByRef akrib As Single, ByRef sTxt As String)
        ' Zero always yields one space. Otherwise the pattern groups thousands and adds akrib
        ' zeros, using the locale's separators. Example: 1234.5 with akrib 2 gives "1,234.50"
        ' where comma and period are the separators.
        If nbr = 0 Then
            sTxt = " "
            Exit Sub
        End If
        Dim sTmp As String = "##,##0"
        If akrib > 0 Then sTmp = sTmp & "." & New String("0"c, akrib)
        sTxt = VB6.Format(nbr, sTmp & ";-" & sTmp & "; ")
    End Sub

    Public Sub UnFormatDbl(ByRef nbr As Double, ByRef akrib As Single, ByRef sTxt As String)
        If nbr = 0 Then
            sTxt = " "
            Return
        End If
        ' Same as FormatDbl but without grouping, so 1234.5 with 2 decimals gives "1234.50".
        Dim sTmp As String = "##0"
        If akrib > 0 Then sTmp = sTmp & "." & New String("0"c, akrib)
        sTxt = VB6.Format(nbr, sTmp & ";-" & sTmp & "; ")
    End Sub

    Public Sub FormatSng(ByRef n As Single, ByRef akrib As Single, ByRef sTxt As String)
        If n = 0 Then
            sTxt = " "
            Exit Sub
        End If
        Dim sTmp As String = "##,##0"
        If akrib > 0 Then sTmp = sTmp & "." & New String("0"c, akrib)
        sTxt = VB6.Format(n, sTmp & ";-" & sTmp & "; ")
    End Sub
    '
    Public Sub FormatInt(ByRef n As Short, ByRef sTxt As String)
        If n = 0 Then
            sTxt = " "
            Exit Sub
        End If
        Dim sTmp As String = "##,##0"
        ' Integer values have no decimal part, and zero yields a single space.
        sTxt = VB6.Format(n, sTmp & ";-" & sTmp & "; ")
    End Sub
    '
    Public Sub FormatLng(ByRef n As Integer, ByRef sTxt As String)
        If n = 0 Then
            sTxt = " "
            Exit Sub
        End If
        Dim sTmp As String = "##,##0"
        sTxt = VB6.Format(n, sTmp & ";-" & sTmp & "; ")
    End Sub
    '---------------------------------------------------------------------------------------
    ' sUnFormat...
    ' Unformat nbr
    '---------------------------------------------------------------------------------------
    Public Function sUnFormatDbl(ByRef nbr As Double, ByRef akrib As Single) As String
        ' Returns the ungrouped text that UnFormatDbl writes into its argument.
        If nbr = 0 Then Return " "
        Dim sTmp As String = "##0"
        If akrib > 0 Then sTmp = sTmp & "." & New String("0"c, akrib)
        Return VB6.Format(nbr, sTmp & ";-" & sTmp & "; ")
    End Function
    '
    Public Function sUnFormatSng(ByRef n As Single, ByRef akrib As Single) As String
        If n = 0 Then Return " "
        Dim sTmp As String = "##0"
        If akrib > 0 Then sTmp = sTmp & "." & New String("0"c, akrib)
        Return VB6.Format(n, sTmp & ";-" & sTmp & "; ")
    End Function
    '
    Public Function sUnFormatInt(ByRef n As Short) As String
        If n = 0 Then Return " "
        Dim sTmp As String = "##0"
        Return VB6.Format(n, sTmp & ";-" & sTmp & "; ")
    End Function
    '
    Public Function sUnFormatLng(ByRef n As Integer) As String
        If n = 0 Then Return " "
        Dim sTmp As String = "##0"
        Return VB6.Format(n, sTmp & ";-" & sTmp & "; ")
    End Function
    '
    Public Sub UnFormatSng(ByRef nbr As Double, ByRef akrib As Single, ByRef sTxt As String)
        ' Takes a Double and produces the same output as UnFormatDbl.
        If nbr = 0 Then
            sTxt = " "
            Exit Sub
        End If
        Dim sTmp As String = "##0"
        If akrib > 0 Then sTmp = sTmp & "." & New String("0"c, akrib)
        sTxt = VB6.Format(nbr, sTmp & ";-" & sTmp & "; ")
    End Sub

    Function SystemDirectory() As String
        Return System.Environment.SystemDirectory
    End Function

    ' True if we are running inside the VB environment

    Function IsVB() As Boolean
        On Error GoTo error1
        Dim fname As String
        Dim hMod1 As Integer
        ' Reads the running module's file name into a NUL-filled buffer and cuts it at the first
        ' NUL. It then looks for VB6.EXE or VB5.EXE in the upper-cased path. Any error returns
        ' False.
        hMod1 = GetModuleHandle(CStr(0))
        fname = New String(Chr(0), 262)
        GetModuleFileName(hMod1, fname, 261)
        fname = Left$(fname, InStr(fname, Chr(0)) - 1)
        If InStr(UCase(fname), "VB6.EXE") <> 0 Then
            IsVB = True
        End If
        If InStr(UCase(fname), "VB5.EXE") <> 0 Then
            IsVB = True
        End If
        Exit Function
error1:
    End Function

    ' Translate a string to its hexadecimal equivalent
    Public Function sHexText(ByRef sText As String) As String
        Dim i As Integer
        Dim o1() As Byte '0 based
        Dim ss As String

        If Len(sText) = 0 Then Exit Function

        ' Each character is copied as two bytes of its UTF-16 data, then each byte is written as
        ' two hex digits with a leading 0 below 16. Each character therefore adds four digits.
        ' Empty text returns Nothing.
        ReDim o1(Len(sText) * 2 - 1)
        CopyMemory2(VarPtr(o1, 0), StrPtr(sText), Len(sText) * 2)
        ss = Space$(2 * (UBound(o1) + 1))
        For i = 0 To UBound(o1)
            If o1(i) < 16 Then
                Mid$(ss, i * 2 + 1, 2) = "0" & Hex(o1(i))
            Else
                Mid$(ss, i * 2 + 1, 2) = Hex(o1(i))
            End If
        Next

        sHexText = ss

    End Function

    ' Translate a byte to the equivalent string in hex
    ' Used for printing buffers.
    Public Function sHexByte(ByRef myByte() As Byte) As String
        Dim tByte() As Byte
        Dim i As Integer
        Dim n As Integer

        If myByte Is Nothing OrElse myByte.Length = 0 Then Exit Function

        ' Builds two ASCII hex-digit bytes for each input byte, then converts them to a string.
        ' Example: {10, 255} gives "0AFF". Nothing or an empty array returns Nothing.
        ReDim tByte((2 * (UBound(myByte) + 1)) - 1)
        For i = 0 To UBound(myByte)
            If myByte(i) < 16s Then
                tByte(n) = Asc("0")
                tByte(n + 1) = Asc(Hex(myByte(i)))
            Else
                tByte(n) = Asc(Mid$(Hex(myByte(i)), 1, 1))
                tByte(n + 1) = Asc(Mid$(Hex(myByte(i)), 2, 1))
            End If
            n = n + 2
        Next

        sHexByte = StrConv(tByte, modUpgradeFunctions.Vb6StrConv.vbUnicode)

    End Function

    ' Return a byte array from the Hex-string
    Public Function BytesFromHexString(ByRef sString As String) As Byte()
        Dim t1() As Byte
        Dim i, n As Integer
        ' Every two characters become one byte, so "0AFF" yields {10, 255}.
        ReDim t1((Len(sString) / 2) - 1)
        n = 0
        For i = 1 To Len(sString) Step 2
            t1(n) = Val("&H" & Mid$(sString, i, 2))
            n = n + 1
        Next
        BytesFromHexString = t1
    End Function
    '
    ' Input: Hex-string
    ' Output: String converted from Hex-string
    Public Function StringFromHexString(ByRef sString As String) As String
        Dim b1() As Byte
        Dim i, n As Integer
        Dim s1 As String
        ReDim b1((Len(sString) / 2) - 1)

        n = 0
        For i = 1 To Len(sString) Step 2
            b1(n) = Val("&H" & Mid$(sString, i, 2))
            n = n + 1
        Next

        ' The reverse of sHexText: the parsed bytes are copied back two per character, so "4100"
        ' read as UTF-16 bytes gives one character.
        s1 = Space((UBound(b1) + 1) / 2)
        CopyMemory2(StrPtr(s1), VarPtr(b1, 0), Len(s1) * 2)
        StringFromHexString = s1
    End Function

    ' Finds the midpoint of the line between two points
    Public Sub LineCenterLong(ByVal x1m As Integer, ByVal y1m As Integer, _
    ByVal x2m As Integer, ByVal y2m As Integer, ByRef xb As Integer, _
    ByRef yb As Integer)
        If x1m = x2m And y1m = y2m Then
            xb = x1m
            yb = y1m
            Exit Sub
        End If
        SwapLong(x1m, y1m, x2m, y2m)
        ' The result equals (x1m + x2m) / 2 rounded by CInt, which rounds halves to even. So the
        ' point order set by SwapLong does not matter: 0 and 3 give 2, and 0 and 5 also give 2.
        xb = CInt(x1m + (x2m - x1m) / 2)
        yb = CInt(y1m + (y2m - y1m) / 2)
    End Sub


    Public Function AScan(ByRef aArray As Object, ByRef var As Object, Optional ByRef iStart As Short = 0, Optional ByRef fTextCompare As Boolean = True) As Integer
        Dim ap As Integer
        AScan = -1
        ' Returns the first matching index from iStart onward, or -1. Indexes stop at aLen - 1,
        ' which matches a zero-based array.
        For ap = iStart To aLen(aArray) - 1
            ' Text compare, which ignores case, is used only when var is a string. Otherwise the
            ' late-bound = operator is used.
            If fTextCompare And VarType(var) = vbString Then
                If StrComp(aArray(ap), var, CompareMethod.Text) = 0 Then
                    AScan = ap
                    Exit For
                End If
            Else
                If aArray(ap) = var Then
                    AScan = ap
                    Exit For
                End If
            End If
        Next
    End Function


    'Length of an Array
    ' ibound -1 for ubound or X to return UBound(iBound)+1
    Public Function aLen(ByRef aArray As Object, Optional ByRef iBound As Short = -1) As Integer
        ' Nothing and any UBound error both give 0. With iBound -1 the result is the element
        ' count, so an array declared 0 To 4 gives 5. Otherwise it is that dimension's upper bound
        ' plus 1.
        If Not aArray Is Nothing Then
            On Error GoTo getout
            If iBound = -1 Then
                aLen = UBound(aArray) - LBound(aArray) + 1
            Else
                aLen = UBound(aArray, iBound) + 1
            End If
            Exit Function
getout:
            aLen = 0
        End If
    End Function

End Module

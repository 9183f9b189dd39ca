' Shows and saves a text-mode settings dialog. StartDialog first reads a header file of
' program-wide values into prgGlobals, then picks a flow by the dialog type found there. Types 3
' and 4 ask for one or two sketch fields, type 2 edits a single description line, and the other
' types page through about ninety option values. Each page is built as "label = value_" lines by
' the Make*RecDed helpers, edited by prgSxd1.InputSxdBox, and parsed back with Val by the Get*Ans
' helpers. Results go to several option files under prgGlobals.sDirOpt, and the header file is
' written back last.
Option Strict Off
Option Explicit On


Namespace avDialog
Module prgBox
    ''' <summary>
    ''' Caches the country code read by GetCountry. A value of 0 means it has not been read yet, so
    ''' GetCountry reads country.opt again on each call while the cache stays 0.
    ''' </summary>
    Private countr As Short


    Public Sub hxos()

    End Sub


    Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)

    End Sub

    ''' <summary>
    ''' Sets okisn to 1 only when every character of h is a digit, a period, or a character listed
    ''' in epitr. The first character outside those sets jumps to the end and leaves okisn at 0. An
    ''' empty h skips the loop and gives 1. For example, "12.5" gives 1. "12a" gives 0 when epitr is
    ''' empty, and 1 when epitr contains "a".
    ''' </summary>
    Public Sub CheckIfStrIsNumber(ByRef h As String, ByRef okisn As Short, ByRef epitr As String)


        Dim popo As Short
        Dim [char] As String
        Dim W As Single

        ' Reset first, so an early jump out of the loop reports "not a number".
        okisn = 0


        For popo = 1 To Len(h)

            [char] = Mid(h, popo, 1)
            W = LibMath.Asc([char])

            ' 48 to 57 and 46 are the ASCII codes of 0-9 and the period; any other character must
            ' be found in epitr to be accepted.
            If ((W < 48 Or W > 57) And W <> 46) Then
                If epitr = vbNullString Then GoTo nextstr0
                If modUpgradeFunctions.InStr(epitr, LibMath.Chr(W)) = 0 Then GoTo nextstr0
            End If

        Next popo
        ' Reached only when the loop finished without jumping, so every character passed the test.
        okisn = 1

nextstr0:


    End Sub

    ''' <summary>
    ''' Returns the country code, reading it from country.opt at most once per module lifetime once
    ''' a nonzero value has been cached.
    ''' </summary>
    Public Sub GetCountry(ByRef country As Short)
        Dim afil As String
        If countr = 0 Then
            afil = prgGlobals.sDirOpt & "country.opt"
            ' With no file, the caller gets 1, but countr stays 0, so the file check is repeated
            ' on the next call.
            If Not LibFileIO.IsFile(afil) Then
                country = 1

                Exit Sub
            End If
            ' Uses file number 1, so no other file may be open on that number when this is called.
            FileOpen(1, afil, OpenMode.Input)
            Input(1, countr)
            LibFileIO.FileClose(1)
            afil = vbNullString
        End If


        country = countr

    End Sub

    ''' <summary>
    ''' Keeps a foreground colour from matching the background by stepping it to the next of 16
    ''' colour indices. For example, BakRnd 3 and GrClr 3 give 4, and BakRnd 15 and GrClr 15 give
    ''' 16, which wraps to 0. A different GrClr is left as is.
    ''' </summary>
    Public Sub CheckGrClr(ByRef BakRnd As Short, ByRef GrClr As Short)


        If GrClr = BakRnd Then
            GrClr = GrClr + 1
            If GrClr = 16 Then GrClr = 0
        End If


    End Sub

    ''' <summary>
    ''' Builds one dialog line of the form " label = value_" for a Single. The value is padded to
    ''' maxle characters so every field on a page has the same width.
    ''' </summary>
    Public Sub MakeSingleRecDed(ByRef maxle As Single, ByRef strn As String, ByRef msg As String, ByRef ing As Single)


        Dim M As String

        MakeOneSingleNumber(maxle, ing, M)
        ' The trailing underscore follows the padded value. Get*Ans later parses this line with
        ' Val, which reads only a leading number.
        strn = " " & msg & " = " & M & "_"


    End Sub

    Public Sub MakeIntegerRecDed(ByRef maxle As Single, ByRef strn As String, ByRef msg As String, ByRef ing As Short)


        Dim M As String

        MakeOneIntegerNumber(maxle, ing, M)
        strn = " " & msg & " = " & M & "_"


    End Sub

    ''' <summary>
    ''' Formats m1 with LibMath.Fnst and right-pads the result with spaces to maxle characters.
    ''' </summary>
    Public Sub MakeOneSingleNumber(ByRef maxle As Single, ByRef m1 As Single, ByRef M As String)

        M = LibMath.Fnst(m1)
        ' A result that is a single space is shown as "0" so the field never looks blank.
        If M = " " Then M = "0"

        ' A value longer than maxle is left unpadded, because Space rejects a negative count. For
        ' example, a 3-character value with maxle 8 gets 5 spaces.
        If Len(M) < maxle Then M = M & Space(maxle - Len(M))


    End Sub

    ''' <summary>
    ''' Integer fields reuse the Single formatter, so both kinds get the same padding rule.
    ''' </summary>
    Public Sub MakeOneIntegerNumber(ByRef maxle As Single, ByRef m1 As Short, ByRef M As String)


        MakeOneSingleNumber(maxle, CSng(m1), M)


    End Sub

    ''' <summary>
    ''' Val reads the leading number of the edited line and ignores the rest, and an empty or
    ''' non-numeric line gives 0. Under Option Strict Off the Double is converted to Short by
    ''' rounding, so "12.7" stores 13. A value outside -32768 to 32767 raises an overflow exception.
    ''' </summary>
    Public Sub GetIntegerAns(ByRef strn As String, ByRef ing As Short)


        ing = Val(strn)


    End Sub

    ''' <summary>
    ''' Same parsing as GetIntegerAns, but kept as a Single, so "12.7" stays 12.7.
    ''' </summary>
    Public Sub GetSingleAns(ByRef strn As String, ByRef ing As Single)


        ing = Val(strn)


    End Sub

    ''' <summary>
    ''' Returns a fixed banner line in h.
    ''' </summary>
    Public Sub programma(ByRef h As String)
        Dim am As Single
        Dim fil As Single

        h = "                               * Example Tools *"

        ' Pads the banner to 80 characters, one full text-screen width.
        h = h & Space(80 - Len(h))

        am = 0
        For fil = 1 To 80
            am = am + LibMath.Asc(Mid(h, fil, 1))

        Next fil
    End Sub

    ''' <summary>
    ''' Runs the dialog described by the header file afile. It returns True only after a type 1 or 2
    ''' dialog, or any type that is not 3 or 4, has saved through priv25. An empty or missing afile
    ''' beeps and returns False. Subroutines are emulated with a return-code variable, a GoTo to a
    ''' label near the end, and a Select Case that jumps back. A MsgBox there fires only when the
    ''' code is not one of the expected values.
    ''' </summary>
    Public Function StartDialog(ByRef afile As String) As Boolean

        If afile = vbNullString Then LibApi.Beep() : Exit Function
        If Not LibFileIO.IsFile(afile) Then LibApi.Beep() : Exit Function

        Dim aks, costw, prp, selabakros, selabanwn, selabameso, seabland, raxan, conBase, prompo, opt31 As Single
        Dim attik1, attik2, attik3, attik4, attik5, attik6, attik7, attik8, imon2 As Single
        Dim xmin1, xmax1, xmin2, xmax2, mon11, mon12, mon2, psp, lamdastep, WLstep As Single
        Dim bumin, buhyst, Vbemin, vbehyst, thkwm1, hwdthkw, PH2, gpix As Single
        Dim mnmikos, rnch1, rnchbit, cpibase, bpxos, arxikosybond1, xminlase, xminlaser, xmaxlaser As Single
        Dim fast, jff, ekx As Single

        Dim dialogType, mouseKind, country As Short
        Dim nRec1, nRec2, dic, piso, boxClr, mkrwref, kol, col As Short
        Dim imon1, selabaktos, promz, prok, prom, props, morie, nskalak1 As Short
        Dim eksox1, eksox3, eksoy1, eksoy3, eksoz12, opt27, eksoxw2, eksoyw2, opt30, opt66 As Short
        Dim awn2, prok2, sel9, pimikos, illumphoto, cpistila, nswl As Short
        Dim Sel13, paratirisi, eksoz3, eksoz4, Sel12, myrmin, rnchbitdis, rnchtheor As Short
        Dim xrvNew, mauroNew, xrvOld, mauroOld As Short
        Dim nfil, oki, nodedi, rack, epit, quit, movmod, lrr1 As Short
        Dim maxCol, boxLeft, boxTop, boxRight, boxBottom As Short
        Dim CheckInit0Clr_Ret, CheckInit1Clr_Ret, SaveAfile_Ret As Short

        Dim sel19, buff, Sel8, namdescr As String
        Dim Lati, latofak As String
        Dim lav2, Afl5, labelFile As String
        Dim nfilst, tmpFile, popo, kvl As String

        Dim sttext() As String
        Dim text() As String
        Dim ArxRecord() As String
        Dim swl() As Short

        ' Set to 1 only for dialog type 1, the multi-page form.
        prgGlobals.PgDnUpOk = 0

        ' File number 1 is reused for every file in this function, apart from scrm.opt. Each file
        ' must be closed before the next FileOpen(1), or the open fails because the number is
        ' already in use.
        FileOpen(1, afile, OpenMode.Input)
        Try

        ' The header field order here must match SaveAfile below, which writes the first thirteen
        ' of these fields back in the same sequence.
        prgGlobals.file = LineInput(1)
        prgGlobals.sDirOpt = LineInput(1)
        prgGlobals.drive = LineInput(1)
        Input(1, prgGlobals.serialnum)
        Input(1, prgGlobals.lastline)
        Input(1, prgGlobals.screenmode)
        Input(1, mouseKind)
        Input(1, prgGlobals.init)
        Input(1, prgGlobals.xrv)
        Input(1, prgGlobals.mauro)
        Input(1, prgGlobals.xmouse)
        Input(1, prgGlobals.ymouse)
        Input(1, prgGlobals.moustyp)

        ' These last four header lines name the colour file, the options file and the label file,
        ' and give the dialog type. SaveAfile does not write them back.
        lav2 = LineInput(1)
        Afl5 = LineInput(1)
        labelFile = LineInput(1)
        Input(1, dialogType)

        Finally
        LibFileIO.FileClose(1)
        End Try

        ' An init of 0 marks a header that was never set up, so fixed defaults are filled in
        ' before anything else reads these globals.
        If prgGlobals.init = 0 Then
            prgGlobals.init = 2
            prgGlobals.serialnum = 1000
            prgGlobals.lastline = 25
            mouseKind = 1
            prgGlobals.xrv = 112
            prgGlobals.mauro = 15

            If prgGlobals.drive = vbNullString Then LibGen.driv(prgGlobals.drive)

        End If

        ' Must follow the header read, because GetCountry builds its path from prgGlobals.sDirOpt.
        GetCountry(country)

        fast = 32
        ' Types 3 and 4 build their own labels in code, so only the other types read the label
        ' file and the options file.
        If dialogType <> 3 And dialogType <> 4 Then

            ' The label file holds a count, then a Single, then one label per line. For type 1 it
            ' must hold at least 99 labels, because the pages below index sttext up to 99.
            FileOpen(1, prgGlobals.sDirOpt & labelFile, OpenMode.Input)
            Input(1, nfil)
            Input(1, costw)
            ' The array is sized nfil so labels sit at indices 1 to nfil. Index 0 is unused.
            ReDim sttext(nfil)

            For oki = 1 To nfil

                sttext(oki) = LineInput(1)
                LibGen.dejikena(sttext(oki))
            Next oki

            LibFileIO.FileClose(1)
            ' The options file is read in exactly the order priv25 writes it. Adding or moving a
            ' field needs the same change in both places.
            FileOpen(1, prgGlobals.sDirOpt & Afl5, OpenMode.Input)

            If dialogType = 1 Then
                prgGlobals.PgDnUpOk = 1

                Input(1, nRec1)
                Input(1, nRec2)
                Input(1, dic)
                Input(1, piso)
                Input(1, boxClr)
                Input(1, mkrwref)
                Input(1, kol)
                Input(1, col)
                Input(1, aks)
                Input(1, prp)

                Input(1, imon1)
                Input(1, selabanwn)
                Input(1, selabameso)
                Input(1, selabaktos)
                Input(1, selabakros)
                Input(1, seabland)
                Input(1, conBase)
                Input(1, prompo)
                Input(1, promz)
                Input(1, prok)

                Input(1, eksox1)
                Input(1, eksox3)
                Input(1, eksoy1)
                Input(1, eksoy3)
                Input(1, eksoz12)
                Input(1, raxan)
                Input(1, opt27)
                Input(1, eksoxw2)
                Input(1, eksoyw2)
                Input(1, opt30)
                Input(1, opt31)

                Input(1, imon2)
                Input(1, awn2)
                Input(1, attik1)
                Input(1, attik2)
                Input(1, attik3)
                Input(1, attik4)
                Input(1, attik5)
                Input(1, attik6)
                Input(1, attik7)
                Input(1, attik8)
                Input(1, illumphoto)

                Input(1, xmin1)
                Input(1, xmax1)
                Input(1, xmin2)
                Input(1, xmax2)
                Input(1, mon11)
                Input(1, mon12)
                Input(1, mon2)
                Input(1, psp)
                Input(1, lamdastep)
                Input(1, WLstep)

                Input(1, eksoz3)
                Input(1, eksoz4)
                Input(1, bumin)
                Input(1, buhyst)
                Input(1, Vbemin)
                Input(1, vbehyst)
                Input(1, myrmin)
                Input(1, thkwm1)
                Input(1, hwdthkw)
                ' sel19 and buff are whole text lines, not numbers, so they use LineInput where
                ' their neighbours use Input.
                sel19 = LineInput(1)
                Input(1, PH2)
                buff = LineInput(1)
                Input(1, gpix)

                Input(1, opt66)
                Input(1, rnchbitdis)
                Input(1, mnmikos)
                Input(1, rnch1)
                Input(1, rnchtheor)
                Input(1, rnchbit)
                Input(1, Sel12)
                Input(1, prok2)
                Input(1, cpibase)
                Input(1, Sel8)
                Input(1, cpistila)
                Input(1, bpxos)
                Input(1, arxikosybond1)
                Input(1, pimikos)

                ' Eight values are read in a row here. commPage shows them as text(5) to text(12),
                ' and priv25 writes them back in the same order.
                nswl = 8
                ReDim swl(nswl)
                For oki = 1 To nswl
                    Input(1, swl(oki))
                Next oki

                Input(1, sel9)
                Input(1, prom)
                Input(1, props)
                Input(1, morie)
                Input(1, xrvNew)
                ' Snapshots of the two colour values. After saving, priv25 compares them with the
                ' edited values to decide whether the colour file must be rewritten.
                xrvOld = xrvNew
                Input(1, mauroNew)
                mauroOld = mauroNew
                Input(1, xminlase)
                Input(1, Sel13)
                Input(1, paratirisi)
                Input(1, xminlaser)
                Input(1, xmaxlaser)
                Input(1, nskalak1)

            ElseIf dialogType = 2 Then

                ' Type 2 stores only a one-line description.
                namdescr = LineInput(1)


            End If

            LibFileIO.FileClose(1)

        End If

        ' Emulated subroutine call: CheckInit0Clr may adjust the colour fields from scrm.opt, then
        ' returns to CheckInit0Clr_Ret1 because the return code is 1.
        maxCol = 80
        CheckInit0Clr_Ret = 1
        GoTo CheckInit0Clr

CheckInit0Clr_Ret1:

        ' The box colour is copied into quit and passed as the last argument of every InputSxdBox
        ' call.
        quit = boxClr
        boxLeft = 9
        boxTop = 3
        boxRight = maxCol - 2
        ' The box spans columns 9 to 78 and rows 3 to lastline-5, for example 3 to 20 when
        ' lastline is 25.
        boxBottom = prgGlobals.lastline - 5

        ' Only dialog types 3 and 4 take the sketch path below. Every other type continues at
        ' notSketch.
        If Not (dialogType = 3 Or dialogType = 4) Then GoTo notSketch

        tmpFile = "~op~si.tmp"
        nfilst = vbNullString
        If LibFileIO.FnExist(tmpFile) = 0 Then Kill(tmpFile)
        modUpgradeFunctions.Latos = 0
        costw = 28

        frmemory()

        ' The sketch labels are built in code. Type 3 asks for one number, and type 4 asks for a
        ' name and a number.
        If dialogType = 3 Then

            nfil = 1
            ReDim sttext(nfil)
            sttext(1) = LibGen.Dgr("Σκαρίφημα δομικού στοιχείου φ.1.") & LibMath.Chr(179) & "0 " & LibMath.Chr(179) & "0 " & LibMath.Chr(179) & "0 " & LibMath.Chr(179) & "60 " & LibMath.Chr(179)

        ElseIf dialogType = 4 Then

            nfil = 2
            ReDim sttext(nfil)
            sttext(1) = LibGen.Dgr("Ονομα αρχείου Θερμομόνωσης ") & LibMath.Chr(179) & "  " & LibMath.Chr(179) & "2 " & LibMath.Chr(179) & "  " & LibMath.Chr(179) & "   " & LibMath.Chr(179)
            sttext(2) = LibGen.Dgr("Σκαρίφημα κάτοψης φ.2.     ") & LibMath.Chr(179) & "0 " & LibMath.Chr(179) & "0 " & LibMath.Chr(179) & "0 " & LibMath.Chr(179) & "10 " & LibMath.Chr(179)

        End If

        ' The sketch fields start empty or at zero on every call, because nothing is loaded from a
        ' file for them.
        nodedi = 0
        rack = 0
        popo = vbNullString

7680:

        ' Label 7680 is the redisplay point. Results 2 and 3 from the box come back here and
        ' rebuild the fields from the current values.
        ReDim text(nfil)
        jff = 8
        If dialogType = 3 Then
            MakeIntegerRecDed(jff, text(1), sttext(1), nodedi)
        ElseIf dialogType = 4 Then
            LibGen.elegmhkos(popo, jff, fast)
            text(1) = " " & sttext(1) & " : " & popo & "_"

            MakeIntegerRecDed(jff, text(2), sttext(2), rack)
        End If
        ' epit is set to 1 before each InputSxdBox call, which changes it to report how the box
        ' was left. 0 abandons, 1 accepts, and 2 or 3 ask for the page again.
        epit = 1


        ' text is passed by reference, so the edited lines come back in the same array and are
        ' parsed only when epit is not 0.
        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)


        If epit Then
            If dialogType = 3 Then
                GetIntegerAns(text(1), nodedi)
            ElseIf dialogType = 4 Then
                popo = text(1)
                LibGen.dejikena(popo)
                GetIntegerAns(text(2), rack)
            End If


        End If

        Erase text

        ' Only result 1 can write the sketch path file. Every other result except 2 and 3 goes
        ' straight to saving the header.
        Select Case epit

            Case 0
                GoTo nextklhsi

            Case 1

                ' With no sketch drive given, the first character of the header's drive field is
                ' used.
                If Lati = vbNullString Then Lati = Mid(prgGlobals.drive, 1, 1)


                ' A path is built only when both the drive and folder parts are non-empty.
                ' Otherwise the code beeps and writes nothing.
                If Lati <> vbNullString And latofak <> vbNullString Then
                    If nodedi <> 0 And dialogType = 3 Then
                        nfilst = Lati & ":\" & latofak & "\sk\ds1-" & LibMath.Fnst(CSng(nodedi)) & ".bmp"
                    ElseIf popo <> vbNullString And rack <> 0 And dialogType = 4 Then
                        kvl = LibMath.Fnst(CSng(rack))
                        ' The number is zero-padded to two characters, so 5 gives the extension
                        ' .S05 and 12 gives .S12.
                        If Len(kvl) = 1 Then kvl = "0" & kvl
                        nfilst = Lati & ":\" & latofak & "\" & popo & ".S" & kvl

                    Else
                        GoTo nextklhsi

                    End If
                    ' The chosen path is handed on as the single line of the temporary file.
                    FileOpen(1, tmpFile, OpenMode.Output)
                    PrintLine(1, nfilst)
                    LibFileIO.FileClose(1)

                Else
                    LibApi.Beep()

                End If


                GoTo nextklhsi

            Case 2
                hxos()
                GoTo 7680

            Case 3


                hxos()
                GoTo 7680

            Case Else

                GoTo nextklhsi
        End Select



nextklhsi:

        ' The sketch path always saves the header and then returns without setting the result, so
        ' StartDialog returns False for types 3 and 4.
        SaveAfile_Ret = 2
        GoTo SaveAfile

SaveAfile_Ret2:

        LibFileIO.FileClose()
        Exit Function

notSketch:

        ' Type 2 edits one description line. Any type other than 2, 3 or 4 continues to the paged
        ' form at tagformislo.
        If dialogType <> 2 Then GoTo tagformislo

nexth:

        ' The array holds at most 14 lines, the page size used by every page. Only text(1) is
        ' filled here.
        If nfil < 14 Then
            ReDim text(nfil)
        Else
            ReDim text(14)
        End If

        ' The description field is 40 characters wide, where the numeric fields are 8 wide.
        jff = 40

        LibGen.elegmhkos(namdescr, jff, fast)
        text(1) = " " & sttext(1) & " : " & namdescr & "_"

        epit = 1

        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)
        If epit Then
            namdescr = text(1)
            LibGen.dejikena(namdescr)
        End If

        Erase text

        ' Result 1 jumps to priv25, which for a type other than 1 writes only namdescr to the
        ' options file.
        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                hxos()
                GoTo nexth


            Case 3


                hxos()
                GoTo nexth


            Case Else

                Exit Function

        End Select

tagformislo:


        ' First page of the paged form. The pages run tagformislo, priv3, sizePage, priv4,
        ' commPage, rangePage, filmPage. A result of 2 goes back one page, 1 saves at once, 0
        ' abandons, and any other value falls through to the next page.
        ReDim text(14)
        jff = 8

        MakeIntegerRecDed(jff, text(1), sttext(1), nRec1)
        MakeIntegerRecDed(jff, text(2), sttext(2), nRec2)
        MakeIntegerRecDed(jff, text(3), sttext(3), dic)


        ' Labels are not in field order here: text(4) uses label 6 and text(5) uses label 4. Each
        ' label index must stay paired with its value.
        MakeIntegerRecDed(jff, text(4), sttext(6), mkrwref)
        MakeIntegerRecDed(jff, text(5), sttext(4), piso)
        MakeIntegerRecDed(jff, text(6), sttext(7), kol)
        MakeIntegerRecDed(jff, text(7), sttext(8), col)


        MakeSingleRecDed(jff, text(8), sttext(69), rnch1)
        MakeIntegerRecDed(jff, text(9), sttext(70), rnchtheor)
        MakeSingleRecDed(jff, text(10), sttext(71), rnchbit)


        MakeSingleRecDed(jff, text(11), sttext(9), aks)
        MakeSingleRecDed(jff, text(12), sttext(10), prp)

        MakeIntegerRecDed(jff, text(13), sttext(67), rnchbitdis)
        MakeSingleRecDed(jff, text(14), sttext(68), mnmikos)


        epit = 1

        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)
        ' An abandoned page skips parsing and the colour checks, and exits through Case 0 below.
        If epit = 0 Then GoTo firstPageDone

        GetIntegerAns(text(1), nRec1)
        GetIntegerAns(text(2), nRec2)
        GetIntegerAns(text(3), dic)


        GetIntegerAns(text(4), mkrwref)
        GetIntegerAns(text(5), piso)
        GetIntegerAns(text(6), kol)
        GetIntegerAns(text(7), col)


        GetSingleAns(text(8), rnch1)
        GetIntegerAns(text(9), rnchtheor)
        GetSingleAns(text(10), rnchbit)

        GetSingleAns(text(11), aks)
        GetSingleAns(text(12), prp)

        GetIntegerAns(text(13), rnchbitdis)
        GetSingleAns(text(14), mnmikos)

        ' With init 1 the colour set is forced from piso by CheckInit1Clr, which returns to
        ' CheckInit1Clr_Ret3 and skips the boxClr formula.
        If prgGlobals.init = 1 Then
            CheckInit1Clr_Ret = 3
            GoTo CheckInit1Clr
        End If

        ' Derives the box colour from dic. dic 0 gives 15, dic 1 gives 31, and dic 15 gives 255.
        boxClr = ((dic + 1) * 16 - 1)

CheckInit1Clr_Ret3:
        ' Keeps these three foreground colours different from dic, which is used as the
        ' background.
        CheckGrClr(dic, nRec2)
        CheckGrClr(dic, mkrwref)
        CheckGrClr(dic, piso)

firstPageDone:

        Erase text

        ' Page 1 has no earlier page, so 2 redisplays it, and any other value continues to priv3.
        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                hxos()
                GoTo tagformislo

        End Select

' Second page. Empty paired values clear their switch after parsing.
priv3:


        ReDim text(14)
        jff = 8

        MakeIntegerRecDed(jff, text(1), sttext(11), imon1)
        MakeSingleRecDed(jff, text(2), sttext(12), selabanwn)
        MakeSingleRecDed(jff, text(3), sttext(13), selabameso)
        MakeIntegerRecDed(jff, text(4), sttext(14), selabaktos)
        MakeSingleRecDed(jff, text(5), sttext(15), selabakros)
        MakeSingleRecDed(jff, text(6), sttext(16), seabland)
        MakeSingleRecDed(jff, text(7), sttext(17), conBase)
        MakeSingleRecDed(jff, text(8), sttext(18), prompo)

        MakeIntegerRecDed(jff, text(9), sttext(19), promz)
        MakeIntegerRecDed(jff, text(10), sttext(20), prok)

        MakeIntegerRecDed(jff, text(11), sttext(89), prom)
        MakeIntegerRecDed(jff, text(12), sttext(90), props)

        MakeIntegerRecDed(jff, text(13), sttext(91), morie)

        MakeIntegerRecDed(jff, text(14), sttext(99), nskalak1)

        epit = 1
        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)

        If epit Then

            GetIntegerAns(text(1), imon1)
            GetSingleAns(text(2), selabanwn)
            GetSingleAns(text(3), selabameso)
            ' If switch imon1 is 1 but both of its values are 0, the switch is turned off.
            If selabanwn = 0 And selabameso = 0 And imon1 = 1 Then imon1 = 0

            GetIntegerAns(text(4), selabaktos)
            GetSingleAns(text(5), selabakros)
            GetSingleAns(text(6), seabland)
            ' Same rule for selabaktos and its two values.
            If selabakros = 0 And seabland = 0 And selabaktos = 1 Then selabaktos = 0

            GetSingleAns(text(7), conBase)
            GetSingleAns(text(8), prompo)

            GetIntegerAns(text(9), promz)
            GetIntegerAns(text(10), prok)

            GetIntegerAns(text(11), prom)
            GetIntegerAns(text(12), props)

            GetIntegerAns(text(13), morie)
            GetIntegerAns(text(14), nskalak1)

        End If


        Erase text

        ' From here, 2 goes back to page 1, and any value other than 0, 1 or 2 falls into
        ' sizePage.
        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                GoTo tagformislo

        End Select

' Third page. Its last two fields are the colour pair that priv25 compares with the snapshots
' taken when the file was read.
sizePage:

        ReDim text(14)
        jff = 8

        MakeIntegerRecDed(jff, text(1), sttext(21), eksox1)
        MakeIntegerRecDed(jff, text(2), sttext(22), eksox3)
        MakeIntegerRecDed(jff, text(3), sttext(23), eksoy1)
        MakeIntegerRecDed(jff, text(4), sttext(24), eksoy3)
        MakeIntegerRecDed(jff, text(5), sttext(25), eksoz12)
        MakeSingleRecDed(jff, text(6), sttext(26), raxan)
        MakeIntegerRecDed(jff, text(7), sttext(27), opt27)
        MakeIntegerRecDed(jff, text(8), sttext(28), eksoxw2)
        MakeIntegerRecDed(jff, text(9), sttext(29), eksoyw2)
        MakeIntegerRecDed(jff, text(10), sttext(30), opt30)
        MakeSingleRecDed(jff, text(11), sttext(31), opt31)
        MakeIntegerRecDed(jff, text(12), sttext(66), opt66)
        MakeIntegerRecDed(jff, text(13), sttext(92), xrvNew)
        MakeIntegerRecDed(jff, text(14), sttext(93), mauroNew)

        epit = 1
        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)

        If epit Then

            GetIntegerAns(text(1), eksox1)
            GetIntegerAns(text(2), eksox3)
            GetIntegerAns(text(3), eksoy1)
            GetIntegerAns(text(4), eksoy3)
            GetIntegerAns(text(5), eksoz12)
            GetSingleAns(text(6), raxan)
            GetIntegerAns(text(7), opt27)
            GetIntegerAns(text(8), eksoxw2)
            GetIntegerAns(text(9), eksoyw2)
            GetIntegerAns(text(10), opt30)
            GetSingleAns(text(11), opt31)
            GetIntegerAns(text(12), opt66)

            If prgGlobals.init = 1 Then
                xrvNew = prgGlobals.xrv
                mauroNew = prgGlobals.mauro
            End If

            GetIntegerAns(text(13), xrvNew)
            GetIntegerAns(text(14), mauroNew)

        End If


        Erase text

        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                GoTo priv3

        End Select

' Fourth page.
priv4:


        ReDim text(14)
        jff = 8

        MakeSingleRecDed(jff, text(1), sttext(32), imon2)
        MakeIntegerRecDed(jff, text(2), sttext(33), awn2)
        MakeIntegerRecDed(jff, text(3), sttext(73), prok2)

        MakeSingleRecDed(jff, text(4), sttext(34), attik1)
        MakeSingleRecDed(jff, text(5), sttext(35), attik2)
        MakeSingleRecDed(jff, text(6), sttext(36), attik3)
        MakeSingleRecDed(jff, text(7), sttext(37), attik4)

        MakeSingleRecDed(jff, text(8), sttext(38), attik5)
        MakeSingleRecDed(jff, text(9), sttext(39), attik6)
        MakeSingleRecDed(jff, text(10), sttext(40), attik7)
        MakeSingleRecDed(jff, text(11), sttext(41), attik8)

        MakeIntegerRecDed(jff, text(12), sttext(88), sel9)

        MakeSingleRecDed(jff, text(13), sttext(78), arxikosybond1)

        MakeIntegerRecDed(jff, text(14), sttext(79), pimikos)


        epit = 1


        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)


        If epit Then

            GetSingleAns(text(1), imon2)
            GetIntegerAns(text(2), awn2)
            GetIntegerAns(text(3), prok2)

            GetSingleAns(text(4), attik1)
            GetSingleAns(text(5), attik2)
            GetSingleAns(text(6), attik3)
            GetSingleAns(text(7), attik4)

            GetSingleAns(text(8), attik5)
            GetSingleAns(text(9), attik6)
            GetSingleAns(text(10), attik7)
            GetSingleAns(text(11), attik8)

            GetIntegerAns(text(12), sel9)

            GetSingleAns(text(13), arxikosybond1)

            GetIntegerAns(text(14), pimikos)

            ' A zero in either value resets both to the fixed pair 196 and 274, so one is never
            ' kept without the other.
            If attik7 = 0 Or attik8 = 0 Then attik7 = 196 : attik8 = 274
            ' A value of zero or below is replaced with 0.025, so only positive values are stored.
            If arxikosybond1 <= 0 Then arxikosybond1 = 0.025

        End If


        Erase text


        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                GoTo sizePage

        End Select

' Fifth page. Its values are checked and forced into fixed sets after parsing.
commPage:

        ReDim text(14)
        jff = 8

        MakeSingleRecDed(jff, text(1), sttext(74), cpibase)


        ' text(2) is free text, not padded like the numeric fields, and is checked after editing.
        text(2) = " " & sttext(75) & " : " & Sel8 & "_"

        MakeIntegerRecDed(jff, text(3), sttext(76), cpistila)
        MakeSingleRecDed(jff, text(4), sttext(77), bpxos)

        ' The eight swl values fill text(5) to text(12) using labels 80 to 87.
        For oki = 1 To nswl

            MakeIntegerRecDed(jff, text(oki + 4), sttext(79 + oki), swl(oki))

        Next oki

        MakeSingleRecDed(jff, text(13), sttext(94), xminlase)
        MakeIntegerRecDed(jff, text(14), sttext(42), illumphoto)

        epit = 1
        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)

        If epit Then

            GetSingleAns(text(1), cpibase)

            Sel8 = text(2)

            GetIntegerAns(text(3), cpistila)
            GetSingleAns(text(4), bpxos)

            For oki = 1 To nswl

                GetIntegerAns(text(oki + 4), swl(oki))

            Next oki

            GetSingleAns(text(13), xminlase)
            ' A value larger than either attik7 or attik8 beeps and is reset to 0. This relies on
            ' priv4 having already forced both to nonzero values.
            If xminlase > attik7 Or xminlase > attik8 Then LibApi.Beep() : xminlase = 0

            GetIntegerAns(text(14), illumphoto)

            ' Any value outside the listed set becomes 9600. For example, 9500 becomes 9600 and
            ' 2400 is kept.
            If cpibase <> 110 And cpibase <> 300 And cpibase <> 600 And cpibase <> 1200 And cpibase <> 2400 And cpibase <> 4800 And cpibase <> 9600 And cpibase <> 19200 Then cpibase = 9600

            LibGen.mikra(Sel8)
            LibGen.dejikena(Sel8)

            ' After it is normalised by the two LibGen calls, the value must be exactly one
            ' character from "NEOSM". Empty or longer text becomes "N", and this is checked before
            ' the InStr test.
            If Sel8 = vbNullString Or Len(Sel8) > 1 Then Sel8 = "N"
            If modUpgradeFunctions.InStr("NEOSM", Sel8) = 0 Then Sel8 = "N"
            ' Accepted range is 5 to 8, and anything else becomes 8.
            If cpistila < 5 Or cpistila > 8 Then cpistila = 8

            ' Only 1, 1.5 or 2 is kept, and anything else becomes 1.
            If bpxos <> 1 And bpxos <> 1.5 And bpxos <> 2 Then bpxos = 1

        End If


        Erase text
        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                GoTo priv4

        End Select

' Sixth page, which holds two axis ranges and related values.
rangePage:

        ReDim text(14)
        jff = 8

        MakeSingleRecDed(jff, text(1), sttext(43), xmin1)
        MakeSingleRecDed(jff, text(2), sttext(44), xmax1)
        MakeSingleRecDed(jff, text(3), sttext(45), xmin2)
        MakeSingleRecDed(jff, text(4), sttext(46), xmax2)

        MakeSingleRecDed(jff, text(5), sttext(47), mon11)
        MakeSingleRecDed(jff, text(6), sttext(48), mon12)
        MakeSingleRecDed(jff, text(7), sttext(49), mon2)
        MakeSingleRecDed(jff, text(8), sttext(50), psp)

        MakeIntegerRecDed(jff, text(9), sttext(95), Sel13)
        MakeIntegerRecDed(jff, text(10), sttext(96), paratirisi)

        MakeSingleRecDed(jff, text(11), sttext(97), xminlaser)
        MakeSingleRecDed(jff, text(12), sttext(98), xmaxlaser)

        MakeSingleRecDed(jff, text(13), sttext(51), lamdastep)
        MakeSingleRecDed(jff, text(14), sttext(52), WLstep)

        epit = 1
        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)

        If epit Then


            GetSingleAns(text(1), xmin1)
            GetSingleAns(text(2), xmax1)
            GetSingleAns(text(3), xmin2)
            GetSingleAns(text(4), xmax2)
            ' If either minimum is not below its maximum, all four limits are reset together to
            ' -5..20 and -5..10. For example, xmin1 5 with xmax1 5 resets both ranges.
            If xmin1 >= xmax1 Or xmin2 >= xmax2 Then


                xmin1 = -5
                xmax1 = 20
                xmin2 = -5
                xmax2 = 10


            End If
            GetSingleAns(text(5), mon11)
            GetSingleAns(text(6), mon12)
            GetSingleAns(text(7), mon2)
            GetSingleAns(text(8), psp)

            GetIntegerAns(text(9), Sel13)
            GetIntegerAns(text(10), paratirisi)

            GetSingleAns(text(11), xminlaser)
            GetSingleAns(text(12), xmaxlaser)

            GetSingleAns(text(13), lamdastep)
            GetSingleAns(text(14), WLstep)


        End If


        Erase text

        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                GoTo commPage

        End Select

' Last page. Falling through it goes straight into priv25, so any result other than 0, 2 or 3
' saves.
filmPage:

        ReDim text(14)
        jff = 8

        MakeIntegerRecDed(jff, text(1), sttext(53), eksoz3)
        MakeIntegerRecDed(jff, text(2), sttext(54), eksoz4)
        MakeIntegerRecDed(jff, text(3), sttext(72), Sel12)

        MakeSingleRecDed(jff, text(4), sttext(55), bumin)
        MakeSingleRecDed(jff, text(5), sttext(56), buhyst)
        MakeSingleRecDed(jff, text(6), sttext(57), Vbemin)
        MakeSingleRecDed(jff, text(7), sttext(58), vbehyst)
        MakeIntegerRecDed(jff, text(8), sttext(59), myrmin)
        MakeSingleRecDed(jff, text(9), sttext(60), thkwm1)
        MakeSingleRecDed(jff, text(10), sttext(61), hwdthkw)

        ' sel19 and buff are shown and stored as raw text, in the same way as text(2) on commPage.
        text(11) = " " & sttext(62) & " : " & sel19 & "_"

        MakeSingleRecDed(jff, text(12), sttext(63), PH2)

        text(13) = " " & sttext(64) & " : " & buff & "_"

        MakeSingleRecDed(jff, text(14), sttext(65), gpix)

        epit = 1
        prgSxd1.InputSxdBox(boxLeft, boxRight, boxTop, boxBottom, text, epit, quit)

        If epit Then


            GetIntegerAns(text(1), eksoz3)
            GetIntegerAns(text(2), eksoz4)
            GetIntegerAns(text(3), Sel12)

            GetSingleAns(text(4), bumin)
            GetSingleAns(text(5), buhyst)
            GetSingleAns(text(6), Vbemin)
            GetSingleAns(text(7), vbehyst)
            GetIntegerAns(text(8), myrmin)
            GetSingleAns(text(9), thkwm1)
            GetSingleAns(text(10), hwdthkw)

            sel19 = text(11)
            GetSingleAns(text(12), PH2)
            buff = text(13)
            GetSingleAns(text(14), gpix)

        End If

        Erase text
        Select Case epit

            Case 0
                LibFileIO.FileClose()
                Exit Function

            Case 1
                GoTo priv25

            Case 2
                GoTo rangePage

            ' Only this page handles 3, redisplaying itself. On other paged screens a 3 falls
            ' through to the next page.
            Case 3
                hxos()
                GoTo filmPage

        End Select

' Saves the options file in the same field order it was read, Singles through LibGen.sNumber and
' Shorts as they are. A type other than 1 stores only namdescr.
priv25:


        FileOpen(1, prgGlobals.sDirOpt & Afl5, OpenMode.Output)

        ' For type 1 the field order below must mirror the Input sequence at the top field for
        ' field. A mismatch shifts every later value on the next read.
        If dialogType = 1 Then

            PrintLine(1, nRec1)
            PrintLine(1, nRec2)
            PrintLine(1, dic)
            PrintLine(1, piso)
            PrintLine(1, boxClr)
            PrintLine(1, mkrwref)
            PrintLine(1, kol)
            PrintLine(1, col)
            PrintLine(1, LibGen.sNumber(aks))
            PrintLine(1, LibGen.sNumber(prp))

            PrintLine(1, imon1)
            PrintLine(1, LibGen.sNumber(selabanwn))
            PrintLine(1, LibGen.sNumber(selabameso))
            PrintLine(1, selabaktos)
            PrintLine(1, LibGen.sNumber(selabakros))
            PrintLine(1, LibGen.sNumber(seabland))
            PrintLine(1, LibGen.sNumber(conBase))
            PrintLine(1, LibGen.sNumber(prompo))
            PrintLine(1, promz)
            PrintLine(1, prok)

            PrintLine(1, eksox1)
            PrintLine(1, eksox3)
            PrintLine(1, eksoy1)
            PrintLine(1, eksoy3)
            PrintLine(1, eksoz12)
            PrintLine(1, LibGen.sNumber(raxan))
            PrintLine(1, opt27)
            PrintLine(1, eksoxw2)
            PrintLine(1, eksoyw2)
            PrintLine(1, opt30)
            PrintLine(1, LibGen.sNumber(opt31))

            PrintLine(1, LibGen.sNumber(imon2))
            PrintLine(1, awn2)
            PrintLine(1, LibGen.sNumber(attik1))
            PrintLine(1, LibGen.sNumber(attik2))
            PrintLine(1, LibGen.sNumber(attik3))
            PrintLine(1, LibGen.sNumber(attik4))
            PrintLine(1, LibGen.sNumber(attik5))
            PrintLine(1, LibGen.sNumber(attik6))
            PrintLine(1, LibGen.sNumber(attik7))
            PrintLine(1, LibGen.sNumber(attik8))
            PrintLine(1, illumphoto)

            PrintLine(1, LibGen.sNumber(xmin1))
            PrintLine(1, LibGen.sNumber(xmax1))
            PrintLine(1, LibGen.sNumber(xmin2))
            PrintLine(1, LibGen.sNumber(xmax2))
            PrintLine(1, LibGen.sNumber(mon11))
            PrintLine(1, LibGen.sNumber(mon12))
            PrintLine(1, LibGen.sNumber(mon2))
            PrintLine(1, LibGen.sNumber(psp))
            PrintLine(1, LibGen.sNumber(lamdastep))
            PrintLine(1, LibGen.sNumber(WLstep))

            PrintLine(1, eksoz3)
            PrintLine(1, eksoz4)
            PrintLine(1, LibGen.sNumber(bumin))
            PrintLine(1, LibGen.sNumber(buhyst))
            PrintLine(1, LibGen.sNumber(Vbemin))
            PrintLine(1, LibGen.sNumber(vbehyst))
            PrintLine(1, myrmin)
            PrintLine(1, LibGen.sNumber(thkwm1))
            PrintLine(1, LibGen.sNumber(hwdthkw))
            PrintLine(1, sel19)
            PrintLine(1, LibGen.sNumber(PH2))
            PrintLine(1, buff)
            PrintLine(1, LibGen.sNumber(gpix))

            PrintLine(1, opt66)
            PrintLine(1, rnchbitdis)
            PrintLine(1, LibGen.sNumber(mnmikos))
            PrintLine(1, LibGen.sNumber(rnch1))
            PrintLine(1, rnchtheor)
            PrintLine(1, LibGen.sNumber(rnchbit))
            PrintLine(1, Sel12)
            PrintLine(1, prok2)
            PrintLine(1, LibGen.sNumber(cpibase))
            PrintLine(1, Sel8)
            PrintLine(1, cpistila)
            PrintLine(1, LibGen.sNumber(bpxos))
            PrintLine(1, LibGen.sNumber(arxikosybond1))
            PrintLine(1, pimikos)

            For oki = 1 To nswl
                PrintLine(1, swl(oki))
            Next oki

            PrintLine(1, sel9)
            PrintLine(1, prom)
            PrintLine(1, props)
            PrintLine(1, morie)
            PrintLine(1, xrvNew)
            PrintLine(1, mauroNew)
            PrintLine(1, LibGen.sNumber(xminlase))
            PrintLine(1, Sel13)
            PrintLine(1, paratirisi)
            PrintLine(1, LibGen.sNumber(xminlaser))
            PrintLine(1, LibGen.sNumber(xmaxlaser))
            PrintLine(1, nskalak1)

        Else

            PrintLine(1, namdescr)


        End If

        LibFileIO.FileClose(1)

        ' A type other than 1 skips the extra files. It saves the header and returns True through
        ' SaveAfile_Ret5.
        If dialogType <> 1 Then
            SaveAfile_Ret = 5
            GoTo SaveAfile
        End If

        ' Writes three of the second-page values again to a separate file, in the same order they
        ' appear in the options file.
        FileOpen(1, prgGlobals.sDirOpt & "spdms.opt", OpenMode.Output)

        PrintLine(1, prom)
        PrintLine(1, props)
        PrintLine(1, morie)

        LibFileIO.FileClose(1)

        ' The colour file and the header are rewritten only when either colour value differs from
        ' its snapshot. Otherwise control falls straight to SaveAfile_Ret4.
        If Not (mauroOld = mauroNew And xrvOld = xrvNew) Then

            FileOpen(1, prgGlobals.sDirOpt & lav2, OpenMode.Input)

            ReDim ArxRecord(20)

            ekx = 0

            ' Keeps at most 20 lines. Reaching a 21st line clamps ekx back to 20 and stops, so any
            ' lines after the twentieth are not written back.
            Do While Not EOF(1)
                ekx = ekx + 1
                If ekx > 20 Then ekx = 20 : Exit Do

                ArxRecord(ekx) = LineInput(1)

            Loop

            LibFileIO.FileClose(1)

            FileOpen(1, prgGlobals.sDirOpt & lav2, OpenMode.Output)

            ' The first two lines are replaced with the new colour values, Str giving a leading
            ' space for non-negative numbers. They are written back only if the file already had
            ' that many lines, because the loop below stops at ekx.
            ArxRecord(1) = Str(xrvNew)
            prgGlobals.xrv = xrvNew
            ArxRecord(2) = Str(mauroNew)
            prgGlobals.mauro = mauroNew

            For oki = 1 To ekx
                PrintLine(1, ArxRecord(oki))
            Next oki

            LibFileIO.FileClose(1)
            ' The header is saved so the updated colour globals persist, and control returns to
            ' SaveAfile_Ret4.
            SaveAfile_Ret = 4
            GoTo SaveAfile

        End If

' Screen modes 9 and 10 store 2, and any other mode stores 1.
SaveAfile_Ret4:

        If prgGlobals.screenmode = 9 Or prgGlobals.screenmode = 10 Then
            movmod = 2
        Else
            movmod = 1
        End If

        FileOpen(1, prgGlobals.sDirOpt & "scrm.opt", OpenMode.Output)

        ' lrr1 records whether this save ran under init 1. CheckInit0Clr reads it on the next
        ' call, and a change in init between calls triggers the colour reset there.
        If prgGlobals.init = 1 Then
            lrr1 = 1

        Else
            lrr1 = 0

        End If

        PrintLine(1, lrr1)
        PrintLine(1, movmod)


        LibFileIO.FileClose(1)

SaveAfile_Ret5:

        StartDialog = True
        Exit Function

' Emulated subroutine that reconciles the stored colour set with the current init. It returns
' through CheckInit0Clr_Ret, and the only handled code is 1.
CheckInit0Clr:

        ' Without scrm.opt there is nothing to reconcile, so it returns at once.
        If Not LibFileIO.IsFile(prgGlobals.sDirOpt & "scrm.opt") Then
            Select Case CheckInit0Clr_Ret
                Case 1
                    GoTo CheckInit0Clr_Ret1
            End Select
            MsgBox("CheckInit0Clr_Ret error at StartDialog")
        End If

        ' Uses file number 2, but no other file is open at this point.
        FileOpen(2, prgGlobals.sDirOpt & "scrm.opt", OpenMode.Input)

        Input(2, lrr1)
        Input(2, movmod)

        LibFileIO.FileClose(2)


        ' The last save was not under init 1 but init is now 1, so piso is set to 15 and
        ' CheckInit1Clr derives the rest. That sets dic 0, boxClr 0, nRec1 15, and nRec2 and
        ' mkrwref 15.
        If lrr1 = 0 And prgGlobals.init = 1 Then
            piso = 15
            CheckInit1Clr_Ret = 6
            GoTo CheckInit1Clr
        ElseIf lrr1 = 1 And prgGlobals.init = 2 Then

            ' The last save was under init 1 but init is now 2, so the colour fields are reset to
            ' a fixed set.
            piso = 0
            nRec2 = 1
            dic = 15
            boxClr = 255
            nRec1 = 14
            mkrwref = 1

        End If

' Both branches of the reconciliation, and the case where neither applies, rejoin here before
' returning to the caller.
CheckInit1Clr_Ret6:

        Select Case CheckInit0Clr_Ret
            Case 1
                GoTo CheckInit0Clr_Ret1
        End Select
        MsgBox("CheckInit0Clr_Ret error at StartDialog")

' Emulated subroutine that forces a two-way colour scheme when init is 1. piso is limited to 0 or
' 15, and the background and box colours are set to match. For example, piso 7 becomes 15, giving
' dic 0, boxClr 0 and nRec1 15.
CheckInit1Clr:

        If prgGlobals.init = 1 Then
            ' Any piso other than 0 or 15 is treated as 15, so exactly one of the next two blocks
            ' applies.
            If piso <> 0 And piso <> 15 Then piso = 15
            If piso = 0 Then
                dic = 15
                boxClr = 255
                nRec1 = 15
            End If
            If piso = 15 Then
                dic = 0
                boxClr = 0
                nRec1 = 15
            End If
            nRec2 = piso
            mkrwref = piso
        End If

        ' Code 3 returns to the first page after parsing, and code 6 returns to the reconciliation
        ' in CheckInit0Clr.
        Select Case CheckInit1Clr_Ret
            Case 3
                GoTo CheckInit1Clr_Ret3
            Case 6
                GoTo CheckInit1Clr_Ret6
        End Select
        MsgBox("CheckInit1Clr_Ret error at StartDialog")

' Emulated subroutine that rewrites the header file afile. Return code 2 serves the sketch path, 4
' the colour change and 5 the other dialog types.
SaveAfile:
        FileOpen(1, afile, OpenMode.Output)

        PrintLine(1, prgGlobals.file)
        PrintLine(1, prgGlobals.sDirOpt)
        PrintLine(1, prgGlobals.drive)
        PrintLine(1, prgGlobals.serialnum)
        PrintLine(1, prgGlobals.lastline)
        PrintLine(1, prgGlobals.screenmode)
        PrintLine(1, mouseKind)
        PrintLine(1, LibGen.sNumber(prgGlobals.init))
        PrintLine(1, prgGlobals.xrv)
        PrintLine(1, prgGlobals.mauro)
        PrintLine(1, prgGlobals.xmouse)
        PrintLine(1, prgGlobals.ymouse)
        PrintLine(1, prgGlobals.moustyp)

        LibFileIO.FileClose(1)

        ' Each return code resumes at its matching label. Any other code shows the message and
        ' falls to End Function, so the result stays False.
        Select Case SaveAfile_Ret
            Case 2
                GoTo SaveAfile_Ret2
            Case 4
                GoTo SaveAfile_Ret4
            Case 5
                GoTo SaveAfile_Ret5
        End Select
        MsgBox("SaveAfile_Ret error at StartDialog")

    End Function

    Public Sub frmemory()
    End Sub

End Module
End Namespace

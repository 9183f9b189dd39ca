' Works against the drawing picked by avIndex, reading settings from oProp(avIndex) and paths from
' oDim(avIndex). It handles several unrelated tasks: redoing the drawing extents, turning a mouse
' drag into scale factors or a rotation angle, finding the nearest trim endpoint, stepping the
' cursor with arrow keys, and formatting angle dimension text. SetDimensionProperties copies the
' dimension settings into shared fields such as Dakr, AngSynt, AngT, DTStyle and DTxtScl;
' MakeAngleText and GetDimensionData then read those fields, and GetDimensionData refreshes them
' itself before writing. The block-file routines build .AVX and .BLK paths, and BlockLib (set
' through SetBlockLib) picks which directory GiveMeBlock uses. KillNoAvBlkFiles and RenBBLFiles
' clear the block directory by way of a temporary .BBL extension, keeping the oMemBLK enabled
' flags in step.
Partial Friend Class cModSxd1


    ''' <summary>
    ''' Forces a new extent scan through FindSxdMaxMinXYZ for Energty 84 or 201, or when the stored
    ''' extents look unset or unchanged. Only the X and Y bounds are compared; the Z arguments and
    ''' the wd values are never read for the decision or written.
    ''' </summary>
    Public Sub CheckIfWandExt( _
        ByRef Energty As Short, _
        ByRef wdmaxx As Single, _
        ByRef wdminx As Single, _
        ByRef wdmaxy As Single, _
        ByRef wdminy As Single, _
        ByRef wdmaxz As Single, _
        ByRef wdminz As Single, _
        ByRef dmaxx As Single, _
        ByRef dminx As Single, _
        ByRef dmaxy As Single, _
        ByRef dminy As Single, _
        ByRef dmaxz As Single, _
        ByRef dminz As Single)


        ' As a Short local this starts at 0, so without either match below the flag stays 0 and
        ' only Energty can trigger the scan.
        Dim Skonlyext As Short

        ' All four X/Y extents at exactly zero are treated as never computed.
        If dmaxx = 0# And dminx = 0# And dmaxy = 0# And dminy = 0# Then
            Skonlyext = 1
        End If

        ' Exact Single equality: the wd bounds must match the d bounds bit for bit, or this case
        ' does not fire.
        If wdmaxx = dmaxx And wdminx = dminx And wdmaxy = dmaxy And wdminy = dminy Then
            Skonlyext = 1
        End If

        If Energty = 84 Or Skonlyext = 1 Or Energty = 201 Then
            oModSxd(avIndex).FindSxdMaxMinXYZ()
        End If

    End Sub

    ''' <summary>
    ''' Turns the drag offsets x1dist/y1dist into ScaleX/ScaleY when scaleon is 1, or otherwise into
    ''' a rotation angle theta when rotateon is 1. Scaling takes priority if both flags are on.
    ''' </summary>
    Public Sub NearOnlySelect( _
        ByRef OrthoOn As Short, _
        ByRef scaleon As Short, _
        ByRef scaleequ As Short, _
        ByRef rotateon As Short, _
        ByRef RotX As Single, _
        ByRef RotY As Single, _
        ByRef x1dist As Single, _
        ByRef y1dist As Single, _
        ByRef ScaleX As Single, _
        ByRef ScaleY As Single, _
        ByRef theta As Single)


        Dim tan1 As Single
        Dim counter1 As Single, counter2 As Single
        Dim MetX As Single, MetY As Single
        Dim teliko As Single

        ' During an automatic action the ByRef outputs are left exactly as the caller passed them.
        If oDim(avIndex).AutoAction Then Exit Sub

        ' Equal scaling: both factors equal the drag length divided by the sensitivity. For
        ' example, offsets 3 and 4 with sensitivity 2 give 5 / 2 = 2.5 for X and Y.
        If scaleon = 1 Then
            '                                 Αλλαγή Κλίμακας
            If scaleequ = 1 Then 'και ισοαναλογική
                MetX = x1dist
                MetY = y1dist
                teliko = Math.Sqrt((MetX) ^ 2 + (MetY) ^ 2)
                ' A zero sensitivity is replaced in oProp itself, not just locally, so later calls
                ' see 1 as well.
                If oProp(avIndex).ScaleSensitivity = 0 Then
                    oProp(avIndex).ScaleSensitivity = 1
                End If
                teliko = Math.Sqrt(((MetX) ^ 2 + (MetY) ^ 2)) _
                       / oProp(avIndex).ScaleSensitivity
                ScaleX = teliko
                ScaleY = ScaleX
            Else  'ή δεν είναι ισοαναλογική
                ScaleX = Math.Abs(x1dist)
                ScaleY = Math.Abs(y1dist)
                ' In ortho mode a drag along one axis scales both axes by that amount, e.g. x1dist
                ' 6, y1dist 0 gives 6 and 6.
                If OrthoOn = 1 Then
                    If ScaleY = 0 Then ScaleY = ScaleX
                    If ScaleX = 0 Then ScaleX = ScaleY
                End If
            End If
            ' Keeps each scale factor off zero whenever LibMath.Fnzero reports 1, so a click
            ' without movement scales by 0.0001 rather than 0.
            If LibMath.Fnzero(ScaleX) = 1 Then ScaleX = 0.0001
            If LibMath.Fnzero(ScaleY) = 1 Then ScaleY = 0.0001
        ElseIf rotateon = 1 Then  'Περιστροφή
            ' Keeps the division below finite; since x1dist is ByRef, the caller's value becomes
            ' 0.0000001 too, which the quadrant test then treats as positive.
            If x1dist = 0 Then x1dist = 0.0000001
            ' The base angle comes from absolute values, so it always lies in the first quadrant;
            ' the signs of the offsets then move it to the right quadrant, and the 180/360
            ' arithmetic treats it as degrees.
            theta = LibMath.FnArcTan(Math.Abs(y1dist / x1dist))

            '   Ανιχνεύω το ορθογώνιο στο οποίο βρίσκεται η λωρίδα μετά τις
            '   αλλαγές που έγιναν από το KrinAxi
            counter1 = RotX + x1dist
            counter2 = RotY + y1dist

            ' RotX + x1dist >= RotX is the same as x1dist >= 0, and the Y test works the same way,
            ' so only the signs of the offsets matter.
            If counter1 >= RotX Then
                tan1 = 1
            Else
                tan1 = -1
            End If

            If counter2 >= RotY Then
                teliko = 1
            Else
                teliko = -1
            End If

            ' Example: x1dist -1, y1dist 1 gives base 45 and then 135; x1dist 1, y1dist -1 gives
            ' 315; both positive leaves 45 unchanged.
            If tan1 = -1 And teliko = 1 Then  ' 180-theta
                theta = 180 - theta
            ElseIf tan1 = -1 And teliko = -1 Then  '180+theta
                theta = 180 + theta
            ElseIf tan1 = 1 And teliko = -1 Then  '360-theta
                theta = 360 - theta
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tracks the nearest candidate endpoint over repeated calls. When segment j starts exactly at
    ''' segment i's start, the second endpoints are compared; otherwise the first endpoints are. The
    ''' best distance so far and its point are kept in olddxy1/chx1/chy1 or olddxy2/chx2/chy2.
    ''' </summary>
    Public Sub NearTrimLines( _
        ByRef jx1 As Single, _
        ByRef jy1 As Single, _
        ByRef jx2 As Single, _
        ByRef jy2 As Single, _
        ByRef ix1 As Single, _
        ByRef iy1 As Single, _
        ByRef ix2 As Single, _
        ByRef iy2 As Single, _
        ByRef olddxy1 As Single, _
        ByRef olddxy2 As Single, _
        ByRef chx1 As Single, _
        ByRef chy1 As Single, _
        ByRef chx2 As Single, _
        ByRef chy2 As Single _
 )


        Dim distance As Single

        If jx1 = ix1 And jy1 = iy1 Then
            distance = Math.Sqrt((jx2 - ix2) ^ 2 + (jy2 - iy2) ^ 2)
            ' The test is strictly greater, so a tie keeps the earlier candidate, and a running
            ' distance that starts at zero or below is never replaced.
            If olddxy2 > distance Then
                olddxy2 = distance
                chx2 = jx2
                chy2 = jy2
            End If
        Else
            distance = Math.Sqrt((jx1 - ix1) ^ 2 + (jy1 - iy1) ^ 2)
            If olddxy1 > distance Then
                olddxy1 = distance
                chx1 = jx1
                chy1 = jy1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles an extended key code, Chr(0) followed by a second character, whose arrow meanings
    ''' are given by the comments. The cursor moves by staurstep and is placed only if
    ''' LibMath.FnrLong returns 1 for the new point within the xminv..xmaxv, yminv..ymaxv bounds.
    ''' </summary>
    Public Sub MoveMouseCs( _
    ByRef cs As String, _
    ByRef Energty As Short, _
    ByRef xMouse As Short, _
    ByRef yMouse As Short, _
    ByRef staurstep As Short, _
    ByRef xminv As Integer, _
    ByRef yminv As Integer, _
    ByRef xmaxv As Integer, _
    ByRef ymaxv As Integer _
    )

        'Προκαθορισμένη Κίνηση οθόνης με βέλη
        Dim inrg As Short
        Dim fcur As Single

        If cs = Chr(0) & Chr(72) Then ''Up
            yMouse = yMouse - staurstep
            inrg = 1
            ' Rejected move example: yMouse 100, step 10 is tried as 90; if FnrLong does not
            ' return 1, yMouse goes back to 100 and Energty becomes -72, the negated second
            ' character.
            fcur = LibMath.FnrLong(CInt(xMouse), CInt(yMouse), xminv, yminv, xmaxv, ymaxv)
            If fcur = 1 Then
                oModLb1(avIndex).mouseput()
                Exit Sub
            Else
                yMouse = yMouse + staurstep
                Energty = -72
            End If
        ElseIf cs = Chr(0) & Chr(80) Then 'Down
            yMouse = yMouse + staurstep
            inrg = 2
            fcur = LibMath.FnrLong(CInt(xMouse), CInt(yMouse), xminv, yminv, xmaxv, ymaxv)
            If fcur = 1 Then
                oModLb1(avIndex).mouseput()
                Exit Sub
            Else
                yMouse = yMouse - staurstep
                Energty = -80
            End If
        ElseIf cs = Chr(0) & Chr(77) Then 'Right
            xMouse = xMouse + staurstep
            inrg = 3
            fcur = LibMath.FnrLong(CInt(xMouse), CInt(yMouse), xminv, yminv, xmaxv, ymaxv)
            If fcur = 1 Then
                oModLb1(avIndex).mouseput()
                Exit Sub
            Else
                xMouse = xMouse - staurstep
                Energty = -77
            End If
        ElseIf cs = Chr(0) & Chr(75) Then 'Left
            xMouse = xMouse - staurstep
            inrg = 4
            fcur = LibMath.FnrLong(CInt(xMouse), CInt(yMouse), xminv, yminv, xmaxv, ymaxv)
            If fcur = 1 Then
                oModLb1(avIndex).mouseput()
                Exit Sub
            Else
                xMouse = xMouse + staurstep
                Energty = -75
            End If
        ElseIf cs = Chr(0) & Chr(73) Or cs = Chr(0) & Chr(81) Or _
                    cs = Chr(0) & Chr(115) Or cs = Chr(0) & Chr(116) Then
            ' For the other four recognised codes, nothing moves; the negated second character
            ' goes back through Energty.
            Energty = -Asc(Mid(cs, 2, 1))
        End If

    End Sub

    ''' <summary>
    ''' Looks up the text for message code vav with GetMessage and shows it through the drawing's
    ''' sxdmsg with mode 1.
    ''' </summary>
    Public Sub ShowMessage(ByRef vav As Short)


        Dim remes As String

        GetMessage(vav, remes, avIndex)

        oModSxd(avIndex).sxdmsg(remes, 1)

        remes = Nothing


    End Sub

    ''' <summary>
    ''' Uses the fields filled by SetDimensionProperties, so it reflects the settings as of the last
    ''' call there. The unit format, however, is read live from oProp.
    ''' </summary>
    Public Sub MakeAngleText(ByRef Angle As Single, ByRef Text As String, ByRef TStyle As Short, _
      ByRef TextScaleX As Single, ByRef TextScaleY As Single _
     )


        Dim DimAngularUnitFormat As CyrazoAngularUnitFormat
        Dim Dakr1 As Single, AngleX As Single

        '      ΚΩΔΙΚΑΣ ΕΜΑΝΙΣΗΣ ΤΙΜΩΝ

        DimAngularUnitFormat = oProp(avIndex).DimAngularUnitFormat
        Dakr1 = Dakr
        ' AngSynt is the angle conversion factor; with Angle 30 and AngSynt 2 the text shows 60.
        AngleX = Angle * AngSynt

        Text = DimAngleToText(AngleX, Dakr1, DimAngularUnitFormat)

        Text = Text & AngT & Chr(13) 'Επίθεμα στο ανηγμένο κείμενο
        TStyle = DTStyle  'Αύξων Αριθμός Γραμμικής (Αναφοράς) Γραμματοσειράα
        ' The text size follows the overall dimension scale: DTxtScl 2.5 with DimScale 10 gives 25
        ' on both axes.
        TextScaleX = DTxtScl * oProp(avIndex).DimScale 'Κλιμακα Λεκτικού Γραμμικής (Αναφοράς) Γραμματοσειράς
        TextScaleY = DTxtScl * oProp(avIndex).DimScale 'Κλιμακα Λεκτικού Γραμμικής (Αναφοράς) Γραμματοσειράς

    End Sub

    ''' <summary>
    ''' Formats an angle given in degrees according to the chosen unit format. The two
    ''' minutes/seconds formats ignore DimAkr1, and a format value outside the five cases returns
    ''' Nothing.
    ''' </summary>
    Public Function DimAngleToText(ByVal num As Single, _
                                     ByVal DimAkr1 As Single, _
                                     ByRef DimAngularUnitFormat As CyrazoAngularUnitFormat _
                                     ) As String

        Dim sNum As String
        ' Negative precision is clamped to 0 decimals before LibGen.UsingText sees it.
        If DimAkr1 < 0 Then DimAkr1 = 0
        Select Case DimAngularUnitFormat
            Case CyrazoAngularUnitFormat.Decimal_Degrees
                LibGen.UsingText(DimAkr1, num, sNum)
                DimAngleToText = sNum & "°"
            Case CyrazoAngularUnitFormat.Decimal_Degrees_Minutes_Seconds
                DimAngleToText = DecimalDegreesMinutesSeconds(num)
            Case CyrazoAngularUnitFormat.Gradians
                ' Degrees to gradians by 400/360: 90 becomes 100g. The radians branch turns 180
                ' into pi.
                LibGen.UsingText(DimAkr1, num * 400 / 360, sNum)
                DimAngleToText = sNum & "g"
            Case CyrazoAngularUnitFormat.Gradians_Minutes_Seconds
                DimAngleToText = GradiansMinutesSeconds(num)
            Case CyrazoAngularUnitFormat.Radians
                LibGen.UsingText(DimAkr1, num * Math.PI / 180, sNum)
                DimAngleToText = sNum & "r"
        End Select
    End Function


    ''' <summary>
    ''' Splits degrees into whole degrees, minutes and seconds. Each part is cut by Int, so seconds
    ''' are truncated, not rounded: 30.5 gives 30° 30' 0".
    ''' </summary>
    Public Function DecimalDegreesMinutesSeconds(ByVal num As Single) As String

        Dim d As Single
        Dim s As String

        ' Int rounds toward negative infinity, so -30.5 gives -31 with a remainder of 0.5, which
        ' prints as -31° 30' 0".
        d = Int(num)
        num = num - d
        s = d & "°"
        If num > 0 Then 'Degrees
            num = num * 60
            d = Int(num)
            num = num - d
            s = s & " " & d & "'"
            If num > 0 Then
                num = num * 60  'Minutes
                d = Int(num)
                s = s & " " & d & Chr(34) 'Seconds
            Else
                s = s & " 0" & Chr(34) '0 Seconds
            End If
        Else
            s = s & " 0' 0" & Chr(34) ' 0 Minutes &   0 Seconds
        End If
        DecimalDegreesMinutesSeconds = Trim(s)

    End Function


    ''' <summary>
    ''' Converts degrees to gradians and then splits them centesimally, with each part multiplied by
    ''' 100 instead of 60. For example 1 degree is about 1.1111g, which prints as roughly 1g 11'
    ''' 11"; 45 degrees gives 50g 0' 0".
    ''' </summary>
    Public Function GradiansMinutesSeconds(ByVal num As Single) As String

        Dim d As Single
        Dim s As String

        num = num * 400 / 360
        d = Int(num)
        num = num - d
        s = d & "g"
        If num > 0 Then '(grade) 'Geagarithmika
            num = num * 100
            d = Int(num)
            num = num - d
            s = s & " " & d & "'"
            If num > 0 Then
                num = num * 100 'Lepta kai dekatika lepta
                d = Int(num)
                s = s & " " & d & Chr(34) 'Deuterolepta kai dekatika deuterolepta
            Else
                s = s & " 0" & Chr(34) '0 Seconds
            End If
        Else
            s = s & " 0' 0" & Chr(34) ' 0 Minutes &   0 Seconds
        End If
        GradiansMinutesSeconds = Trim(s)

    End Function

    ''' <summary>
    ''' Copies the dimension settings of the current drawing into the shared fields, turning the
    ''' three Boolean text options into 0/1 Shorts.
    ''' </summary>
    Public Sub SetDimensionProperties()

        DimScale = oProp(avIndex).DimScale  'Ολική Κλιμακα
        If oProp(avIndex).DimTextAbove Then 'Κατακόρυφο λεκτικό πάνω από την κατακ. γραμμή
            DimTadOn = 1
        Else
            DimTadOn = 0
        End If
        If oProp(avIndex).DimTextHorizontal Then 'Οριζόντιο λεκτικό ανεξαρτήτως γωνίας γρ. αναφ.
            DimTihOn = 1
        Else
            DimTihOn = 0
        End If
        If oProp(avIndex).DimTextVerticalToLine Then 'Κατακ. λεκτικό προς την γραμμή αναφ.
            DimVertToLine = 1
        Else
            DimVertToLine = 0
        End If
        DimAsz = oProp(avIndex).DimArrowSize  'Μῆκος βέλους
        DimTsz = oProp(avIndex).DimTickSize 'Μῆκος  γραμμῆς
        DimExe = oProp(avIndex).DimOutExtLines 'Προέκταση εκτός των γρ. προέκτασης
        DimExo = oProp(avIndex).DimInExtLines 'Προέκταση εντος των γρ. προέκτασης
        DTStyle = oProp(avIndex).DimTextFont  'Αύξων Αριθμός Γραμμικής (Αναφοράς) Γραμματοσειράα
        DTxtScl = oProp(avIndex).DimTextScale 'Κλιμακα Λεκτικού Γραμμικής (Αναφοράς) Γραμματοσειράς
        Dakr = oProp(avIndex).DimDecimal  'Αριθμός ακριβείας
        DimT = oProp(avIndex).DimDefText 'Κεφαλίδα ανισότιμη
        DimSynt = oProp(avIndex).DimFactor  'Συντελεστής Μετατροπής
        DimArrow = oProp(avIndex).DimArrowType
        AngT = oProp(avIndex).AngleDefText 'Κεφαλίδα ανισότιμη
        AngSynt = oProp(avIndex).AngleFactor  'Συντελεστής Μετατροπής
        DimUnitFormat = oProp(avIndex).DimUnitFormat
        DimFractionalTick = oProp(avIndex).DimFractionalTick
        DimAngularUnitFormat = oProp(avIndex).DimAngularUnitFormat
    End Sub

    ''' <summary>
    ''' Writes 22 dimension values, one per line, to the file number fl1, which the caller has
    ''' opened for output. A reader must take them back in this exact order.
    ''' </summary>
    Public Sub GetDimensionData(ByRef fl1 As Short, ByRef x1hd As Single, _
       ByRef y1hd As Single, ByRef Arrdst As Single)

        Dim Dstyle As String, Dangle As Single, nexttext As Single

        SetDimensionProperties()

        oModSxd2(avIndex).InfoTextStyle(DTStyle, Dstyle, Dangle) 'Εμφανίζει τις τιμές των Κειμ. Ρυθμίσ.

        ' Each line follows the fields just refreshed by SetDimensionProperties, plus Dangle from
        ' InfoTextStyle and the caller's position and arrow distance.
        PrintLine(fl1, sNumber(DimScale))  'Ολική Κλιμακα
        PrintLine(fl1, sNumber(DimTadOn))  'TAD
        PrintLine(fl1, sNumber(DimTihOn))  'TIH 
        PrintLine(fl1, sNumber(DimAsz))    'ARROWSIZE
        PrintLine(fl1, sNumber(DimTsz))   'TICKSIZE
        PrintLine(fl1, sNumber(DimExe))   'OUTEXTLINES
        PrintLine(fl1, sNumber(DimExo))    'INEXTLINES
        PrintLine(fl1, sNumber(DTStyle))   'TEXTFONT
        PrintLine(fl1, sNumber(DTxtScl))  'TEXTSCALE
        PrintLine(fl1, sNumber(Dakr))   'DECIMAL
        PrintLine(fl1, sNumber(Dangle))   'TEXTANGLE ?
        ' nexttext is never assigned here, so this line is always the Single default 0.
        PrintLine(fl1, sNumber(nexttext))   'NEXTTEXT ?
        PrintLine(fl1, DimT)   'DEFTEXT
        PrintLine(fl1, sNumber(DimSynt))   'DEFTEXTFACTOR
        PrintLine(fl1, sNumber(DimArrow))   'ARROWTYPE
        PrintLine(fl1, sNumber(x1hd))   'ΘΕΣΗ1
        PrintLine(fl1, sNumber(y1hd))   'ΘΕΣΗ2
        PrintLine(fl1, sNumber(Arrdst))  'ARROWDIST
        PrintLine(fl1, sNumber(DimVertToLine))  'TVTL
        PrintLine(fl1, sNumber(DimUnitFormat))
        PrintLine(fl1, sNumber(DimFractionalTick))
        PrintLine(fl1, sNumber(DimAngularUnitFormat))


    End Sub

    ''' <summary>
    ''' Builds the .AVX path for a drawing name: it prefixes the data directory from TrimDataDir,
    ''' lets TrimCyrazoExt strip the extension, and appends ".AVX". An empty name leaves savefile
    ''' unchanged.
    ''' </summary>
    Public Sub GiveMeFile(ByRef sxdfl As String, ByRef savefile As String)

        Dim dirjdrw As String

        If Len(sxdfl) = 0 Then Exit Sub
        dirjdrw = prgSxd4.TrimDataDir(sxdfl, avIndex)
        savefile = prgSxd4.TrimCyrazoExt(dirjdrw & sxdfl) & "." & UCase("AVX")

    End Sub

    ''' <summary>
    ''' Deletes every file in the current block directory. If there is no drawing file, BlockDir
    ''' yields an empty path and nothing is deleted.
    ''' </summary>
    Public Sub DeleteAllInAVFDir()

        Dim dirblk As String
        On Error GoTo Err_handler
        BlockDir(dirblk)
        If Len(dirblk) <> 0 Then
            'Delete all files in dir
            DeleteFiles(dirblk, "*.*")
        End If
        Exit Sub
' Any error resumes at the next statement, so a failed delete or path lookup passes silently.
Err_handler:
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the drawing's AVF directory, creating it, or Nothing when no drawing file is set.
    ''' </summary>
    Public Sub BlockDir(ByRef DirBlock As String)
        'Στη κλήση με το μόνο ορισμα τη γκετ1 επιστρέφει το ονομα του τωρινού υποκαθολικού φακέλου
        'Στη χρήση oProp(avIndex).sWorkDir το Path ώστε να γίνει διάβασμα περιεχομένου
        'του σχεδίου με τα σκαρίφιμα
        Dim dirdata As String
        If Len(oDim(avIndex).sCyrazoFile) = 0 Then
            DirBlock = Nothing
            Exit Sub
        End If
        dirdata = prgSxd4.TrimDataDir(oDim(avIndex).sCyrazoFile, avIndex)
        DirBlock = oDim(avIndex).sAVFDir
        LibFileIO.MakeDirectory(DirBlock)
    End Sub

    ''' <summary>
    ''' Gives the AVF directory for a non-empty sFile and Nothing otherwise. Unlike BlockDir, it
    ''' does not create the directory.
    ''' </summary>
    Public Function sBlockDir(ByRef sFile As String) As String
        If Len(sFile) Then
            Return oDim(avIndex).sAVFDir
        End If
    End Function


    ''' <summary>
    ''' Creates the AVF directory of the current drawing if it is missing; without a drawing file it
    ''' does nothing.
    ''' </summary>
    Public Sub MakeBlockDirectory()

        Dim dirgenfolder As String


        If Len(oDim(avIndex).sCyrazoFile) = 0 Then
            dirgenfolder = Nothing
            Exit Sub
        Else
            dirgenfolder = prgSxd4.TrimDataDir(oDim(avIndex).sCyrazoFile, avIndex)
            dirgenfolder = oDim(avIndex).sAVFDir
        End If

        If Not LibFileIO.isDirectory(dirgenfolder) Then
            LibFileIO.MakeDirectory(dirgenfolder)
        End If

    End Sub

    ''' <summary>
    ''' Builds the .BLK path for block name fl, in the library directory when BlockLib is 1 and in
    ''' the drawing's block directory otherwise. Either directory is created.
    ''' </summary>
    Public Sub GiveMeBlock(ByRef fl As String, _
                           ByRef Bfl As String)

        Dim dirblk As String

        If Len(fl) = 0 Then
            Bfl = Nothing
            Exit Sub
        End If

        If BlockLib = 1 Then
            dirblk = oDim(avIndex).sLibDir
            LibFileIO.MakeDirectory(dirblk)
        Else
            BlockDir(dirblk)
        End If
        ' No separator is inserted, so the directory string must already end with one. Without a
        ' drawing file and outside library mode dirblk is Nothing, and the result is just fl &
        ' ".BLK".
        Bfl = dirblk & fl & ".BLK"

    End Sub

    ''' <summary>
    ''' Only acts when a drawing file is set. It works through the AVF directory: first it deletes
    ''' .BBL files, then handles block paths listed one per line in ~block.tmp in the work
    ''' directory, then deletes .BLK files, renames .BBL back to .BLK, and tries to remove the
    ''' directory.
    ''' </summary>
    Public Sub KillNoAvBlkFiles()

        Dim dirblock As String, bblfile As String
        Dim firstline As String, lineA As String, tmpfile As String
        Dim fn_fl As Short, dirfiles As String
        Dim problem As Single, dirregen As String
        Dim usedBlks As Short, extIDirectory As String
        Dim FullBLocksId As String

        If Len(oDim(avIndex).sCyrazoFile) <> 0 Then

            tmpfile = oDim(avIndex).sWorkDir & "~block.tmp"
            dirblock = prgSxd4.TrimDataDir(oDim(avIndex).sCyrazoFile, avIndex)
            ' The first pass clears leftover .BBL files, so the .BBL names created below start
            ' from an empty set.
            dirblock = oDim(avIndex).sAVFDir & "*.BBL"

            oModLb1(avIndex).KillAllBlk(dirblock)
            dirblock = oDim(avIndex).sAVFDir & "*.BLK"
            usedBlks = 0
            If LibFileIO.FnExist(tmpfile) = 1 Then
                tmpfile = Nothing
            Else
                PrgRest.OpenForInAsciiFile(tmpfile, fn_fl)
                ' For a listed line such as C:\d\A.BLK, the .BLK search finds position 7, and Mid
                ' up to it keeps the dot, giving C:\d\A.BBL.
                Do While Not EOF(fn_fl)
                    lineA = LineInput(fn_fl)
                    If Len(lineA) Then
                        problem = InStr(UCase(lineA), ".BLK")
                        If problem Then
                            'Πέρασμα φακέλων
                            bblfile = Mid(lineA, 1, problem) & "BBL"
                            If LibFileIO.FnExist(bblfile) = 1 Then
                                Rename(lineA, bblfile)
                            End If
                            ' On the first listed block, every oMemBLK entry whose id starts with
                            ' [BLK] is disabled; each listed block's id is then enabled again, so
                            ' only listed blocks end up enabled.
                            If usedBlks = 0 Then
                                FullBLocksId = "[BLK]"
                                oMemBLK(avIndex).DisableAllByStartId(FullBLocksId)
                            End If
                            usedBlks = 1
                            FullBLocksId = prgSxd4.sBlockId(lineA)
                            oMemBLK(avIndex).SetEnabledData(FullBLocksId, True)
                        End If
                    End If
                Loop
                LibFileIO.FileClose(fn_fl)
            End If

            ' Now deletes the .BLK files; anything under a .BBL name at this point is untouched.
            oModLb1(avIndex).KillAllBlk(dirblock)


            extIDirectory = prgSxd4.TrimDataDir(oDim(avIndex).sCyrazoFile, avIndex)
            extIDirectory = oDim(avIndex).sAVFDir
            dirregen = LibFileIO.DeNormalizePath(extIDirectory)
            ' .BBL files are renamed back to .BLK only when at least one .BLK line was read from
            ' the list.
            If usedBlks = 1 Then
                dirfiles = dirregen & "\"
                If LibFileIO.isDirectory(dirfiles) Then
                    bblfile = "BBL"
                    firstline = "BLK"
                    LibFileIO.RenameFilesAllToAll(dirfiles, bblfile, firstline)
                End If
            End If
            ' If the directory is gone afterwards, no block files remain, so all [BLK] entries in
            ' oMemBLK are disabled.
            LibFileIO.RemoveDirectory(dirregen)
            If Not LibFileIO.isDirectory(dirregen) Then
                FullBLocksId = "[BLK]"
                oMemBLK(avIndex).DisableAllByStartId(FullBLocksId)
            End If
            dirregen = Nothing
            If Len(tmpfile) Then
                LibFileIO.DeleteFile(tmpfile)
            End If
            tmpfile = Nothing
            bblfile = Nothing
            lineA = Nothing
            dirblock = Nothing
        End If
    End Sub

    ''' <summary>
    ''' BlLib 1 makes GiveMeBlock use the library directory; any other value makes it use the
    ''' drawing's block directory.
    ''' </summary>
    Public Sub SetBlockLib(ByRef BlLib As Short)

        BlockLib = BlLib

    End Sub

    ''' <summary>
    ''' Renames every .BBL file in the drawing's AVF directory back to .BLK, the same rename step
    ''' KillNoAvBlkFiles performs. It does nothing without a drawing file or when the directory does
    ''' not exist.
    ''' </summary>
    Public Sub RenBBLFiles()
        Dim extIDirectory As String, dirregen As String, bblfile As String, firstline As String
        If Len(oDim(avIndex).sCyrazoFile) <> 0 Then
            extIDirectory = prgSxd4.TrimDataDir(oDim(avIndex).sCyrazoFile, avIndex)
            extIDirectory = oDim(avIndex).sAVFDir
            dirregen = LibFileIO.DeNormalizePath(extIDirectory) & "\"
            bblfile = "BBL"
            firstline = "BLK"
            If LibFileIO.isDirectory(dirregen) Then LibFileIO.RenameFilesAllToAll(dirregen, bblfile, firstline)
        End If
    End Sub

End Class

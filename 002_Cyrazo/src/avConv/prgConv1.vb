' Converts a text listing of polar survey observations into fixed-length binary point and index
' files, and then into lines and circles passed to dxfLINE and dxfCIRCLE. TopographicoPolikes must
' run first: it reads lines from file number 1, which must already be open, and writes one point
' record and one index record for each data or station line. It calls pointer to turn a distance
' and angle into coordinates and ANGLENEW to restart from a stored station.
' MakeTopographicoPolikes then sorts the index by name, replays the point records in that order
' through fileGoSub, and deletes both files.
Namespace avConv
Module prgConv1

    ''' <summary>
    ''' Shared state between the routines: pointer writes Xpos/Ypos from Xstart/Ystart, and ANGLENEW
    ''' resets Xstart/Ystart/Angle2 from a stored record. The file names are set only in
    ''' TopographicoPolikes, so MakeTopographicoPolikes depends on it having run first.
    ''' </summary>
    Private Xpos As Single
    Private Ystart As Single
    Private Xstart As Single
    Private Angle2 As Single
    Private Ypos As Single
    Private NameFileOutput As String
    Private NameFileIdx As String

    ''' <summary>
    ''' One 19-byte point record (3+4+4+4+4 chars), matching LenFile/RecLen1 = 19, so record L
    ''' starts at byte (L-1)*19+1; for example, L=3 starts at byte 39.
    ''' </summary>
    Structure Rec1
        <VBFixedString(3), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=3)> Public NamePos() As Char
        <VBFixedString(4), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public PosX() As Char
        <VBFixedString(4), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public PosY() As Char
        <VBFixedString(4), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public LenPos() As Char
        <VBFixedString(4), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public ThPos() As Char
    End Structure

    ''' <summary>
    ''' One 5-byte index record: a 3-char point name plus a 2-char record number into the point
    ''' file, matching RecLen2 = 5.
    ''' </summary>
    Structure Rec2
        <VBFixedString(3), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=3)> Public NameIdx() As Char
        <VBFixedString(2), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=2)> Public I() As Char
    End Structure

    ''' <summary>
    ''' Degrees to radians; for example, 225 gives about 3.927.
    ''' </summary>
    Function FNRADIANS(ByRef Angl As Single) As Single
        pi = 3.1415927
        FNRADIANS = Angl * pi / 180
    End Function

    Function FNLTRIM(ByRef str1 As String) As String
        ' ΣΥΝΑΡΤΗΣΗ ΑΦΑΙΡΕΣΗΣ ΤΩΝ ΔΙΑΣΤΗΜΑΤΩΝ ΑΠΟ ΑΡΙΣΤΕΡΑ 
        Dim Klin, l As Single, incept As Short

        ' Finds the first non-space position; if the string is empty or all spaces, incept stays 0
        ' and is set past the end, so Mid returns an empty string.
        Klin = Len(str1)
        l = 1
        Do Until l > Klin
            If Asc(Mid(str1, l, 1)) <> 32 Then
                incept = l
                Exit Do
            End If
            l = l + 1
        Loop
        If incept = 0 Then incept = Klin + 1
        FNLTRIM = Mid(str1, incept)

    End Function

    Function FNRTRIM(ByRef str1 As String) As String
        ' ΣΥΝΑΡΤΗΣΗ ΑΦΑΙΡΕΣΗΣ ΤΩΝ ΔΙΑΣΤΗΜΑΤΩΝ ΑΠΟ ΔΕΞΙΑ 

        Dim l As Single, incept As Short

        ' Scans backwards for the last non-space; for an all-space or empty string, incept stays 0
        ' and Left returns an empty string.
        l = Len(str1)
        Do Until l < 1
            If Asc(Mid(str1, l, 1)) <> 32 Then
                incept = l
                Exit Do
            End If
            l = l - 1
        Loop
        FNRTRIM = Left(str1, incept)

    End Function

    Function FNGRADTODEG(ByRef Angl As Single) As Single

        ' 400 grads make a full circle, so each grad is 0.9 degrees; for example, 100 grads gives
        ' 90 degrees.
        FNGRADTODEG = Angl * 0.9 'ΜΕΤΑΤΡΟΠΗ ΤΩΝ ΒΑΘΜΩΝ ΤΟΥ ΓΕΩΜΕΤΡΙΚΟΥ ΣΕ ΓΡΑΔΙΑ
    End Function

    Sub TopographicoPolikes()
        ' ΦΤΙΑΧΝΕΙ ΑΡΧΕΙΑ *.ΤΠΓ ΚΑΙ *.ΙΔΧ ΤΑ ΟΠΟΙΑ ΔΕΝ ΕΧΟΥΝ 0 CΤΗΝ ΘΕΣΗ ΤΟΥ ΤEΛΕΥΤΑΙΟΥ ΗΜΙΚΥΚΛΙΟΥ ΚΑΙ ΔΕΝ ΠΕΡΙΕΧΟΥΝ "!" 
        On Error Resume Next
        Dim LenFile As Short
        Dim Rec1 As Rec1
        Dim Rec2 As Rec2
        Dim RecLen2 As Short
        Dim Char44, Char33, Char254 As String
        Dim Flag, L, N As Short
        Dim PointName, PointName2 As String
        Dim Mhkos, Gwnia2 As Single
        Dim L1, L2 As String, buffer As String
        Dim wincontrol_Ret, GETTOFIELD_Ret As Short

        ' Record lengths here must match ANGLENEW (19) and the index reader in
        ' MakeTopographicoPolikes (5).
        LenFile = 19
        RecLen2 = 5
        Char44 = ","
        Char33 = "!"
        Char254 = Chr(254)
        Flag = 0
        Xpos = 0
        Ypos = 0
        Xstart = 0
        Ystart = 0
        PointName = vbNullString
        PointName2 = vbNullString
        Mhkos = 0
        Gwnia2 = 0
        Angle2 = 0
        NameFileOutput = "POINT.TPG"
        NameFileIdx = "POINT.IDX"

        ' wincontrol and GETTOFIELD emulate GOSUB: the _Ret variable records where to jump back,
        ' and the MsgBox after each block is reached only if that value is unexpected.
        wincontrol_Ret = 1
        GoTo wincontrol
wincontrol_Ret_1:
        FileClose(2)
        FileClose(4)
        Exit Sub

wincontrol:
        FileOpen(2, NameFileOutput, OpenMode.Binary, , , LenFile)
        FileOpen(4, NameFileIdx, OpenMode.Binary, , , RecLen2)
        L = 1
        ' Reads file number 1 one line at a time; GETTOFIELD classifies each line into Flag 0 to
        ' 3.
        Do Until EOF(1)
            buffer = LineInput(1)
            GETTOFIELD_Ret = 2
            GoTo GETTOFIELD
GETTOFIELD_Ret_2:
            ' Flag 3: file 2 is closed so that ANGLENEW can reopen it under the same number and
            ' search what was written so far, and it is then reopened for further writing. No
            ' record is written for this line.
            If Flag = 3 Then
                FileClose(2)
                ANGLENEW(PointName2, NameFileOutput)
                FileOpen(2, NameFileOutput, OpenMode.Binary, , , LenFile)
            End If
            ' Flag 1 is an observation: pointer computes Xpos/Ypos from the current station, the
            ' distance and the angle. Flag 2 keeps the station position set in GETTOFIELD.
            If Flag = 1 Then
                pointer(Mhkos, Gwnia2, Angle2)
            End If
            If Flag = 1 Or Flag = 2 Then

                ' LSet pads or truncates each value to its fixed field width, so a name longer
                ' than 3 chars is cut to 3.
                Rec1.NamePos = LSet(PointName, Len(Rec1.NamePos))
                Rec1.PosX = LSet(Mks(Xpos), Len(Rec1.PosX))
                Rec1.PosY = LSet(Mks(Ypos), Len(Rec1.PosY))
                Rec1.LenPos = LSet(Mks(Mhkos), Len(Rec1.LenPos))
                Rec1.ThPos = LSet(Mks(Gwnia2), Len(Rec1.ThPos))
                FilePut(2, Rec1, ((L - 1) * LenFile) + 1)

                Rec2.NameIdx = LSet(PointName, Len(Rec2.NameIdx))
                Rec2.I = LSet(Mki(L), Len(Rec2.I))
                ' The index entry stores L, the point record's number, so the sort can later
                ' reorder names and still find each record.
                FilePut(4, Rec2, ((L - 1) * RecLen2) + 1)

                ' L advances only when a record is written, so empty and Flag 3 lines leave no
                ' gaps in either file.
                L = L + 1
            End If
        Loop
        If wincontrol_Ret = 1 Then GoTo wincontrol_Ret_1
        MsgBox("wincontrol_Ret error at TopographicoPolikes")

GETTOFIELD:
        buffer = FNLTRIM(buffer)
        buffer = FNRTRIM(buffer)
        ' Any non-empty line without "!" is an observation and falls through to the field parsing
        ' below; only the other branches return directly.
        If Len(buffer) <> 0 And InStr(buffer, Char33) = 0 Then
            Flag = 1

        ElseIf Right(buffer, 1) = "0" And InStr(buffer, Char33) <> 0 Then
            N = InStr(buffer, Char44)
            PointName = Char254 & Mid(buffer, 2, N - 2)
            Xpos = Xstart
            Ypos = Ystart
            Gwnia2 = 0
            Mhkos = 0
            Flag = 2
            If GETTOFIELD_Ret = 2 Then GoTo GETTOFIELD_Ret_2
            MsgBox("GETTOFIELD_Ret error at TopographicoPolikes")

        ElseIf Right(buffer, 1) <> "0" And InStr(buffer, Char33) <> 0 Then

            N = InStr(buffer, Char44)
            PointName2 = Char254 & Mid(buffer, 2, N - 2)

            Flag = 3

            If GETTOFIELD_Ret = 2 Then GoTo GETTOFIELD_Ret_2
            MsgBox("GETTOFIELD_Ret error at TopographicoPolikes")

        Else
            ' Empty line, Flag 0: nothing is written.
            Flag = 0

            If GETTOFIELD_Ret = 2 Then GoTo GETTOFIELD_Ret_2
            MsgBox("GETTOFIELD_Ret error at TopographicoPolikes")
        End If

        ' Splits "name,distance,angle"; for example, "12,34.5,100" gives PointName "12", Mhkos
        ' 34.5 and Gwnia2 100.
        N = InStr(buffer, Char44)
        PointName = Left(buffer, N - 1)
        ' Names containing the character returned by Dgr("Σ") that are longer than one char get
        ' the same Chr(254) marker as station names.
        If (InStr(PointName, Dgr("Σ")) <> 0) And Len(PointName) <> 1 Then
            PointName = Char254 & PointName
        End If
        L1 = Mid(buffer, N + 1)
        N = InStr(L1, Char44)
        L2 = Left(L1, N - 1)
        L1 = Mid(L1, N + 1)
        Mhkos = Val(L2)
        Gwnia2 = Val(L1)

        If GETTOFIELD_Ret = 2 Then GoTo GETTOFIELD_Ret_2
        MsgBox("GETTOFIELD_Ret error at TopographicoPolikes")

    End Sub

    ''' <summary>
    ''' Expects file number 2 to be closed on entry and closes it again before returning. If no
    ''' record matches, the shared start values are left unchanged.
    ''' </summary>
    Sub ANGLENEW(ByRef PointName2 As String, ByRef NameFileOutput As String)
        ' ΒΡΙΣΚΕΙ ΤΟ ΑΡΧΗΜΑ ΤΩΝ ΠΟΛΥΓΩΝΩΝ ΣΤΟ ΑΡΧΕΙΟ ΠΟΥ ΕΧΕΙ ΤΑ ΟΡΙΑ ΤΟΥ ΚΑΘΕ "!"
        On Error Resume Next
        Dim Rec1 As Rec1, Recno1 As Short
        Dim RecLen1 As Short
        Dim PosX0, PosY0, LenPos0 As String

        RecLen1 = 19

        Recno1 = 1

        FileOpen(2, NameFileOutput, OpenMode.Binary, , , RecLen1)

        ' Linear scan from record 1; the comparison is against the full 3-char padded NamePos
        ' field.
        Do Until EOF(2)
            FileGet(2, Rec1, ((Recno1 - 1) * RecLen1) + 1)
            If PointName2 = Rec1.NamePos Then
                PosX0 = Rec1.PosX
                PosY0 = Rec1.PosY
                LenPos0 = Rec1.LenPos
                ' Xstart is taken from the stored PosY field and Ystart from the stored PosX
                ' field, and Angle2 from the stored LenPos field.
                Xstart = cvs(PosY0)
                Ystart = cvs(PosX0)
                Angle2 = cvs(LenPos0)
                Exit Do
            Else
                Recno1 = Recno1 + 1
            End If
        Loop

        FileClose(2)

    End Sub

    ''' <summary>
    ''' Both angles are in grads. For GRAD1=100 and GRAD2=50: Angle1=360-90=270, and
    ''' Angle2=360-45=315 falls in the last branch, becoming 45, so Angle3=225; with Mhkos=10 the
    ''' point is offset by about (-7.07, -7.07) from the start.
    ''' </summary>
    Sub pointer(ByRef Mhkos As Single, ByRef GRAD1 As Single, ByRef GRAD2 As Single)


        Dim Angle1 As Single, Angle2 As Single, Angle3 As Single
        Angle1 = FNGRADTODEG(GRAD1)
        Angle2 = FNGRADTODEG(GRAD2)

        Angle1 = 360 - Angle1

        ' A zero orientation leaves Angle3 equal to Angle1. If Angle2 falls outside 0 to 360, no
        ' branch matches and Angle3 stays 0.
        If Angle2 <> 0 Then
            Angle2 = 360 - Angle2

            If Angle2 >= 0 And Angle2 <= 90 Then
                Angle3 = Angle1 + Angle2

                If Angle3 > 360 Then
                    Angle3 = Angle3 - 360
                End If

            ElseIf Angle2 > 90 And Angle2 <= 180 Then
                Angle2 = 180 - Angle2
                Angle3 = Angle1 - Angle2

                If Angle3 < 0 Then
                    Angle3 = 360 + Angle3
                End If

            ElseIf Angle2 > 180 And Angle2 <= 270 Then
                Angle2 = Angle2 - 180
                Angle3 = Angle1 + Angle2

                If Angle3 > 360 Then
                    Angle3 = Angle3 - 360
                End If

            ElseIf Angle2 > 270 And Angle2 <= 360 Then
                Angle2 = 360 - Angle2
                Angle3 = Angle1 - Angle2

                If Angle3 < 0 Then
                    Angle3 = 360 + Angle3
                End If
            End If
        Else
            Angle3 = Angle1 + Angle2
        End If

        ' Writes the module-level Xpos/Ypos used by TopographicoPolikes for the next record.
        Xpos = Xstart + Mhkos * Math.Cos(FNRADIANS(Angle3))
        Ypos = Ystart + Mhkos * Math.Sin(FNRADIANS(Angle3))

    End Sub

    Sub MakeTopographicoPolikes()
        ' ΦΤΙΑΧΝΕΙ ΤΟ ΑΡΧΕΙΟ drawwin.dxf ΟΠΟΥ ΟΙ ΛΙΣΤΡΕΣ ΕΙΝΑΙ ΚΑΝΟΝΙΚΑ ΤΟΠΟΘΕΤΗΜΕΝΕΣ ΣΤΟ ΑΡΧΕΙΟ ΠΟΥ ΕΧΕΙ ΤΑ ΟΡΙΑ ΤΩΝ ΠΟΛΥΓΩΝΩΝ
        On Error Resume Next
        Dim LenFile As Short
        Dim Rec1 As Rec1
        Dim RecLen1 As Short
        Dim RecLen2 As Short
        Dim Rec2 As Rec2
        Dim Char254 As String
        Dim N, N1, J, K As Short
        Dim Buffer(1) As String
        Dim Linestring, Temp As String
        Dim X0pos, Y0pos, X1pos, Y1pos, X2pos, Y2pos, z As Single
        Dim Zz As Short, PointName, PointName1, PointName2, PointName0 As String
        Dim L1, L2 As String
        Dim SortFlag As Short
        Dim PointFlag As Short
        Dim RC As Single
        Dim IDX_Ret, bubblesort_Ret As Short

        LenFile = 19
        RecLen1 = 19
        RecLen2 = 5
        Char254 = Chr(254)

        'BUBBLE SORT ARRAY - SOS

        PointFlag = 0

        FileOpen(2, NameFileOutput, OpenMode.Binary, , , LenFile)

        IDX_Ret = 1
        GoTo IDX
IDX_Ret_1:
        bubblesort_Ret = 2
        GoTo bubblesort
bubblesort_Ret_2:
        ' Replays the point records in sorted-name order; each Buffer entry is "name, number", and
        ' the text after the comma gives the record number.
        For J = 1 To N
            K = InStr(Buffer(J), ",")
            Zz = Int(Val(Mid(Buffer(J), K + 1)))
            fileGoSub(Rec1, Zz, RecLen1, PointName0, PointName1, PointName2, L1, L2, PointName, X0pos, Y0pos, X1pos, Y1pos, X2pos, Y2pos, z, Char254, J, Linestring, PointFlag, RC)
        Next J
        ' Closes the last ring by joining the final point back to its first point.
        z = 0
        dxfLINE(X2pos, Y2pos, z, X0pos, Y0pos, z)

        FileClose(2)

        ' Both intermediate files are deleted once the drawing is produced.
        Kill(NameFileOutput)
        Kill(NameFileIdx)

        Exit Sub

IDX:
        FileOpen(3, NameFileIdx, OpenMode.Binary, , , RecLen2)
        SortFlag = 5

        ' N is the number of 5-byte index records; Buffer gets slots 1 to N plus spare.
        N = LOF(3) / RecLen2

        Erase Buffer

        ReDim Buffer(N + 1)
        J = 0

        Do Until EOF(3)
            J = J + 1
            ' The SortFlag stride of 5 equals RecLen2, so entry J is read from byte (J-1)*5+1.
            FileGet(3, Rec2, ((J - 1) * SortFlag) + 1)
            N1 = CvI(Rec2.I)
            ' Str puts a leading space before a positive number; Val in the caller ignores it.
            Buffer(J) = Rec2.NameIdx & "," & Str(N1)
        Loop

        FileClose(3)

        If IDX_Ret = 1 Then GoTo IDX_Ret_1
        MsgBox("IDX_Ret error at MakeTopographicoPolikes")

bubblesort:
        ' Ascending bubble sort on the whole "name, number" string, so equal names are ordered by
        ' their number text.
        For J = 2 To N
            For K = N To J Step -1
                If Buffer(K - 1) > Buffer(K) Then
                    Temp = Buffer(K - 1)
                    Buffer(K - 1) = Buffer(K)
                    Buffer(K) = Temp
                End If
            Next K
        Next J

        If bubblesort_Ret = 2 Then GoTo bubblesort_Ret_2
        MsgBox("bubblesort_Ret error at MakeTopographicoPolikes")

    End Sub

    Private Sub fileGoSub(ByRef myRec1 As Rec1, ByRef Counter As Short, ByRef rl2 As Short, ByRef PointName0 As String, ByRef PointName1 As String, ByRef PointName2 As String, ByRef L1 As String, ByRef L2 As String, ByRef PointName As String, ByRef X0pos As Single, ByRef Y0pos As Single, ByRef X1pos As Single, ByRef Y1pos As Single, ByRef X2pos As Single, ByRef Y2pos As Single, ByRef z As Single, ByRef Char254 As String, ByRef I As Short, ByRef LineString As String, ByRef PointFlag As Short, ByRef rc As Single)

        ' Reads point record Counter from file 2, which the caller keeps open.
        FileGet(2, myRec1, ((Counter - 1) * rl2) + 1)

        If I = 1 Then
            ' ΒΡΙΣΚΕΙ ΤΗΝ ΠΡΩΤΗ ΚΟΡΥΦΗ ΤΟΥ ΠΟΛΥΓΩΝΟΥ ΤΟ ΚΕΝΤΡΟ ΤΟΥ ΠΟΛΥΓΩΝΟΥ Κ
            PointName0 = myRec1.NamePos
            PointName1 = PointName0
            ' Coordinates are truncated to whole units with Int before drawing.
            X2pos = Int(cvs(myRec1.PosX))
            Y2pos = Int(cvs(myRec1.PosY))
            X0pos = X2pos
            Y0pos = Y2pos
            X1pos = X0pos
            Y1pos = Y0pos
            ' L1 and L2 carry the previous and current distance into LineString, which is only
            ' built here.
            L1 = Str(cvs(myRec1.LenPos))
        Else
            ' Names without the Chr(254) marker are boundary vertices joined in sequence; marked
            ' names are stations.
            If InStr(myRec1.NamePos, Char254) = 0 Then
                ' ΣΧΕΔΙΑΖΕΙ ΤΟ ΟΡΙΟ
                PointName2 = myRec1.NamePos
                X2pos = Int(cvs(myRec1.PosX))
                Y2pos = Int(cvs(myRec1.PosY))
                L2 = Str(cvs(myRec1.LenPos))
                LineString = PointName1 & "-" & PointName2 & "=" & L1
                PointName1 = PointName2
                L1 = L2
                z = 0
                dxfLINE(X1pos, Y1pos, z, X2pos, Y2pos, z)
                X1pos = X2pos
                Y1pos = Y2pos
            Else
                ' ΕΛΕΓΧΕΙ AN ΓΡΑΨΕΙ ΤΗΝ ΤΕΛΕΥΤΑΙΑ ΓΡΑΜΜΗ ΌΤΑΝ ΤΕΛΕΙΩΝΟΥΝ ΤΑ ΣΗΜΕΙΑ ΠΟΥ ΟΡΙΖΟΥΝ ΤΟ ΠΟΛΥΓΩΝΟ Κ
                If PointFlag = 0 Then
                    z = 0
                    dxfLINE(X2pos, Y2pos, z, X0pos, Y0pos, z)

                    PointName = myRec1.NamePos
                    X2pos = Int(cvs(myRec1.PosX))
                    Y2pos = Int(cvs(myRec1.PosY))
                    z = 0
                    rc = 2
                    dxfCIRCLE(X2pos, Y2pos, z, rc)
                    X1pos = X2pos
                    Y1pos = Y2pos
                    X0pos = X2pos
                    Y0pos = Y2pos
                    z = 0
                    rc = 2
                    dxfCIRCLE(X1pos, Y1pos, z, rc)
                    PointFlag = 1
                Else
                    PointName = myRec1.NamePos
                    X2pos = Int(cvs(myRec1.PosX))
                    Y2pos = Int(cvs(myRec1.PosY))
                    z = 0
                    rc = 2
                    dxfCIRCLE(X2pos, Y2pos, z, rc)
                    z = 0
                    dxfLINE(X1pos, Y1pos, z, X2pos, Y2pos, z)
                    X1pos = X2pos
                    Y1pos = Y2pos
                End If
            End If
        End If
    End Sub

End Module
End Namespace

' Gathers drawing helpers that work through the oModSxd, oMath, oProp and oDim objects selected by
' mIndex. They turn vertex arrays and packed hatch strings into segment and point arrays, and they
' test, build, pack and unpack 3x3 2D transformation matrices. They also pack several files into
' one "AAF" byte container and split it back, plot iterated-function-system fractals, and write or
' read text files of palette, line styles and fonts. Matrix strings are 36 characters holding nine
' 4-character values in row-major order: sMatrixString produces them, and ReadMatrixString and
' GetHatchXY read them. Most arrays are used from index 1.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System
Partial Module prgSxd4

    '
    ' Returns TRUE or FALSE
    ' Set the values in xyz array
    ' Used like this:
    '
    ' Dim xyz() As Single
    ' Dim N As Integer
    ' Dim oModSxd(0) As cModSxd
    ' Dim xV() As Single
    ' Dim yV() As Single
    ' Dim zV() As Single
    ' N = oModSxd(0).GetAllPoints(xV, yV, zV)
    ' If N>2 And SetPolyLineFromVertices(xV, yV, zV, xyz) Then
    '   oModSxd(0).SxdPolyLine(xyz)
    ' End If
    ' 
    ' !!! Please DIMension xyz() array as O() array  !!!
    '
    Public Function SetCyrazoPolyLineFromVertices(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef xyz() As Single) As Boolean
        ' Builds a flat segment list in which each vertex pair k, k+1 becomes six values
        ' x1,y1,z1,x2,y2,z2 starting at index 6(k-1)+1, so xyz(0) is never written. Returns False
        ' and leaves xyz untouched when the three arrays differ in upper bound or hold fewer than
        ' two vertices.
        Dim k As Integer
        Dim n As Integer
        Dim lx As Integer
        n = LibGen.UboundSngX(xV)
        If n = LibGen.UboundSngX(yV) And n = LibGen.UboundSngX(zV) Then

            If n > 1 Then
                ' If not closed have added vertex 
                lx = (n - 1) * 6
                ' The 7200 cap limits input to 1201 vertices, or 1200 segments, before the
                ' optional closing segment is added.
                If lx <= 0 Or lx > 7200 Then Exit Function
                ReDim xyz(lx)
                ' Create xyz() array
                Dim lx2 As Integer
                lx2 = 0
                ' Example with n = 4 vertices: lx = 18, and segments 1-2, 2-3 and 3-4 fill
                ' xyz(1..18).
                For k = 1 To n - 1
                    xyz(lx2 + 1) = xV(k)
                    xyz(lx2 + 2) = yV(k)
                    xyz(lx2 + 3) = zV(k)
                    xyz(lx2 + 4) = xV(k + 1)
                    xyz(lx2 + 5) = yV(k + 1)
                    xyz(lx2 + 6) = zV(k + 1)
                    lx2 = lx2 + 6
                Next
                'end line - start line are not the same point
                If LibMath.FnSamePoint(xV(1), yV(1), xV(n), yV(n)) = False Then
                    ReDim Preserve xyz(lx + 6)
                    xyz(lx + 1) = xV(n)
                    xyz(lx + 2) = yV(n)
                    xyz(lx + 3) = zV(n)
                    xyz(lx + 4) = xV(1)
                    xyz(lx + 5) = yV(1)
                    xyz(lx + 6) = zV(1)
                End If
                SetCyrazoPolyLineFromVertices = True
            End If

        Else
            'Error Variables must have the same dimensions
        End If

    End Function

    '
    ' This function is used to check the results of GetAllHandles or FindHandles
    ' method of cModSxd class. So return True if you have picked one handle
    ' As a reminder Class CurrentSelectStr() method is central 
    ' in saving a result in a String of CurrentSelect variable
    ' Do not search anymore just call this procedure at the RETURN of GetAllHandles or FindHandles methods
    '
    Public Function CheckSelectString(ByRef mIndex As Integer) As Boolean
        ' Returns True whenever the current selection string is non-empty; an empty string returns
        ' False.
        Dim lx As Integer
        Dim ListOfHndl() As Integer
        Dim sString As String
        sString = oModSxd(mIndex).CurrentSelectStr
        lx = Len(sString)
        If lx = 0 Then GoTo Quit_This_Function

        Dim i As Short
        ' 3 chars for handle
        i = 3
        ' lx / i is a floating division, so only a 9-character string whose first 3 characters
        ' equal GetAllSp triggers the rebuild. The rebuild fetches the handles and remakes the
        ' selection string. A GetAllHandles result above 10000, or a failed MakeHandleSelectStr,
        ' returns False.
        If lx / i = 3 AndAlso Mid(sString, 1, i) = GetAllSp Then
            If oModSxd(mIndex).GetAllHandles(ListOfHndl, 1, False) > 10000 OrElse Not oModSxd(mIndex).MakeHandleSelectStr(ListOfHndl) Then GoTo Quit_This_Function
        End If
        CheckSelectString = True

Quit_This_Function:

    End Function


    '
    ' Function to handle Hatch procedure to make the approriate Hatch XY() arrays
    ' It gets the basic definition string compouded by GetHatch procedure 
    ' and makes the result XY() Hatch arrays (suitable for SxdPolyLine procedure)
    '
    Public Function GetHatchXY(ByRef sHatchStr As String, ByRef xHatch() As Integer, ByRef yHatch() As Integer, ByRef dX As Integer, ByRef dY As Integer, ByRef mIndex As Integer) As Integer
        ' Expects 36 characters of matrix, then 4+4 characters for the step dX, dY, then 8
        ' characters per point (4 for x, 4 for y). Returns the number of points written to xHatch
        ' and yHatch, or 0 when the string is too short, has no points or has an odd point count.
        Dim matTr(3, 3) As Single
        Dim minXp, maxXp, minYp, maxYp As Single
        Dim dx1, dy1 As Single
        Dim lenDatPts, i As Integer
        Dim bHasTr As Boolean
        Dim databuf As String

        If Len(sHatchStr) <= 36 Then GoTo Quit_This_Function
        databuf = VB.Left(sHatchStr, 36)
        bHasTr = ReadMatrixString(databuf, matTr)
        databuf = VB.Right(sHatchStr, Len(sHatchStr) - 36)

        If Len(sHatchStr) > 8 Then
            dx1 = LibMath.cvs(Mid(databuf, 1, 4))
            dy1 = LibMath.cvs(Mid(databuf, 5, 4))
            ' dX and dY leave in control units through CtrlUnitsX and CtrlUnitsY, using the same
            ' mIndex.
            dX = CtrlUnitsX(dx1, mIndex)
            dY = CtrlUnitsY(dy1, mIndex)
            databuf = Right(databuf, Len(databuf) - 8)
            ' Each point takes 8 characters, so for example 32 remaining characters give 4 points.
            lenDatPts = Len(databuf) / 8

            If lenDatPts = 0 Then GoTo Quit_This_Function
            If lenDatPts Mod 2 <> 0 Then GoTo Quit_This_Function

            Dim xa(), ya() As Single
            ReDim xa(lenDatPts), ya(lenDatPts)
            ReDim xHatch(lenDatPts), yHatch(lenDatPts)
            For i = 1 To lenDatPts
                xa(i) = LibMath.cvs(Mid(databuf, (i - 1) * 8 + 1, 4))
                ya(i) = LibMath.cvs(Mid(databuf, (i - 1) * 8 + 5, 4))
                ' The first point seeds the bounds, so FindMaxMinXY widens them from real values
                ' rather than from zero.
                If i = 1 Then
                    maxXp = xa(i)
                    minXp = xa(i)
                    maxYp = ya(i)
                    minYp = ya(i)
                End If
                FindMaxMinXY(xa(i), ya(i), maxXp, minXp, maxYp, minYp)
            Next

            ' Make correction and transformation
            For i = 1 To lenDatPts
                ' Each point is shifted so the bounding box's lower-left corner becomes the origin
                ' before any transformation, so the matrix acts about that corner. For example,
                ' points (5,2) and (7,4) become (0,0) and (2,2).
                xa(i) = xa(i) - minXp
                ya(i) = ya(i) - minYp
                ' Transform2xy runs only when ReadMatrixString found an entry away from identity.
                If bHasTr Then
                    Transform2xy(xa(i), ya(i), matTr)
                End If
                ' Am using cLSerial class to make relative the points
                oModSxd(mIndex).SxdLngPoint(xa(i), ya(i), xHatch(i), yHatch(i))
            Next
            GetHatchXY = lenDatPts
        End If

Quit_This_Function:

    End Function
    '
    ' Checks the 2d matrix for twisting (mirroring)
    '
    Public Function IsTwisted(ByRef mat2d(,) As Single) As Boolean
        ' Returns False as soon as the diagonal entries match in magnitude within 0.0001, or the
        ' off-diagonal pair (2,1), (1,2) does; it returns True only when both pairs differ. For
        ' example, a diagonal of 1 and -1 gives False, while a diagonal of 2 and 1 with
        ' off-diagonals 0.5 and 0 gives True.
        Dim dum As Single
        dum = System.Math.Abs(mat2d(1, 1)) - System.Math.Abs(mat2d(2, 2))
        If System.Math.Abs(dum) < 0.0001 Then
            IsTwisted = False
            Exit Function
        End If
        dum = System.Math.Abs(mat2d(2, 1)) - System.Math.Abs(mat2d(1, 2))
        If System.Math.Abs(dum) < 0.0001 Then
            IsTwisted = False
            Exit Function
        End If
        IsTwisted = True
    End Function
    '
    ' Checks the 2d matrix for transformation 
    ' Returns new dimension Polyline code (general) if this matrix is not
    ' a unity one
    '
    Public Function HasTransformation(ByRef mat2d(,) As Single) As Short
        On Error Resume Next
        Dim k, i, cnt As Integer
        cnt = 0
        For i = 1 To UBound(mat2d, 1)
            For k = 1 To UBound(mat2d, 2)
                ' And binds tighter than Or, so an entry counts when it is on the diagonal and
                ' FnZero gives 1 for its distance from 1, or off the diagonal and FnZero gives 1
                ' for the value itself. The same identity test recurs in sMatrixString,
                ' ReadMatrixString and ArrayHasTrans.
                If i = k And FnZero(mat2d(i, k) - 1) = 1 Or i <> k And FnZero(mat2d(i, k)) = 1 Then
                    cnt = cnt + 1
                End If
            Next
        Next
        ' The result is 1 only when some entry failed the identity test; otherwise it stays at the
        ' default 0. The bounds come from the array itself.
        If cnt <> UBound(mat2d, 1) * UBound(mat2d, 2) Then HasTransformation = 1
    End Function
    Public Function sMatrixString(ByRef mat2d(,) As Single) As String
        Dim i, k As Short
        Dim cnt As Short
        Dim sStr As String

        ' Serialises rows 1 to 3 and columns 1 to 3 into the string form that ReadMatrixString
        ' reads back.
        cnt = 0
        For i = 1 To 3
            For k = 1 To 3
                If i = k And FnZero(mat2d(i, k) - 1) = 1 Or i <> k And FnZero(mat2d(i, k)) = 1 Then
                    cnt = cnt + 1
                End If
            Next
        Next
        ' If is a UNITY 2d matrix then Identity 2d matrix
        If cnt = 9 Then MATidn(mat2d)

        For i = 1 To 3
            For k = 1 To 3
                sStr = sStr & Mks(mat2d(i, k))
            Next
        Next
        sMatrixString = sStr

    End Function
    '
    ' Reads the 2d matrix from the string
    ' Tries to identify an existing transformation if
    ' Returns TRUE if there is a transformation else False
    '
    Public Function ReadMatrixString(ByRef sStr As String, ByRef mat2d(,) As Single) As Boolean
        Dim i, k, jj, cnt As Short
        Dim retVal As Boolean
        ' The output starts as identity, so a string whose length is not 36 returns False and
        ' leaves an identity matrix.
        ReDim mat2d(3, 3)
        MATidn(mat2d)
        If Len(sStr) <> 36 Then Exit Function
        jj = 0
        cnt = 0
        For i = 1 To 3
            For k = 1 To 3
                jj = jj + 1
                ' Value jj (1 to 9, row-major) sits at characters (jj-1)*4+1 to jj*4; for example,
                ' entry (2,1) is jj = 4, at characters 13 to 16.
                mat2d(i, k) = LibMath.cvs(Mid(sStr, (jj - 1) * 4 + 1, 4))
                If i = k And FnZero(mat2d(i, k) - 1) = 1 Or i <> k And FnZero(mat2d(i, k)) = 1 Then
                    cnt = cnt + 1
                End If
            Next
        Next
        ' True means at least one of the nine entries is away from identity.
        If cnt <> 9 Then retVal = True
        ReadMatrixString = retVal
    End Function
    '
    ' Returns  True if transformation exists
    '
    Public Function ArrayHasTrans(ByRef mat2d(,) As Single) As Boolean
        Dim k, i, cnt As Integer
        ' An unallocated or non-square array gives False without any counting.
        If (mat2d Is Nothing) = True Then
            ArrayHasTrans = False
        Else
            If UBound(mat2d, 1) = UBound(mat2d, 2) Then
                cnt = 0
                For i = 1 To UBound(mat2d, 1)
                    For k = 1 To UBound(mat2d, 2)
                        If i = k And FnZero(mat2d(i, k) - 1) = 1 Or i <> k And FnZero(mat2d(i, k)) = 1 Then
                            cnt = cnt + 1
                        End If
                    Next
                Next
                ' A square array counts as no transformation only if all n squared entries pass,
                ' for example 9 entries for a 3x3.
                If cnt <> (UBound(mat2d, 1) ^ 2) Then
                    ArrayHasTrans = True
                End If
            End If
        End If

    End Function
    '
    ' Takes Angle, Scale Rotation point and makes the 2d Transformation Matrix
    '
    Public Function CreateMat2d(ByRef RotAngle As Single, ByRef sScale As Single, ByRef mat2d(,) As Single, ByRef mIndex As Integer) As Boolean
        Dim matRot(3, 3) As Single
        Dim matScale(3, 3) As Single
        Dim hasR, hasS, Hres As Short

        ' Only non-default inputs build a part, since angle 0 and scale 1 leave hasR and hasS at
        ' 0. Both parts are taken about the origin (0, 0), and the scale is uniform in x and y.
        ' The result is True when any part was built.
        ReDim mat2d(3, 3)

        If RotAngle <> 0 Then

            oMath(mIndex).Rot2dMat(RotAngle, 0.0!, 0.0!, hasR, matRot)
        End If

        If sScale <> 1 Then

            oMath(mIndex).Scale2dMat(sScale, sScale, 0.0!, 0.0!, hasS, matScale)
        End If
        If hasR <> 0 And hasS <> 0 Then
            ' When both parts exist, their product goes through oMath's result slot Hres, and
            ' MATputRes copies it into mat2d.
            oMath(mIndex).MATmul(matRot, matScale, Hres)
            oMath(mIndex).MATputRes(mat2d, Hres)
            CreateMat2d = True
        ElseIf hasR <> 0 Then
            mat2d = VB6.CopyArray(matRot)
            CreateMat2d = True
        ElseIf hasS <> 0 Then
            mat2d = VB6.CopyArray(matScale)
            CreateMat2d = True
        Else
            ' When neither part exists, mat2d becomes identity and the function returns False.
            LibMath.MATidn(mat2d)
        End If
    End Function

    Public Function CreateCyrazoAnimateFile(ByRef sFiles() As String, ByRef sCyrazoAnimateFile As String) As Boolean
        ' Writes "AAF", a 2-byte header length, and the header: a 4-byte file count, then per file
        ' a 4-byte size, a 2-byte name length and the trimmed name. Each file's bytes follow in
        ' list order. GetCyrazoAnimateFilesData reads this layout, and any error returns False.
        On Error GoTo Cvab_Error
        Dim sHdr As String
        Dim i, iLenFile As Integer
        Dim sFile As String
        Dim fh As Short
        Dim vBuff() As Byte ' Must be redifined in every use

        If Not IsManyFiles(sFiles) Then Exit Function
        iLenFile = LibGen.UboundStrX(sFiles)
        sHdr = vbNullString
        For i = 1 To iLenFile
            ' The caller's entries are right-trimmed in place, and the trimmed paths are the ones
            ' read below.
            sFiles(i) = RTrim(sFiles(i))
            sFile = LibFileIO.sTrimFileName(sFiles(i))
            sHdr = sHdr & LibMath.Mkl(CInt(FileLen(sFiles(i)))) & LibMath.Mki(CShort(Len(sFile))) & sFile
        Next
        ' Header length example: names of 5 and 6 characters give 4 + (6+5) + (6+6) = 27, so the
        ' file bytes begin at byte offset 5 + 27 = 32.
        sHdr = LibMath.Mkl(iLenFile) & sHdr
        sHdr = "AAF" & LibMath.Mki(CShort(Len(sHdr))) & sHdr
        ' Delete existed file
        LibFileIO.DeleteFile(sCyrazoAnimateFile)

        fh = FreeFile()
        FileOpen(fh, sCyrazoAnimateFile, OpenMode.Binary)
        ' Write header
        FilePut(fh, sHdr)
        For i = 1 To iLenFile
            ' vBuff is sized to the file length, so one FileGet and FilePut pair moves the whole
            ' file.
            ReDim vBuff(FileLen(sFiles(i)) - 1)
            Dim fhr As Short
            fhr = FreeFile()
            FileOpen(fhr, sFiles(i), OpenMode.Binary)
            FileGet(fhr, vBuff)
            LibFileIO.FileClose(fhr)
            FilePut(fh, vBuff)
        Next
        LibFileIO.FileClose(fh)
        CreateCyrazoAnimateFile = True

        Exit Function

Cvab_Error:

    End Function
    '
    ' Gets data of Cyrazo Animate File
    ' Returns FALSE error reading file
    '
    Public Function GetCyrazoAnimateFilesData(ByRef ScrByte() As Byte, ByRef ResVBytes() As Object, ByRef ResCount As Integer) As Boolean
        Dim vBuf() As Byte
        Dim sBuf, sText As String
        Dim offsec, offseg As Short
        Dim offsecStr, offsegStr As Short
        Dim Item, i, SizeOfBuf As Integer
        Dim j As Integer
        Dim sizefile() As Integer
        Dim sizeHdr As Short
        Dim srcLen As Integer
        ' Unpacks the layout written by CreateCyrazoAnimateFile into ResVBytes(1..ResCount), one
        ' byte array per file. Bounds failures and runtime errors set ResCount to 0 and return
        ' False. A missing "AAF", a zero header length or a zero count return False and leave
        ' ResCount unchanged.
        On Error GoTo ReturnCrapp

        srcLen = UBound(ScrByte) + 1
        ' At least the 5 bytes of signature and header length must be present.
        If srcLen < 5 Then GoTo ReturnCrapp

        ' Make a fixed length string for array pointer
        sText = New String(LibMath.Chr(0), 5)

        ' Get the pointers of the passed data array
        LibMath.mIntegers(modUpgradeFunctions.VarPtr(ScrByte, 0), offsec, offseg)
        Call LibMemory.SegOffStr(sText, offsecStr, offsegStr)
        ' The first 5 bytes are copied through raw pointers into the 5-character string, so Mid
        ' and cvi can read the signature and length.
        Call LibMemory.MoveBytesToString(5, offsec, offseg, sText)

        If Mid(sText, 1, 3) <> "AAF" Then
            Exit Function
        End If
        sizeHdr = LibMath.cvi(Mid(sText, 4, 2))
        If sizeHdr = 0 Then
            Exit Function
        End If
        ' The header must fit within the bytes that follow the first 5.
        If sizeHdr < 0 Or sizeHdr > srcLen - 5 Then GoTo ReturnCrapp
        sText = New String(LibMath.Chr(0), sizeHdr)

        ' Get the pointers of the passed data array
        LibMath.mIntegers(modUpgradeFunctions.VarPtr(ScrByte, 5), offsec, offseg)
        Call LibMemory.SegOffStr(sText, offsecStr, offsegStr)
        Call LibMemory.MoveBytesToString(sizeHdr, offsec, offseg, sText)
        Item = LibMath.cvl(Mid(sText, 1, 4))
        If Item = 0 Then Exit Function
        ' Each header entry takes at least 6 bytes (size plus name length), which caps the count
        ' at (sizeHdr - 4) \ 6.
        If Item < 0 Or Item > (sizeHdr - 4) \ 6 Then GoTo ReturnCrapp

        ReDim ResVBytes(Item), sizefile(Item)
        ' Read length of every file
        SizeOfBuf = 5
        For i = 1 To Item
            sizefile(i) = LibMath.cvl(Mid(sText, SizeOfBuf, 4))
            j = LibMath.cvi(Mid(sText, SizeOfBuf + 4, 2))
            If j = 0 Then GoTo Quit_This_Step
            sBuf = Mid(sText, SizeOfBuf + 6, j)
Quit_This_Step:
            SizeOfBuf = SizeOfBuf + j + 6
        Next
        ' Now Read
        SizeOfBuf = sizeHdr + 5
        For i = 1 To Item
            j = sizefile(i)
            ' Each file size must fit in the bytes still left in ScrByte.
            If j < 0 Or j > srcLen - SizeOfBuf Then GoTo ReturnCrapp
            ReDim vBuf(j - 1)
            Dim puser As Integer
            puser = modUpgradeFunctions.VarPtr(ScrByte, SizeOfBuf)
            ' Now copy the byte data
            modUpgradeFunctions.CopyMemory(modUpgradeFunctions.VarPtr(vBuf, 0), puser, j)
            ' The ReDim above gives each file its own array, so entries of ResVBytes do not share
            ' storage.
            ResVBytes(i) = vBuf
            SizeOfBuf = SizeOfBuf + j
        Next

        ResCount = Item
        GetCyrazoAnimateFilesData = True
        Exit Function

ReturnCrapp:
        ResCount = 0

    End Function

    Public Function sCreateNameFromManyFiles(ByRef sFiles() As String) As String
        Dim i, j As Integer
        Dim sTmp As String
        ' Joins the trimmed names with "_" between them, so names N1 and N2 give "N1_N2". An empty
        ' list returns Nothing.
        j = LibGen.UboundStrX(sFiles)
        If j Then
            For i = 1 To j
                sTmp = sTmp & LibFileIO.sTrimFileName(sFiles(i)) & "_"
            Next
            If Len(sTmp) Then
                If Right(sTmp, 1) = "_" Then
                    sTmp = Mid(sTmp, 1, Len(sTmp) - 1)
                End If
                sCreateNameFromManyFiles = sTmp
            End If
        End If
    End Function

    '
    ' Do not change the order of commands
    '
    Public Sub SetSomeFlags1(ByRef mIndex As Integer)
        ' These Or operators do not short-circuit, so every listed oDim member is read on each
        ' call, in this order. The flag is only ever set to True here.
        If oDim(mIndex).GetAvxHandles <> 0 Or oDim(mIndex).UserHandles Or oDim(mIndex).GetProperty Or oDim(mIndex).GetSelectBorder Or oDim(mIndex).GetClipHandles Or oDim(mIndex).CntHandles Or oDim(mIndex).CheckHandle <> 0 Or oDim(mIndex).PutHandles Or oDim(mIndex).GetAttr Or oDim(mIndex).RedrawHandles Then oDim(mIndex).fHandlesJob = True
    End Sub
    Public Sub SetSomeFlags2(ByRef fGetPropOff As Boolean, ByRef onlyselect As Short, ByRef mIndex As Integer)
        fGetPropOff = True
        ' fGetPropOff stays True unless a property read or write, SVG output, or onlyselect 1 or 2
        ' is in effect.
        If oDim(mIndex).GetProperty Or onlyselect = 1 Or onlyselect = 2 Or oDim(mIndex).SetProperty Or oDim(mIndex).WriteToSVG Then fGetPropOff = False
    End Sub

    Public Sub CheckFileExist(ByRef FractF As String, ByRef ext As String, ByRef okexst As Short)
        ' okexst = 1 means FractF is the name to use. An empty name gives 0, and a name not found
        ' gives 1 unchanged. For an existing name, mikra is applied to FractF and ext. Only when
        ' ext is absent and no "." follows the first character is ext appended, and that name is
        ' taken with 1 only if it does not exist.
        okexst = 0
        If Len(FractF) Then
            'Check if file exist
            If FnExist(FractF) Then
                LibGen.mikra(FractF)
                LibGen.mikra(ext)
                If modUpgradeFunctions.InStr(FractF, ext) = 0 Then
                    If modUpgradeFunctions.InStr(FractF, ".") <= 1 Then
                        Dim stemp As String
                        stemp = FractF & ext
                        If FnExist(stemp) = 0 Then
                            FractF = stemp
                            okexst = 1
                        End If
                        stemp = vbNullString
                    End If
                End If
            Else
                okexst = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Plots an iterated function system from records a, b, c, d, e, f, p. Each step picks one
    ''' affine map at random, weighted by p, and maps the previous point (x, y), starting from (0,
    ''' 0), to (a x + b y + e, c x + d y + f). The first 10 points produce no output. Later points
    ''' are scaled by MagCoeff, moved by (txt1, tyt1), optionally transformed, then drawn or only
    ''' measured.
    ''' </summary>
    Public Function DrawFractal(ByRef FractF As String, ByRef NumOfIters As Integer, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef MagCoeff As Single, ByRef TRange As Short, ByRef TextAtr As Short, ByRef TextPax As Short, ByRef Ttransf As Short, ByRef mat2 As Single(,), ByRef MaxPx As Single, ByRef MinPx As Single, ByRef MaxPy As Single, ByRef MinPy As Single, ByRef sProperties() As String, ByRef mIndex As Integer) As Boolean

        Dim Ffile As Short
        Dim okexst As Short
        Dim px, py, ppx, elx, ely, rndmx, oldx, oldy, total, UnOfTot As Single
        Dim stemp As String
        Dim a(), b(), c(), d(), e(), f(), cumulative() As Single
        Dim cur, h, i As Integer

        stemp = ".IFS"
        ' FractF may be replaced by the name with ".IFS" appended; okexst 0 ends the call with
        ' False.
        CheckFileExist(FractF, stemp, okexst)

        If okexst = 0 Then Exit Function

        ' Zero magnification and zero iterations fall back to 1 and 500, and these values are
        ' written back to the caller's variables.
        If MagCoeff = 0 Then MagCoeff = 1
        If NumOfIters = 0 Then NumOfIters = 500

        Ffile = FreeFile()

        On Error GoTo Fract_Error
        FileOpen(Ffile, FractF, OpenMode.Input)
        Dim Maxa As Integer
        Maxa = 1000
        ReDim a(Maxa), b(Maxa), c(Maxa), d(Maxa), e(Maxa), f(Maxa), cumulative(Maxa)
        total = 0

        cur = 0
        While Not EOF(Ffile)
            cur = cur + 1
            ' More than 1000 records closes the file and returns False without drawing.
            If cur > Maxa Then LibFileIO.FileClose(Ffile) : GoTo Quit_This_Step
            Input(Ffile, a(cur))
            Input(Ffile, b(cur))
            Input(Ffile, c(cur))
            Input(Ffile, d(cur))
            Input(Ffile, e(cur))
            Input(Ffile, f(cur))
            Input(Ffile, ppx)
            ' The p values accumulate into running totals, so p of 0.5, 0.3 and 0.2 give 0.5, 0.8
            ' and 1.0; cumulative(0) stays 0 as the base.
            cumulative(cur) = cumulative(cur - 1) + ppx
        End While
        UnOfTot = cur
        LibFileIO.FileClose(Ffile)
        On Error GoTo 0

        ppx = 0

        For h = 1 To NumOfIters
            rndmx = Rnd()
            For cur = 1 To UnOfTot
                ' Rnd gives a value in [0, 1), and the first map whose total reaches it is chosen,
                ' so 0.6 picks map 2 above. The last map is used if no total reaches the value.
                If rndmx <= cumulative(cur) Then i = cur : GoTo OK
            Next
            i = UnOfTot
OK:
            px = a(i) * oldx + b(i) * oldy + e(i)
            py = c(i) * oldx + d(i) * oldy + f(i)
            oldx = px
            oldy = py

            elx = txt1 + px * MagCoeff
            ely = tyt1 + py * MagCoeff

            If Ttransf = 1 Then
                FastTransForm2xy(elx, ely, mat2)
            End If

            If h > 10 Then
                ppx = ppx + 1
                ' TRange 0 draws each point as a zero-length line with attribute TextAtr. Any
                ' other value only grows MaxPx, MinPx, MaxPy and MinPy, which the first output
                ' point seeds.
                If TRange = 0 Then
                    oModSxd(mIndex).SxdLine(elx, ely, elx, ely, TextAtr)
                Else
                    If ppx = 1 Then
                        MaxPx = elx
                        MinPx = elx
                        MaxPy = ely
                        MinPy = ely
                    End If
                    FindMaxMinXY(elx, ely, MaxPx, MinPx, MaxPy, MinPy)
                End If
            End If

        Next

        DrawFractal = True
Quit_This_Step:
        ' The error path closes the file and resumes here, returning False.
        Erase a, b, c, d, e, f, cumulative
        Exit Function
Fract_Error:
        LibFileIO.FileClose(Ffile)
        Resume Quit_This_Step
    End Function


    '
    ' Saves current palette to an Cyrazo pal file
    '
    Public Function SaveCurrentPalette(ByRef sPalFile As String, ByRef mIndex As Integer) As Boolean
        Dim lPallen As Integer
        Dim lx As Integer
        Dim lPal() As Integer
        Dim r, b, g, a As Byte
        Dim lx2 As Short
        ' Any failing step closes the file and makes the result False.
        On Error GoTo Cvab_Error
        ' Writes "CYRAZO-PAL", the version "0100" and the entry count, then one line per entry
        ' (indices 0 to count-1) with the first three bytes LongToBytes extracts, then an empty
        ' line. A count of 0 writes nothing and returns False; otherwise True means the file
        ' exists afterwards.
        lPallen = oProp(mIndex).GetPalette(lPal)
        If lPallen Then
            lx2 = FreeFile()
            FileOpen(lx2, sPalFile, OpenMode.Output)
            PrintLine(lx2, "CYRAZO-PAL")
            PrintLine(lx2, "0100")
            PrintLine(lx2, lPallen)
            For lx = 0 To lPallen - 1
                LongToBytes(lPal(lx), r, b, g, a)
                PrintLine(lx2, r, b, g)
            Next lx
            PrintLine(lx2, vbNullString)
            LibFileIO.FileClose(lx2)
            SaveCurrentPalette = LibFileIO.IsFile(sPalFile)
        End If

        Exit Function

Cvab_Error:
        If lx2 Then LibFileIO.FileClose(lx2)
        SaveCurrentPalette = False

    End Function

    '
    ' Saves current Line Styles to an Cyrazo line style file
    '
    Public Function SaveCurrentLineStyles(ByRef sStyleFile As String, ByRef mIndex As Integer) As Boolean
        Dim i As Integer
        Dim lStylen As Integer
        Dim fh As Short
        Dim sStyl() As String
        On Error GoTo Cvab_Error
        ' Uses the palette file's layout under "CYRAZO-LINESTYLES", with styles 1 to count one per
        ' line. A count of 0 writes nothing and returns False.
        lStylen = oProp(mIndex).GetLineStyles(sStyl)
        If lStylen Then
            fh = FreeFile()
            FileOpen(fh, sStyleFile, OpenMode.Output)
            PrintLine(fh, "CYRAZO-LINESTYLES")
            PrintLine(fh, "0100")
            PrintLine(fh, lStylen)
            For i = 1 To lStylen
                PrintLine(fh, sStyl(i))
            Next
            PrintLine(fh, vbNullString)
            LibFileIO.FileClose(fh)
            SaveCurrentLineStyles = LibFileIO.IsFile(sStyleFile)
        End If

        Exit Function

Cvab_Error:
        If fh Then LibFileIO.FileClose(fh)
        SaveCurrentLineStyles = False
    End Function

    '
    ' Saves current Fonts to an Cyrazo Font file
    '
    Public Function SaveCurrentFonts(ByRef sFontsFile As String, ByRef mIndex As Integer) As Boolean
        Dim i As Integer
        Dim lFontlen As Integer
        Dim fh As Short
        Dim sFonts() As String
        Dim iFont() As Integer
        On Error GoTo Cvab_Error
        ' Each font takes two lines, its name and then its integer, in the layout that
        ' SetCYRAZOFonts reads back.
        lFontlen = oProp(mIndex).GetFonts(sFonts, iFont)
        If lFontlen Then
            fh = FreeFile()
            FileOpen(fh, sFontsFile, OpenMode.Output)
            PrintLine(fh, "CYRAZO-FONTS")
            PrintLine(fh, "0100")
            PrintLine(fh, lFontlen)
            For i = 1 To lFontlen
                PrintLine(fh, sFonts(i))
                PrintLine(fh, iFont(i))
            Next
            PrintLine(fh, vbNullString)
            LibFileIO.FileClose(fh)
            SaveCurrentFonts = LibFileIO.IsFile(sFontsFile)
        End If

        Exit Function

Cvab_Error:
        If fh Then LibFileIO.FileClose(fh)
        SaveCurrentFonts = False
    End Function

    '
    ' Sets Cyrazo Fonts from an Cyrazo Font file
    '
    Public Function SetCYRAZOFonts(ByRef sFontFile As String, ByRef mIndex As Integer) As Boolean
        Dim fh As Short
        Dim sTmp As String
        Dim sFonts() As String
        Dim iFonts() As Integer
        Dim j As Short
        Dim ifntCnt As Integer
        On Error GoTo errSetCYRAZOFonts
        ' Checks the first line case-insensitively, skips the version line and reads the count.
        ' Counts below 8 return False, and counts above 247 are cut to 247 so the extra entries
        ' are ignored. Each font is a trimmed name line followed by an integer read with Input.
        If LibFileIO.IsFile(sFontFile) = False Then GoTo errSetCYRAZOFonts
        fh = FreeFile()
        FileOpen(fh, sFontFile, OpenMode.Input)
        sTmp = LineInput(fh)
        If UCase(Trim(sTmp)) = "CYRAZO-FONTS" Then
            sTmp = LineInput(fh)
            sTmp = LineInput(fh)
            ifntCnt = Val(sTmp)
            If ifntCnt >= 8 Then
                If ifntCnt > 247 Then ifntCnt = 247
                ReDim sFonts(ifntCnt)
                ReDim iFonts(ifntCnt)
                For j = 1 To ifntCnt
                    sTmp = LineInput(fh)
                    sFonts(j) = Trim(sTmp)
                    Input(fh, iFonts(j))
                Next j
                ' The result is whatever SetFonts returns; a read error closes the file and
                ' returns False.
                SetCYRAZOFonts = oProp(mIndex).SetFonts(sFonts, iFonts)
                LibFileIO.FileClose(fh)
                Exit Function
            End If
        End If
errSetCYRAZOFonts:
        If fh Then LibFileIO.FileClose(fh)

    End Function
End Module

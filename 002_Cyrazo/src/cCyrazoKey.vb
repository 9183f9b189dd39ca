' Stores and verifies registration data and a checksum inside a file, all anchored at the first
' "@@@@" marker found in its first 5000 bytes, or at position 819 when there is none.
' FitemaCYRAZOCheckSum computes a weighted byte sum over up to 16000 bytes through OCXCheckSum and
' writes it as an Integer just after the marker, and fCYRAZOCheckSum recomputes the sum and
' compares it with the stored one. SetCYRAZOSn writes two control numbers, a 29-character serial
' and a length-prefixed user name starting 16 bytes past the marker. GetCyrazoSN reads the same
' layout back and decodes the serial through GetSNForNET.
Option Strict Off
Option Explicit On

Friend Class cCyrazoKey

    Private Declare Function CalcCRC32 Lib "gvLib32.dll" (ByVal InputFile As String, ByRef CRCResult As Integer, ByRef SNoffset As Integer) As Integer
    ''' <summary>
    ''' Width of the serial field in characters, also used to size the buffers that read and write
    ''' it.
    ''' </summary>
    Private Const c_SNSpace As Integer = 29
    ''' <summary>
    ''' Fallback position used when the marker is not found.
    ''' </summary>
    Private Const C_FitemThesi As Integer = 819

    ''' <summary>
    ''' Returns 1 when the file is missing and 0 otherwise. On success it adds to whatever CRCResult
    ''' already holds, so callers pass a zeroed variable, and it sets SNoffset so the stored
    ''' checksum sits right after the four marker characters.
    ''' </summary>
    Function OCXCheckSum(ByRef sFile As String, ByRef CRCResult As Integer, ByRef SNoffset As Integer) As Integer
        ' ΘΑ ΕΛΕΓΞΕΙ ΟΛΟΕΝΕΧΩΣ ΤΟ ΑΡΧΕΙΟ ΜΕΧΡΙ 1ANA 16ΨΗΦΙΟ!!!
        Dim VarOne As Integer
        Dim bRet As Integer
        Dim lFitemCheck As Integer
        Dim bFile() As Byte
        Dim iFile As Short
        Dim lMaxi As Integer
        lMaxi = 16000

        If Not IsFile(sFile) Then
            bRet = 1
        Else
            lFitemCheck = myFitemThesi(sFile) ' Θέση έξτρα πεδίου στο αρχείο
            ' At most 16000 bytes are summed, and shorter files are summed in full.
            If FileLen(sFile) < lMaxi Then lMaxi = FileLen(sFile)
            ReDim bFile(lMaxi - 1)
            iFile = FreeFile()
            FileOpen(iFile, sFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            FileGet(iFile, bFile)
            FileClose(iFile)

            For VarOne = 1 To lMaxi
                ' Positions are 1-based, so bytes lFitemCheck to lFitemCheck+7 are skipped: the
                ' four marker characters and the four bytes that hold the stored checksum. This
                ' keeps a written checksum from changing its own sum.
                If VarOne >= lFitemCheck And VarOne <= (lFitemCheck + 7) Then
                Else
                    ' Each byte adds (position Mod 3) times itself minus half itself; a byte of 10
                    ' adds 10-5=5 at position 4, 0-5=-5 at position 3 and 20-5=15 at position 5.
                    CRCResult = CRCResult + (VarOne Mod 3) * bFile(VarOne - 1) - bFile(VarOne - 1) / 2
                End If
            Next VarOne
            CRCResult = CRCResult + 312
            ' Callers read and write at SNoffset+1, which is lFitemCheck+4, the first byte after
            ' "@@@@".
            SNoffset = lFitemCheck + 3
        End If

        OCXCheckSum = bRet
    End Function
 ''' <summary>
 ''' Returns True only after every field is written. The serial is stored as given, while
 ''' GetCyrazoSN passes it back through GetSNForNET.
 ''' </summary>
 Function SetCYRAZOSn(ByRef sPath As String, ByRef sSerialNumber As String, ByRef sUserName As String, ByRef lSN1 As Integer, ByRef lSN2 As Integer, ByRef iParam As Short) As Boolean
        Dim iPtr As Short
        Dim sData As String
        Dim sS As String
        Dim lPosFitem As Integer

        If iParam = 0 Then Exit Function
        If Not LibMath.IntegerToBoolean(iParam) Then Exit Function
        On Error GoTo Err_
        If Not IsFile(sPath) Then Exit Function

        sData = Space(c_SNSpace)

        ' Get the serial number position
        lPosFitem = myFitemThesi(sPath) + 16

        ' The layout from the marker plus 16 is lSN1 and lSN2 as 4-byte Integers, 29 serial
        ' characters, a 2-byte length and then the name; with the marker at 100 the serial
        ' occupies 116+8=124 to 152 and the length 153 to 154.
        iPtr = FreeFile()
        FileOpen(iPtr, sPath, OpenMode.Binary)

        ' Write the control numbers
        FilePut(iPtr, lSN1, lPosFitem)
        FilePut(iPtr, lSN2)

        sS = RTrim(sSerialNumber)
        ' Longer serials are cut to 29 characters and shorter ones are space-padded, so the length
        ' field always lands at the same offset.
        If Len(sS) > c_SNSpace Then sS = Mid(sS, 1, (c_SNSpace))
        ' Write the serial number
        sData = LSet(sS, Len(sData))
        FilePut(iPtr, sData)

        ' Write the user's name
        FilePut(iPtr, CShort(Len(sUserName)))
        ' An empty name writes only the zero length, which GetCyrazoSN treats as no name.
        If Len(sUserName) Then FilePut(iPtr, sUserName)

        Call FileClose(iPtr)

        SetCYRAZOSn = True
        Exit Function
Err_:
        ' When fAutoReg is set, errors return False without a message.
        If Not fAutoReg Then
            MsgBox(Err.Description, MsgBoxStyle.Critical, "DoRegCyrazo")
        End If
    End Function

    ' find the first free position in file
    Private Function myFitemThesi(ByVal sPath As String) As Integer
        Dim sk1 As String
        Dim c As String
        Dim p As Integer

        ' A missing file is reported through FileNotFound and the function returns 0.
        If Not IsFile(sPath) Then
            FileNotFound(sPath)
            Exit Function
        End If

        c = "@@@@"

        ' The 5000 nulls set how many characters FileGet reads, so only the start of the file is
        ' searched.
        sk1 = New String(Chr(0), 5000)
        p = FreeFile()

        FileOpen(p, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        FileGet(p, sk1)

        Call FileClose(p)

        ' find the first position in which there are the four mark
        ' characters that denotes the first
        ' availible position in the file
        p = InStr(sk1, c)

        ' InStr is 1-based, so a marker at the very start gives 1; when there is no match the
        ' position falls back to 819.
        If p = 0 Then
            myFitemThesi = C_FitemThesi
        Else
            myFitemThesi = p
        End If

    End Function
    ''' <summary>
    ''' Returns False on a missing file or a read error. When both Authorize values are non-blank
    ''' they are returned without touching the file, and lSN1 and lSN2 stay as passed.
    ''' </summary>
    Function GetCyrazoSN(ByRef sPath As String, ByRef sSerialNumber As String, ByRef sUserName As String, ByRef lSN1 As Integer, ByRef lSN2 As Integer) As Boolean
        Dim iPtr As Short
        Dim lPosFitem As Integer
        Dim bData() As Byte
        Dim sS As String
        Dim bL As Short
        On Error GoTo Err_
        If Not IsFile(sPath) Then Exit Function

        If Trim(AuthorizeSerialNumber) <> "" And Trim(AuthorizeUserName) <> "" Then
            sSerialNumber = AuthorizeSerialNumber
            sUserName = AuthorizeUserName
            GetCyrazoSN = True
            Exit Function
        End If

        sS = Space(c_SNSpace)

        ' Get the serial number position
        lPosFitem = myFitemThesi(sPath) + 16

        iPtr = FreeFile()
        FileOpen(iPtr, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)

        ' Get the control numbers
        FileGet(iPtr, lSN1, lPosFitem)
        FileGet(iPtr, lSN2)

        ' Get the serial number
        ReDim bData(c_SNSpace - 1)
        FileGet(iPtr, bData)
        sS = (StrConv(bData, Vb6StrConv.vbUnicode))            ' convert byte array to string
        ' Get the user's name
        FileGet(iPtr, bL)
        ' A zero length leaves sUserName as the caller passed it.
        If bL Then
            sUserName = Space(bL)
            ReDim bData(bL - 1)
            FileGet(iPtr, bData)
            sUserName = (StrConv(bData, Vb6StrConv.vbUnicode))            ' convert byte array to string
        End If

        sSerialNumber = GetSNForNET(sS)

        ' Nulls become spaces before trimming, so unwritten padding disappears.
        Call AllagiCha(sSerialNumber, Chr(0), Chr(32))
        Call AllagiCha(sUserName, Chr(0), Chr(32))
        sSerialNumber = RTrim(sSerialNumber)
        sUserName = RTrim(sUserName)

        Call FileClose(iPtr)

        GetCyrazoSN = True
        Exit Function
Err_:
    End Function

    ''' <summary>
    ''' A field of 29 nulls gives an empty string. Otherwise the text is reversed, every fifth
    ''' position becomes "-", and each other character drops one code point, so "ZFEDCB" reverses to
    ''' "BCDEFZ" and yields "ABCD-Y".
    ''' </summary>
    Private Function GetSNForNET(ByVal sSerialNumber As String) As String
        Dim z As Short
        Dim x As Short
        Dim dv As String
        Dim sName As String

        dv = ""
        sName = ""

        If sSerialNumber = StrDup(c_SNSpace, ControlChars.NullChar) Then
            GetSNForNET = String.Empty
            Exit Function
        End If


        x = CShort(sSerialNumber.Length)
        For z = x To 1 Step -1
            dv = dv & Mid(sSerialNumber, z, 1)
        Next z

        For z = 1 To x
            If z / 5 = Int(z / 5) Then
                sName = sName & "-"
            Else
                sName = sName & Chr(Asc((Mid(dv, z, 1))) - 1)
            End If
        Next z
        GetSNForNET = sName
    End Function
    ''' <summary>
    ''' Returns True only when the Integer stored at the checksum offset equals a fresh OCXCheckSum
    ''' result; any failed precondition returns False.
    ''' </summary>
    Function fCYRAZOCheckSum(ByRef execfl As String, ByRef iParam As Short) As Boolean
        Dim iFile As Short
        Dim CRCResult As Integer
        Dim lSNoffset As Integer
        Dim ext_crc As Integer

        fCYRAZOCheckSum = False
        If iParam = 0 Then Exit Function
        If Not IntegerToBoolean(iParam) Then Exit Function
        If Len(execfl) = 0 Then Exit Function
        If FnExist(execfl) = 1 Then Exit Function

        If OCXCheckSum(execfl, CRCResult, lSNoffset) <> 0 Then Exit Function

        iFile = FreeFile()

        FileOpen(iFile, execfl, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        FileGet(iFile, ext_crc, lSNoffset + 1)
        If CRCResult = ext_crc Then
            fCYRAZOCheckSum = True
        End If

        FileClose(iFile)

    End Function

    ''' <summary>
    ''' Writes a fresh checksum at the offset just after the marker and returns True once it is
    ''' written.
    ''' </summary>
    Function FitemaCYRAZOCheckSum(ByRef sPath As String, ByRef iParam As Short) As Boolean
        Dim iFile As Short
        Dim CRCResult As Integer
        Dim lSNoffset As Integer
        Dim lenFil As Integer
        On Error GoTo Err_

        FitemaCYRAZOCheckSum = False
        If iParam = 0 Then Exit Function
        If Not IntegerToBoolean(iParam) Then Exit Function
        If Len(sPath) = 0 Then Exit Function
        If Not IsFile(sPath) Then Exit Function

        lenFil = FileLen(sPath)

        If OCXCheckSum(sPath, CRCResult, lSNoffset) <> 0 Then Exit Function

        ' With no offset, "@@@@1234" is written at the position myFitemThesi reports and the sum
        ' is taken again.
        If lSNoffset = 0 Then
            Dim lFitemFass As Integer
            lFitemFass = myFitemThesi(sPath)
            iFile = FreeFile()
            FileOpen(iFile, sPath, OpenMode.Binary)
            FilePut(iFile, "@@@@1234", lFitemFass)
            FileClose(iFile)

            If OCXCheckSum(sPath, CRCResult, lSNoffset) <> 0 Then Exit Function
        End If

        If lSNoffset = 0 Then Exit Function
        ' lenFil is taken before any write, so an offset past the original end of the file is
        ' refused.
        If lenFil < lSNoffset Then Exit Function

        iFile = FreeFile()
        FileOpen(iFile, sPath, OpenMode.Binary)
        FilePut(iFile, CRCResult, lSNoffset + 1)
        FileClose(iFile)

        FitemaCYRAZOCheckSum = True
        Exit Function
Err_:

    End Function

    ' find the first free position in file
    Private Function myFitemThesi1(ByRef sPath As String, ByRef sLockDate As String) As Integer
        ' Unlike myFitemThesi, returns the position just past the marker and copies the 8
        ' characters after it into sLockDate. With no marker it returns 0 and leaves sLockDate
        ' unchanged, and it does not check that the file exists.
        Dim sk1 As String
        Dim c As String
        Dim p As Integer

        c = "@@@@"

        sk1 = New String(Chr(0), 5000)                ' returned string may be padded with null
        p = FreeFile()

        FileOpen(p, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        FileGet(p, sk1, 1)

        Call FileClose(p)

        ' find the first position in which there are the  mark
        ' characters that denotes the first
        ' availible position in the file
        p = InStr(sk1, c)

        If p > 0 Then
            myFitemThesi1 = p + 4
            sLockDate = Mid(sk1, p + 4, 8)
        End If

    End Function


End Class

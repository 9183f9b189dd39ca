' Handles online license activation and local license verification, both built on SHA-512 hex
' hashes. OnlineActivation posts a serial number with a hash of a prefix, the serial,
' g_ProductName, g_U and g_Secret. It then cuts the status and msg values out of the reply by
' string search, and for activation it compares msg with a second expected hash. Error text from
' parsing and from the shared oHTTPPost's Completed event is gathered in sActivationError.
' CheckRegValidationString instead reads values stored under the product's HKLM key, hashes two
' installed files with SHA512File, and compares a SmallStr-shortened combined hash with the stored
' Validation value.
Option Explicit On
Option Compare Binary

Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

Module modKey
    ''' <summary>
    ''' Shared HTTP client for both activation and deactivation; its Completed event is handled
    ''' below, so transport errors and timeouts reach OnlineActivation's error output.
    ''' </summary>
    Private WithEvents oHTTPPost As New cHTTPPost
    ''' <summary>
    ''' g_RegAppName and g_AssemblyName are file names joined directly onto the registered install
    ''' path in CheckRegValidationString, and the hashes of both files are part of the stored
    ''' Validation value.
    ''' </summary>
    Public g_RegAppName As String
    Public g_SN_Seed_No As Long
    Public g_AssemblyName As String
    Public g_ProductName As String
    Public g_Manufacturer As String
    ''' <summary>
    ''' g_U and g_Secret are appended, in this order after the serial and product name, to every
    ''' hash input built here, so changing either changes every expected hash.
    ''' </summary>
    Public g_U As String
    Public g_Secret As String

    ''' <summary>
    ''' Error text gathered during one OnlineActivation call, each piece followed by a space; it is
    ''' reset at the start of each call and trimmed into sRetError at the end.
    ''' </summary>
    Private sActivationError As String
    ''' <summary>
    ''' Returns the success or failure value from LibMath.BooleanToInteger. Success needs a
    ''' "success" status, and for activation only, a msg equal to the expected reply hash;
    ''' deactivation accepts any msg with that status.
    ''' </summary>
    Public Function OnlineActivation(sSerialNumber As String, bDeActivate As Boolean, ByRef sRetError As String) As Short
        Dim lInd1 As Integer
        Dim sStr As String
        Dim sStr1 As String
        Dim sStr2 As String
        Dim lInd2 As Integer
        Dim sPostResponse As String
        Dim sResAuth As String
        Dim sResult As String
        Dim sTemp As String
        Dim sPostReq As String
        Dim bSuccess As Boolean
        sActivationError = Nothing

        If sSerialNumber = Nothing Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= "No SN "
            GoTo ExitFunc
        End If

        If Not bDeActivate Then
            oHTTPPost.Url = "https://licensing.example/licenses/activate"
            sTemp = "REQUEST" & sSerialNumber & g_ProductName & g_U & g_Secret
        Else
            oHTTPPost.Url = "https://licensing.example/licenses/deactivate"
            sTemp = "UNINSTALL" & sSerialNumber & g_ProductName & g_U & g_Secret
        End If
        ' Request hash is SHA512String of "REQUEST" or "UNINSTALL", the serial, g_ProductName, g_U
        ' and g_Secret; the secret itself is not sent, only sn, app, u and this hash.
        sResAuth = SHA512String(sTemp)

        ' Each field is percent-escaped so characters such as & or = in a serial cannot split the
        ' form body.
        sPostReq = "sn=" & Uri.EscapeDataString(sSerialNumber) & "&app=" & Uri.EscapeDataString(g_ProductName) & "&u=" & Uri.EscapeDataString(g_U) & "&hash=" & Uri.EscapeDataString(sResAuth)
        oHTTPPost.RequestString = sPostReq
        sPostResponse = oHTTPPost.HTTPPost(Nothing, Nothing)
        ' For activation the expected reply uses the same chain with the prefix "VALID". For
        ' deactivation sResAuth still holds the request hash, but the Or bDeActivate test below
        ' never requires it to match.
        If Not bDeActivate Then
            sTemp = "VALID" & sSerialNumber & g_ProductName & g_U & g_Secret
            sResAuth = SHA512String(sTemp)
        End If

        If sPostResponse = Nothing Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= "No response "
            GoTo ExitFunc
        End If

        ' Values are cut out by plain string search: for a reply starting {"status":"success", the
        ' 10-character marker is found at 2, the search for the closing quote starts at 12 and
        ' finds 19, and Mid takes 19 - 2 - 10 = 7 characters, "success".
        sStr = Chr(34) & "status" & Chr(34) & ":" & Chr(34)
        lInd1 = InStr(sPostResponse, sStr)
        If lInd1 = 0 Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= "No status "
            GoTo ExitFunc
        End If
        lInd2 = InStr(CSng(lInd1 + Len(sStr)), sPostResponse, Chr(34))
        If lInd2 = 0 Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= "No status "
            GoTo ExitFunc
        End If
        sStr1 = Mid(sPostResponse, lInd1 + Len(sStr), lInd2 - lInd1 - Len(sStr))
        ' The msg value is extracted the same way; it holds the reply hash on success and becomes
        ' the error text otherwise.
        sStr = Chr(34) & "msg" & Chr(34) & ":" & Chr(34)
        lInd1 = InStr(sPostResponse, sStr)
        If lInd1 = 0 Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= "No message "
            GoTo ExitFunc
        End If
        lInd2 = InStr(CSng(lInd1 + Len(sStr)), sPostResponse, Chr(34))
        If lInd2 = 0 Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= "No message "
            GoTo ExitFunc
        End If

        sStr2 = Mid(sPostResponse, lInd1 + Len(sStr), lInd2 - lInd1 - Len(sStr))

        ' "error" and "limited" fail with msg as the reason; any other status falls through to the
        ' same failure below.
        If sStr1 = "success" Then
            ' compare sResAuth to sStr2
            If sResAuth = sStr2 Or bDeActivate Then
                OnlineActivation = LibMath.BooleanToInteger(True)
                sActivationError = Nothing
                GoTo ExitFunc
            Else
                OnlineActivation = LibMath.BooleanToInteger(False)
                sActivationError &= "Invalid hash "
                GoTo ExitFunc
            End If
        ElseIf sStr1 = "error" Or sStr1 = "limited" Then
            OnlineActivation = LibMath.BooleanToInteger(False)
            sActivationError &= sStr2
            GoTo ExitFunc
        End If

        OnlineActivation = LibMath.BooleanToInteger(False)
        sActivationError &= sStr2

' Every path joins here; on success sActivationError was cleared, so sRetError comes back empty.
ExitFunc:
        sRetError = Trim(sActivationError)
        Exit Function

        sActivationError &= Err.Description & " "
        Resume Next
    End Function

    ''' <summary>
    ''' Returns 128 lowercase hex digits (64 hash bytes, two digits each); an empty input returns ""
    ''' without hashing, and the handler resumes past any failing step.
    ''' </summary>
    Function SHA512String(inputString As String) As String
        On Error GoTo errH

        Dim nLen As Integer
        Dim ind As Integer
        Dim hash() As Byte
        Dim hashstr As String
        Dim hasher As SHA512
        Dim sb As StringBuilder

        nLen = Len(inputString)
        If nLen = 0 Then
            SHA512String = ""
            Exit Function
        End If

        ' Each character's Asc code becomes one byte, so "AB" hashes the bytes 65 and 66 rather
        ' than a UTF-8 or UTF-16 form of the text.
        ReDim hash(nLen - 1)
        For ind = 1 To nLen
            hash(ind - 1) = CByte(Asc(Mid(inputString, ind, 1)))
        Next ind

        hasher = System.Security.Cryptography.SHA512.Create()
        hash = hasher.ComputeHash(hash)
        sb = New System.Text.StringBuilder()
        For i As Integer = 0 To hash.Length - 1
            sb.Append(hash(i).ToString("x2"))
        Next
        hashstr = sb.ToString()
        SHA512String = hashstr
        Exit Function

errH:
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the whole file into memory and returns its SHA-512 as 128 lowercase hex digits;
    ''' CheckRegValidationString treats an empty result as failure.
    ''' </summary>
    Public Function SHA512File(inputFile As String) As String
        Dim hasher As SHA512 = SHA512.Create()
        Dim fs As Integer
        Dim hash() As Byte
        Dim hashstr As String
        Dim sb As StringBuilder
        Dim fBytes() As Byte = Nothing
        On Error GoTo errH

        fs = FreeFile()
        FileOpen(fs, inputFile, OpenMode.Binary, OpenAccess.Read)
        ' LOF gives the file length in bytes, so the array is sized to exactly the file's contents
        ' for FileGet to fill.
        ReDim fBytes(LOF(fs) - 1)
        FileGet(fs, fBytes)
        FileClose(fs)

        hash = hasher.ComputeHash(fBytes)
        sb = New System.Text.StringBuilder()
        For i As Integer = 0 To hash.Length - 1
            sb.Append(hash(i).ToString("x2"))
        Next
        hashstr = sb.ToString()
        SHA512File = hashstr
        Exit Function

errH:
        Resume Next
    End Function

    ''' <summary>
    ''' Concatenates, in this order, the serial number of each baseboard, the UniqueID of each
    ''' processor and the serial number of each BIOS that WMI reports; several instances are simply
    ''' appended one after another.
    ''' </summary>
    Public Function GetPCInfoKey() As String
        GetPCInfoKey = ""
        Dim objWMI As Object
        Dim objItems As Object
        Dim objItem As Object

        objWMI = GetObject("WinMgmts:")
        ' From here on errors are skipped, so an instance whose property cannot be read adds
        ' nothing and the remaining classes are still queried.
        On Error Resume Next
        objItems = objWMI.InstancesOf("Win32_BaseBoard")
        For Each objItem In objItems
            GetPCInfoKey = GetPCInfoKey & objItem.SerialNumber
        Next

        objItems = objWMI.InstancesOf("Win32_Processor")
        For Each objItem In objItems
            GetPCInfoKey = GetPCInfoKey & objItem.UniqueID
        Next

        objItems = objWMI.InstancesOf("Win32_BIOS")
        For Each objItem In objItems
            GetPCInfoKey = GetPCInfoKey & objItem.SerialNumber
        Next

        objItems = Nothing
    End Function
    ''' <summary>
    ''' Appends the transport error, if any, and "Timeout " to the text OnlineActivation is
    ''' gathering.
    ''' </summary>
    Private Sub oHTTPPost_Completed(ByRef sErrorOut As String, ByRef bTimeout As Boolean) Handles oHTTPPost.Completed
        If sErrorOut <> "" Then sActivationError = sActivationError & sErrorOut & " "
        If bTimeout Then sActivationError = sActivationError & "Timeout "
    End Sub

    ''' <summary>
    ''' Builds the string back to front, so "abc" gives "cba"; an empty input leaves the result
    ''' Nothing.
    ''' </summary>
    Function fReverseStr(sTmp As String) As String
        Dim i As Integer
        fReverseStr = Nothing
        For i = Len(sTmp) To 1 Step -1
            fReverseStr = fReverseStr & Mid(sTmp, i, 1)
        Next i
    End Function

    ''' <summary>
    ''' Checks the local install without network access and returns the success value only when
    ''' every check passes; the checks run in order and the first failure returns at once.
    ''' </summary>
    Public Function CheckRegValidationString(sSerialNumber As String) As Short
        On Error Resume Next
        Dim sSN As String
        Dim sUserName As String
        Dim sValidation As String
        Dim sInstallPath As String
        Dim sFileMD5 As String
        Dim sAsmMD5 As String
        Dim sTemp As String
        Dim sProductKey As String
        Dim i As Integer
        Dim sPartitionID As String
        Dim sStartPath As String
        Dim Registry As Microsoft.Win32.RegistryKey

        If g_Manufacturer = "" Or g_ProductName = "" Or sSerialNumber = "" Or g_Secret = "" Or g_U = "" Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        Registry = Nothing
        ' When process and machine bitness match, the product key is read directly. A 32-bit
        ' process on 64-bit Windows reads the WOW6432Node path instead. A 64-bit process on a
        ' machine not reported as AMD64 leaves Registry as Nothing and fails.
        If g_Win64_Program = g_Win64_Machine Then
            sProductKey = "SOFTWARE\" & g_Manufacturer & "\" & g_ProductName

            Registry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sProductKey, False)
        Else
            If g_Win64_Machine Then
                sProductKey = "SOFTWARE\WOW6432Node\" & g_Manufacturer & "\" & g_ProductName
                Registry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sProductKey, False)
            End If
        End If

        If Registry Is Nothing Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        ' With On Error Resume Next active, a missing value gives an empty result that fails the
        ' comparisons below instead of raising.
        sUserName = CStr(Registry.GetValue("UserName"))
        sSN = CStr(Registry.GetValue("SerialNumber"))
        sValidation = CStr(Registry.GetValue("Validation"))
        sInstallPath = CStr(Registry.GetValue("Path"))
        sInstallPath = LibFileIO.NormalizePath(sInstallPath)
        Registry.Close()

        ' The serial passed in must match the registered one exactly, case included, because of
        ' Option Compare Binary.
        If sSerialNumber <> sSN Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        If sValidation = "" Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        If Not LibFileIO.isDirectory(sInstallPath) Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        ' The program file name is appended straight to the normalized install path; replacing
        ' this file or the g_AssemblyName file changes the expected Validation value.
        sStartPath = LibFileIO.NormalizePath(sInstallPath) & g_RegAppName

        If Not LibFileIO.IsFile(sStartPath) Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        sFileMD5 = SHA512File(sStartPath)
        If sFileMD5 = "" Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        sStartPath = LibFileIO.NormalizePath(sInstallPath) & g_AssemblyName

        sAsmMD5 = SHA512File(sStartPath)
        If sAsmMD5 = "" Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
            Exit Function
        End If

        ' Expected value is SHA512String of "VALIDATION", the serial, g_ProductName, g_U, g_Secret
        ' and both file hashes, cut by SmallStr to 64 characters; it must equal the stored
        ' Validation exactly.
        sTemp = "VALIDATION" & sSerialNumber & g_ProductName & g_U & g_Secret & sFileMD5 & sAsmMD5

        sPartitionID = SmallStr(SHA512String(sTemp), 64)
        If sValidation <> sPartitionID Then
            CheckRegValidationString = LibMath.BooleanToInteger(False)
        Else
            CheckRegValidationString = LibMath.BooleanToInteger(True)
        End If
    End Function

    ''' <summary>
    ''' Keeps every odd-positioned character (1, 3, 5, ...) and cuts the result to the given length:
    ''' "abcdef" with 2 gives "ace" and then "ac", and a 128-digit hex hash with 64 gives exactly 64
    ''' characters.
    ''' </summary>
    Function SmallStr(sTmp As String, bytes As Integer) As String
        Dim tmp As Integer
        tmp = CInt(CDbl(Len(sTmp)) / CDbl(bytes))
        SmallStr = ""
        For tmp = 1 To Len(sTmp) Step 2
            SmallStr = SmallStr & Mid(sTmp, tmp, 1)
        Next

        SmallStr = Mid(SmallStr, 1, bytes)
    End Function
End Module

' Ties a serial number to the installed program files and to a remote license server. Activation
' posts the serial with a SHA-512 signature built from module globals; on success it writes a
' validation file holding the reversed serial and a hash over the serial, product, g_U, g_Secret
' and the program's own files. CheckValidationFile and CheckRegValidationString later recompute
' that hash and compare it with the stored copy. Most results are random Short values whose bit
' with value 4 carries the outcome, so callers must decode them with IntegerToBoolean rather than
' test them as True or False. The g_ globals must be set before any check, because empty values
' make validation fail, and sActivationError is shared between OnlineActivation and the HTTP
' Completed event handler.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Windows.Forms
Friend Module modKey
    '************************************************************************
    'Name:	    modKey
    'Type:	    Code Module
    'Purpose:   Contains the serial number/license related functions.
    '************************************************************************
    Public g_RegAppName, g_AssemblyName, g_ProductName, g_Manufacturer As String
    ''' <summary>
    ''' Mixed into every request, reply and validation hash, so any change to it invalidates
    ''' existing validation files and server replies.
    ''' </summary>
    Public g_U As String
    ''' <summary>
    ''' Only ever appears inside hashed text and is never sent in a request, so matching hashes
    ''' require knowing the same value.
    ''' </summary>
    Public g_Secret As String
    Public g_SN_Seed_No As Long
    ''' <summary>
    ''' Space-separated error tokens gathered during one OnlineActivation call; it is reset at the
    ''' start of that call and trimmed into sRetError at the end.
    ''' </summary>
    Dim sActivationError As String
    Private WithEvents oHTTPPost As New cHTTPPost

    ''' <summary>
    ''' Text appended here reaches the caller only if the event is raised before OnlineActivation
    ''' reaches ExitFunction, because that is where sActivationError is copied out.
    ''' </summary>
    Private Sub oHTTPPost_Completed(ByRef sErrorOut As String, ByRef bTimeout As Boolean) Handles oHTTPPost.Completed
        If sErrorOut <> "" Then
            sActivationError = sActivationError & sErrorOut & " "
        End If
        If bTimeout = True Then
            sActivationError = sActivationError & "Timeout "
        End If
    End Sub

    ''' <summary>
    ''' Accepts the serial only if the registry entry stores the same serial, a non-empty Validation
    ''' value and an existing Path, and Validation equals the hash recomputed from the files in that
    ''' Path.
    ''' </summary>
    Public Function CheckRegValidationString(ByVal sSerialNumber As String) As Short
        On Error Resume Next
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim sKey As String
        If g_Manufacturer = "" Or g_ProductName = "" Or sSerialNumber = "" Or g_Secret = "" Or g_U = "" Then
            Return BooleanToInteger(False)
        End If
        regkey = Nothing
        ' When the program and machine bitness match, the native key is read; a 32-bit program on
        ' a 64-bit machine reads the WOW6432Node copy; any other combination leaves regkey as
        ' Nothing and fails.
        If g_Win64_Program = g_Win64_Machine Then
            sKey = "SOFTWARE\" & g_Manufacturer & "\" & g_ProductName
            regkey = Registry.LocalMachine.OpenSubKey(sKey, False)
        Else
            If g_Win64_Machine Then
                sKey = "SOFTWARE\WOW6432Node\" & g_Manufacturer & "\" & g_ProductName
                regkey = Registry.LocalMachine.OpenSubKey(sKey, False)
            End If
        End If
        If regkey Is Nothing Then
            Return BooleanToInteger(False)
        End If
        Dim sUserName, sSN, sValidation, sPath, sCheckValidation As String
        sUserName = CStr(regkey.GetValue("UserName"))
        sSN = CStr(regkey.GetValue("SerialNumber"))
        sValidation = CStr(regkey.GetValue("Validation"))
        sPath = CStr(regkey.GetValue("Path"))
        sPath = NormalizePath(sPath)
        regkey.Close()
        If sSerialNumber <> sSN Then
            Return BooleanToInteger(False)
        End If
        If sValidation = "" Then
            Return BooleanToInteger(False)
        End If
        If IsDirectory(sPath) = False Then
            Return BooleanToInteger(False)
        End If
        sCheckValidation = CreateValidationString(sPath, sSerialNumber)
        If sValidation <> sCheckValidation Then
            CheckRegValidationString = BooleanToInteger(False)
        Else
            CheckRegValidationString = BooleanToInteger(True)
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Keeps characters 1, 3, 5 and so on, then cuts the result to bytes characters; for example
    ''' "ABCDEF" with 2 gives "ACE" and then "AC".
    ''' </summary>
    Public Function SmallStr(ByVal sTmp As String, ByVal bytes As Integer) As String
        Dim i As Integer
        Dim nn As Integer
        nn = Len(sTmp) / bytes
        If nn <= 0 Then
            nn = 1
        End If
        SmallStr = ""
        For i = 1 To Len(sTmp) Step 2
            SmallStr = SmallStr & Mid(sTmp, i, 1)
        Next i
        SmallStr = Mid(SmallStr, 1, bytes)
    End Function

    ''' <summary>
    ''' Decodes the values made by BooleanToInteger, where only the bit with value 4 matters; 12
    ''' decodes to True and -13 to False.
    ''' </summary>
    Public Function IntegerToBoolean(ByRef iAns As Short) As Boolean
        If iAns And 4 Then
            IntegerToBoolean = True
        Else
            IntegerToBoolean = False
        End If
    End Function

    ''' <summary>
    ''' Hides a Boolean inside a random number from 0 to 32000 so the raw value differs between
    ''' calls, and only the bit with value 4 holds the result.
    ''' </summary>
    Public Function BooleanToInteger(ByRef fOk As Boolean) As Short
        Dim iLowerBound As Short
        Dim iUpperBound As Short
        Dim iAns As Short
        iLowerBound = 0
        iUpperBound = 32000
        Randomize(Math.Round(DateAndTime.Timer, 2)) 'Use the system time to seed a random number
        iAns = Int((iUpperBound - iLowerBound + 1) * Rnd + iLowerBound)
        If fOk Then
            iAns = iAns Or 4
        Else
            If iAns And 4 Then
                ' Not flips every bit, so the value-4 bit becomes 0; for example 12 (binary 1100)
                ' becomes -13, whose value-4 bit is clear.
                iAns = Not iAns
            End If
        End If
        BooleanToInteger = iAns
    End Function

    ''' <summary>
    ''' Returns an empty string on any missing input or file; otherwise it returns 128 lowercase hex
    ''' characters, so callers treat an empty string as failure.
    ''' </summary>
    Public Function CreateValidationString(ByVal sPath As String, ByVal sSerialNumber As String) As String
        CreateValidationString = ""
        Dim sFile As String = ""
        Dim sGraphicsFile As String = ""
        Dim sValidation As String = ""
        Dim sUntoasted As String = ""
        If sPath = "" Then
            Exit Function
        End If
        If sSerialNumber = "" Then
            Exit Function
        End If
        ' The extra file named by g_RegAppName is optional, but when a name is set, that file must
        ' exist or no validation string is produced.
        If g_RegAppName <> "" Then
            sFile = NormalizePath(sPath) & g_RegAppName
            If IsFile(sFile) = False Then
                Exit Function
            End If
            If sFile <> "" Then
                sGraphicsFile = SHA512File(sFile)
            End If
        End If
        sFile = NormalizePath(sPath) & g_AssemblyName
        Dim sFilename As String = ""
        Dim sTmpFile As String = ""
        ' The assembly is hashed from a temporary copy, which is deleted after hashing.
        sTmpFile = GetTempFile(sFilename, sTmpFile)
        FileCopy(sFile, sTmpFile)
        If IsFile(sTmpFile) = False Then
            Exit Function
        End If
        sValidation = SHA512File(sTmpFile)
        DeleteFile(sTmpFile)
        If sValidation = "" Then
            Exit Function
        End If
        ' The order of the parts must match exactly wherever this string is recomputed, since any
        ' reordering changes the SHA-512 result.
        sUntoasted = "VALIDATION" & sSerialNumber & g_ProductName & g_U & g_Secret & sGraphicsFile & sValidation
        CreateValidationString = SHA512String(sUntoasted)
    End Function

    ''' <summary>
    ''' Writes the length of the reversed serial as an Integer, then the reversed serial, then the
    ''' validation string; if no validation string can be built, the file is removed again.
    ''' </summary>
    Public Function CreateValidationFile(ByVal sPath As String, ByVal sSerialNumber As String, ByVal sFile As String) As Boolean
        Dim fNo As Integer
        Dim sTmp As String = ""
        On Error Resume Next
        If sPath = "" Then
            CreateValidationFile = BooleanToInteger(False)
            Exit Function
        End If
        If sSerialNumber = "" Then
            CreateValidationFile = BooleanToInteger(False)
            Exit Function
        End If
        If sFile = "" Then
            CreateValidationFile = BooleanToInteger(False)
            Exit Function
        End If
        DeleteFile(sFile)

        fNo = FreeFile()
        FileOpen(fNo, sFile, OpenMode.Binary)
        sTmp = fReverseStr(sSerialNumber)
        FilePut(fNo, Len(sTmp))
        FilePut(fNo, sTmp)

        sTmp = CreateValidationString(sPath, sSerialNumber)
        If sTmp <> "" Then
            FilePut(fNo, sTmp)
        End If

        FileClose(fNo)
        If sTmp = "" Then
            DeleteFile(sFile)
        End If
        ' The result reports only whether the file still exists after writing, encoded through
        ' BooleanToInteger.
        CreateValidationFile = BooleanToInteger(IsFile(sFile))
    End Function

    ''' <summary>
    ''' Builds the reversed string one character at a time from the end; for example "AB12" becomes
    ''' "21BA", and applying it again restores the original.
    ''' </summary>
    Private Function fReverseStr(ByRef sTmp As String) As String
        Dim i As Short
        For i = Len(sTmp) To 1 Step -1
            fReverseStr = fReverseStr & Mid(sTmp, i, 1)
        Next i
    End Function

    ''' <summary>
    ''' Reads the leading Integer length, rejects values below zero or larger than the file, then
    ''' reads that many characters and reverses them back into the serial.
    ''' </summary>
    Public Function GetSerialNumber(ByVal sFile As String) As String
        On Error Resume Next
        If IsFile(sFile) = False Then
            GetSerialNumber = ""
            Exit Function
        End If
        Dim fNo As Integer
        Dim iLen As Integer
        Dim sTmp As String
        fNo = FreeFile()
        FileOpen(fNo, sFile, OpenMode.Binary)
        FileGet(fNo, iLen)
        If iLen < 0 Or iLen > LOF(fNo) Then
            FileClose(fNo)
            GetSerialNumber = ""
            Exit Function
        End If
        sTmp = Space(iLen)
        FileGet(fNo, sTmp)
        sTmp = fReverseStr(sTmp)
        FileClose(fNo)
        GetSerialNumber = sTmp

    End Function

    ''' <summary>
    ''' Recomputes the expected validation string first, then requires both the stored reversed
    ''' serial and a second length-prefixed string to match before it reports success.
    ''' </summary>
    Public Function CheckValidationFile(ByVal sPath As String, ByVal sSerialNumber As String, ByVal sFile As String) As Short
        On Error Resume Next
        If sPath = "" Then
            Return BooleanToInteger(False)
        End If
        If sSerialNumber = "" Then
            Return BooleanToInteger(False)
        End If
        If IsFile(sFile) = False Then
            Return BooleanToInteger(False)
        End If
        Dim sCheckValidationString As String
        sCheckValidationString = CreateValidationString(sPath, sSerialNumber)
        Dim fNo As Integer
        Dim iLen As Integer
        Dim sTmp As String
        fNo = FreeFile()
        FileOpen(fNo, sFile, OpenMode.Binary)
        FileGet(fNo, iLen)
        ' The bound against LOF keeps a damaged or foreign file from causing Space to allocate a
        ' huge or negative-length buffer.
        If iLen < 0 Or iLen > LOF(fNo) Then
            FileClose(fNo)
            Return BooleanToInteger(False)
        End If
        sTmp = Space(iLen)
        FileGet(fNo, sTmp)
        sTmp = fReverseStr(sTmp)
        If sSerialNumber <> sTmp Then
            FileClose(fNo)
            Return BooleanToInteger(False)
        End If
        FileGet(fNo, iLen)
        If iLen < 0 Or iLen > LOF(fNo) Then
            FileClose(fNo)
            Return BooleanToInteger(False)
        End If
        sTmp = Space(iLen)
        FileGet(fNo, sTmp)
        FileClose(fNo)
        Return BooleanToInteger(sTmp = sCheckValidationString)
    End Function

    ''' <summary>
    ''' IntegerToBoolean decodes the server result, and bRetValue holds its inverse, so False here
    ''' means the server accepted the serial and the validation file is written in the startup
    ''' folder.
    ''' </summary>
    Public Function ActivateSN(ByVal sSerialNumber As String) As Short
        Dim sRetError As String = ""
        Dim sAppPath As String = Application.StartupPath
        Dim bDeActivate As Boolean = False
        Dim bRetValue As Boolean = Not (IntegerToBoolean(OnlineActivation(sSerialNumber, bDeActivate, sRetError)))
        If bRetValue = False Then
            Return CreateValidationFile(sAppPath, sSerialNumber, g_ValidationFile)
        Else
            If sRetError <> "" Then
                MsgBox(sRetError)
            End If
            Return BooleanToInteger(False)
        End If
    End Function

    ''' <summary>
    ''' Does nothing outside licensed mode; after the server confirms, it removes the local proof,
    ''' blanks the SerialNumber value in the registry and switches the program into demo mode.
    ''' </summary>
    Public Function DeActivateSN() As Short
        Dim sRetError As String = ""
        Dim sAppPath As String = Application.StartupPath
        Dim bDeActivate As Boolean = True
        Dim iRetValue As Short
        Dim bRetValue As Boolean
        If g_DemoMode = False Then
            iRetValue = OnlineActivation(g_SerialNumber, bDeActivate, sRetError)
            bRetValue = IntegerToBoolean(iRetValue)
            If bRetValue = True Then
                DeleteFile(g_ValidationFile)
                Dim regkey As RegistryKey
                regkey = Registry.LocalMachine.OpenSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2", True)
                If regkey Is Nothing Then
                    ' If the key is missing it is created, so the blank SerialNumber value is
                    ' always written after a confirmed deactivation.
                    regkey = Registry.LocalMachine.CreateSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2")
                End If
                regkey.SetValue("SerialNumber", "")
                g_DemoMode = True
                g_SerialNumber = ""
                Return BooleanToInteger(True)
            Else
                If sRetError <> "" Then
                    MsgBox(sRetError)
                End If
                Return BooleanToInteger(False)
            End If
        End If
        Return BooleanToInteger(False)
    End Function

    ''' <summary>
    ''' Sends sn, app, u and a hash to the activate or deactivate endpoint, then pulls the status
    ''' and msg fields out of the reply by plain text search.
    ''' </summary>
    Public Function OnlineActivation(ByVal sSerialNumber As String, ByVal bDeActivate As Boolean, ByRef sRetError As String) As Short
        '+----------------------------------------------------------------------+
        'Name:      OnlineActivation
        'Purpose:   Activates or deactivates the serial number with the license server
        '+----------------------------------------------------------------------+

        Dim iStart As Integer
        Dim iEnd As Integer
        Dim sKey As String = Nothing
        Dim sValue As String = Nothing
        Dim sTmp As String = Nothing
        Dim sRequest As String = Nothing
        Dim sStatus As String = Nothing
        Dim sMessage As String = Nothing
        Dim sResponse As String = Nothing
        Dim sHash As String = Nothing
        Dim sIn As Object = Nothing
        Dim sOut As Object = Nothing

        sActivationError = Nothing

        If sSerialNumber = Nothing Then
            OnlineActivation = BooleanToInteger(False)
            sActivationError = sActivationError & "No SN "
            GoTo ExitFunction
        End If

        If bDeActivate = False Then
            oHTTPPost.Url = "https://registry.example/licenses/activate"
            ' The REQUEST or UNINSTALL prefix gives activation and deactivation requests different
            ' signatures for the same serial.
            sTmp = "REQUEST" & sSerialNumber & g_ProductName & g_U & g_Secret
        Else
            oHTTPPost.Url = "https://registry.example/licenses/deactivate"
            sTmp = "UNINSTALL" & sSerialNumber & g_ProductName & g_U & g_Secret
        End If
        sHash = modKey.SHA512String(sTmp)
        sRequest = "sn=" & Uri.EscapeDataString(sSerialNumber) & "&app=" & Uri.EscapeDataString(g_ProductName) & "&u=" & Uri.EscapeDataString(g_U) & "&hash=" & Uri.EscapeDataString(sHash)

        oHTTPPost.RequestString = sRequest
        sResponse = oHTTPPost.HTTPPost(sIn, sOut)

        If bDeActivate = False Then
            ' For activation, the reply is checked against a separate VALID-prefixed hash, so an
            ' echo of the request hash does not pass.
            sTmp = "VALID" & sSerialNumber & g_ProductName & g_U & g_Secret
            sHash = modKey.SHA512String(sTmp)
        End If

        If sResponse = Nothing Then
            OnlineActivation = BooleanToInteger(False)
            sActivationError = sActivationError & "No response "
            GoTo ExitFunction
        End If

        ' Matches the exact text "status":" with no spaces; for {"status":"success","msg":"x"} the
        ' key starts at 2, the value at 12, the closing quote is at 19, and Mid returns the 7
        ' characters "success".
        sKey = Chr(34) & "status" & Chr(34) & ":" & Chr(34)
        iStart = InStr(sResponse, sKey)
        ' InStr returns 0 when there is no match, and an Integer compared with Nothing equals 0,
        ' so this tests for not found.
        If iStart = Nothing Then
            OnlineActivation = BooleanToInteger(False)
            sActivationError = sActivationError & "No status "
            GoTo ExitFunction
        End If
        iEnd = InStr(iStart + Len(sKey), sResponse, Chr(34))
        If iEnd = Nothing Then
            OnlineActivation = BooleanToInteger(False)
            sActivationError = sActivationError & "No status "
            GoTo ExitFunction
        End If
        sStatus = Mid(sResponse, iStart + Len(sKey), iEnd - iStart - Len(sKey))

        sKey = Chr(34) & "msg" & Chr(34) & ":" & Chr(34)
        iStart = InStr(sResponse, sKey)
        ' The msg field is required only for activation; deactivation succeeds on a success status
        ' alone.
        If bDeActivate = False Then
            If iStart = Nothing Then
                OnlineActivation = BooleanToInteger(False)
                sActivationError = sActivationError & "No message "
                GoTo ExitFunction
            End If
            iEnd = InStr(iStart + Len(sKey), sResponse, Chr(34))
            If iEnd = Nothing Then
                OnlineActivation = BooleanToInteger(False)
                sActivationError = sActivationError & "No message "
                GoTo ExitFunction
            End If
        End If
        sMessage = Mid(sResponse, iStart + Len(sKey), iEnd - iStart - Len(sKey))

        If sStatus = "success" Then
            ' Activation also needs msg to equal the VALID hash computed above; deactivation
            ' ignores msg.
            If sHash = sMessage Or bDeActivate = True Then
                OnlineActivation = BooleanToInteger(True)
                sActivationError = Nothing
            Else
                OnlineActivation = BooleanToInteger(False)
                sActivationError = sActivationError & "Invalid hash "
            End If
        ElseIf sStatus = "error" Or sStatus = "limited" Then
            OnlineActivation = BooleanToInteger(False)
            sActivationError = sActivationError & sMessage
        Else
            OnlineActivation = BooleanToInteger(False)
            sActivationError = sActivationError & sMessage
        End If

ExitFunction:
        sRetError = Trim(sActivationError)
        sIn = Nothing
        sOut = Nothing

        Exit Function

Err_OnlineActivation:
        sActivationError = sActivationError & Err.Description & " "
        Resume Next
    End Function

    ''' <summary>
    ''' Converts each character with Asc into one byte and returns the SHA-512 digest as 128
    ''' lowercase hex characters; an empty input returns an empty string without hashing.
    ''' </summary>
    Public Function SHA512String(ByVal inputString As String) As String
        On Error GoTo Err_SHA512String
        Dim iLen As Integer
        iLen = Len(inputString)
        If iLen = Nothing Then
            Return ""
        End If
        Dim b(iLen - 1) As Byte
        Dim sha1 As SHA512
        Dim hashBytes As [Byte]()
        Dim i As Integer
        For i = 1 To iLen
            b(i - 1) = Asc(Mid(inputString, i, 1))
        Next i
        sha1 = SHA512.Create()
        hashBytes = sha1.ComputeHash(b)
        Dim sb As New System.Text.StringBuilder()
        For i = 0 To hashBytes.Length - 1
            sb.Append(hashBytes(i).ToString("x2"))
        Next i
        Dim str As String
        str = sb.ToString
        Return str
Err_SHA512String:
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the whole file into memory in one block and returns its SHA-512 digest in the same
    ''' lowercase hex form as SHA512String, so the two results can be combined or compared.
    ''' </summary>
    Public Function SHA512File(ByVal inputFile As String) As String
        Dim sha1 As SHA512 = SHA512.Create()
        Dim hashBytes As [Byte]()
        Dim fNo As Integer
        Dim abyData() As Byte = Nothing
        On Error GoTo Err_SHA512File
        fNo = FreeFile()
        FileOpen(fNo, inputFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
        ReDim abyData(LOF(fNo) - 1)
        FileGet(fNo, abyData)
        FileClose(fNo)

        hashBytes = sha1.ComputeHash(abyData)
        Dim sb As New System.Text.StringBuilder()
        Dim i As Integer
        For i = 0 To hashBytes.Length - 1
            sb.Append(hashBytes(i).ToString("x2"))
        Next i
        Dim str As String
        str = sb.ToString
        Return str
Err_SHA512File:
        Resume Next
    End Function

    ''' <summary>
    ''' Concatenates the baseboard serial, each processor UniqueID and the BIOS serial in that
    ''' order; failed WMI lookups are skipped after On Error, so missing values add nothing.
    ''' </summary>
    Public Function GetPCInfoKey() As String
        'Get hardware serial numbers to form part of the key.
        'This variable will hold the serial numbers.
        Dim sTmp As String = ""
        Dim objWMIService As Object
        Dim objItemCollection As Object
        Dim objItem As Object
        ' Give the variables values.
        objWMIService = GetObject("WinMgmts:")
        On Error Resume Next
        objItemCollection = objWMIService.InstancesOf("Win32_BaseBoard")
        For Each objItem In objItemCollection
            sTmp = sTmp & objItem.SerialNumber
        Next
        objItemCollection = objWMIService.InstancesOf("Win32_Processor")

        For Each objItem In objItemCollection
            sTmp = sTmp & objItem.UniqueID
        Next
        objItemCollection = objWMIService.InstancesOf("Win32_BIOS")
        For Each objItem In objItemCollection
            sTmp = sTmp & objItem.SerialNumber
        Next
        objItemCollection = Nothing
        GetPCInfoKey = sTmp
    End Function

End Module

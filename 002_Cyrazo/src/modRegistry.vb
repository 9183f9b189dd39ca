' Wraps Windows registry access, mostly through ANSI advapi32 calls that take raw handles such as
' the HKEY_ constants below. Each helper that opens a handle closes it before returning, and
' RGSetKeyValue and both enumerators return silently when the open fails. RGGetKeyValue instead
' maps the HKEY_ constant to a managed RegistryKey root and falls back to a default on any
' failure. The enumerators leave their results in the public collections cEnumValues and cEnumKeys
' for callers to read afterwards. The two g_Win64 flags let other code choose between the direct
' and WOW6432Node registry paths.
Option Explicit
Option Compare Binary
Imports Microsoft
Imports Microsoft.Win32

Module modRegistry
    'Define reg-types
    Private Const KEY_QUERY_VALUE As Short = &H1s
    ''' <summary>
    ''' KEY_ values are access-right bits passed as samDesired; KEY_ALL_ACCESS is used for writes
    ''' and deletes, and KEY_QUERY_VALUE and KEY_ENUMERATE_SUB_KEYS for the two enumerators.
    ''' </summary>
    Private Const KEY_SET_VALUE As Short = &H2s
    Private Const KEY_CREATE_SUB_KEY = &H4s
    Private Const KEY_ENUMERATE_SUB_KEYS = &H8s
    Private Const KEY_NOTIFY = &H10s
    Private Const KEY_CREATE_LINK = &H20s
    Private Const KEY_ALL_ACCESS = &H3Fs
    Private Const REG_OPTION_NON_VOLATILE As Short = 0
    Private Const REG_OPTION_VOLATILE As Short = 1
    ''' <summary>
    ''' REG_SZ marks written values as strings; the API calls return ERROR_SUCCESS (zero) on
    ''' success, which is why nonzero results are treated as failure.
    ''' </summary>
    Private Const REG_SZ As Short = 1
    Private Const ERROR_SUCCESS As Short = 0

    'Define reg-functions
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    ''' <summary>
    ''' The A aliases are the ANSI entry points, so strings are marshalled as single-byte text.
    ''' </summary>
    Private Declare Function RegCreateKeyEx Lib "advapi32.dll"  Alias "RegCreateKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
    Private Declare Function RegDeleteKey Lib "advapi32.dll"  Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll"  Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Private Declare Function RegFlushKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Private Declare Function RegSetValueEx Lib "advapi32.dll"  Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpData As String, ByVal cbData As Integer) As Integer

    Private Declare Function RegQueryValueEx Lib "advapi32.dll"  Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpData As String, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegDeleteValue Lib "advapi32.dll"  Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer
    Private Declare Function RegEnumValue Lib "advapi32.dll"  Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByRef lpcbValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegEnumKey Lib "advapi32.dll"  Alias "RegEnumKeyA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As String, ByVal cbName As Integer) As Integer
    ''' <summary>
    ''' Results of the last successful enumeration; each is replaced by a new Collection only after
    ''' its key opens, so a failed call leaves the previous contents in place.
    ''' </summary>
    Public cEnumValues As Collection
    Public cEnumKeys As Collection
    ''' <summary>
    ''' Predefined root handles passed as hKey; RGGetKeyValue matches these same values to pick a
    ''' managed root.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_DYN_DATA As Integer = &H80000006
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_PERFORMANCE_DATA As Integer = &H80000004
    Public Const HKEY_USERS As Integer = &H80000003
    ''' <summary>
    ''' The process-level PROCESSOR_ARCHITECTURE gives the running process's bitness, while the
    ''' machine-level value gives the installed Windows. A 32-bit process on 64-bit Windows
    ''' therefore gets False here and True below.
    ''' </summary>
    Public g_Win64_Program As Boolean = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE") = "AMD64"
    Public g_Win64_Machine As Boolean = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE", EnvironmentVariableTarget.Machine) = "AMD64"
    ''' <summary>
    ''' Creates the key, or opens it if it already exists, as non-volatile so it persists across
    ''' restarts, then closes the handle at once.
    ''' </summary>
    Public Function RGCreateKey(ByRef hKey As Integer, ByRef SubKey As String)
        Dim hKeyG As Integer
        Dim ret1 As Integer
        Dim sClass As String
        Dim lOptions As Integer
        Dim lSecAtt As Integer
        sClass = 0
        lOptions = KEY_ALL_ACCESS
        RegCreateKeyEx(hKey, SubKey, 0, sClass, CInt(REG_OPTION_NON_VOLATILE), lOptions, 0, hKeyG, ret1)
        RegCloseKey(hKeyG)
    End Function

    ''' <summary>
    ''' Calls RegDeleteKey directly on the given root handle without opening a handle first.
    ''' </summary>
    Public Function RGDeleteKey(ByRef hKey As Integer, ByRef SubKey As String)
        Dim ret As Integer
        ret = RegDeleteKey(hKey, SubKey)
    End Function

    ''' <summary>
    ''' Opens with full access and does nothing if the open fails. Otherwise it writes sValue as
    ''' REG_SZ with a length of Len(sValue), flushes the key so the write reaches disk, and closes
    ''' the handle.
    ''' </summary>
    Public Function RGSetKeyValue(ByRef hKey As Integer, ByRef SubKey As String, ByRef ValueName As String, ByRef sValue As String)
        Dim ret1 As Integer
        Dim hKeyG As Integer
        ret1 = RegOpenKeyEx(hKey, SubKey, 0, KEY_ALL_ACCESS, hKeyG)
        If ret1 Then
            Exit Function
        End If
        RegSetValueEx(hKeyG, ValueName, 0, REG_SZ, sValue, Len(sValue))
        RegFlushKey(hKeyG)
        RegCloseKey(hKeyG)

    End Function
    ''' <summary>
    ''' Reads through the managed Microsoft.Win32.Registry roots. An hKey outside the seven
    ''' constants, a missing key or any exception returns defaultValue, and Finally closes the
    ''' opened key on every path.
    ''' </summary>
    Public Function RGGetKeyValue(ByRef hKey As Integer, ByRef SubKey As String, ByRef ValueName As String, Optional ByRef defaultValue As String = Nothing) As String

        Dim Registry As Microsoft.Win32.RegistryKey
        Registry = Nothing

        Try
            Select Case hKey
                Case HKEY_CLASSES_ROOT
                    Registry = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(SubKey)
                Case HKEY_CURRENT_CONFIG
                    Registry = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(SubKey)
                Case HKEY_CURRENT_USER
                    Registry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SubKey)
                Case HKEY_DYN_DATA
                    Registry = Microsoft.Win32.Registry.DynData.OpenSubKey(SubKey)
                Case HKEY_LOCAL_MACHINE
                    Registry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(SubKey)
                Case HKEY_PERFORMANCE_DATA
                    Registry = Microsoft.Win32.Registry.PerformanceData.OpenSubKey(SubKey)
                Case HKEY_USERS
                    Registry = Microsoft.Win32.Registry.Users.OpenSubKey(SubKey)
            End Select

            If Not Registry Is Nothing Then
                ' A missing value makes GetValue return defaultValue; when that is Nothing, the
                ' ToString call raises and the Catch still returns Nothing.
                RGGetKeyValue = Registry.GetValue(ValueName, defaultValue).ToString()
            Else
                RGGetKeyValue = defaultValue
            End If
        Catch
            RGGetKeyValue = defaultValue
        Finally
            If Not Registry Is Nothing Then Registry.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens with full access, deletes the named value and closes the handle.
    ''' </summary>
    Public Function RGDeleteKeyValue(ByRef hKey As Integer, ByRef SubKey As String, ByRef ValueName As String)
        Dim Ret As Integer
        Dim hKeyG As Integer
        RegOpenKeyEx(hKey, SubKey, 0, KEY_ALL_ACCESS, hKeyG)
        RegDeleteValue(hKeyG, ValueName)
        RegCloseKey(hKeyG)
    End Function

    ''' <summary>
    ''' Fills cEnumValues with the names, not the data, of the key's values in index order from 0
    ''' until RegEnumValue returns nonzero after the last value.
    ''' </summary>
    Public Function RGEnumKeyValues(ByRef hKey As Integer, ByRef SubKey As String)
        Dim ret As Integer
        Dim hKeyG As Integer
        Dim ValueName As String
        Dim Ind As Short
        ret = RegOpenKeyEx(hKey, SubKey, 0, KEY_QUERY_VALUE, hKeyG)
        If ret <> 0 Then
            Exit Function
        End If

        cEnumValues = New Collection

        Do
            ' A fresh 128-character null buffer on each pass; the name is cut at its first null,
            ' so a value named "Path" comes back as the four characters before the terminator.
            ValueName = New String(Chr(0), 128)
            ret = RegEnumValue(hKeyG, Ind, ValueName, Len(ValueName), 0, 0, 0, 0)
            If ret <> 0 Then Exit Do
            cEnumValues.Add(Left(ValueName, InStr(1, ValueName, Chr(0)) - 1))
            Ind = CShort(Ind + 1)
        Loop

        RegCloseKey(hKeyG)

    End Function

    ''' <summary>
    ''' Same pattern for subkey names, using RegEnumKey with a 128-character buffer and filling
    ''' cEnumKeys until a nonzero return ends the loop.
    ''' </summary>
    Public Function RGEnumKeys(ByRef hKey As Integer, ByRef SubKey As String)
        Dim ret As Integer
        Dim hKeyG As Integer
        Dim ValueName As String
        Dim Ind As Short

        ret = RegOpenKeyEx(hKey, SubKey, 0, KEY_ENUMERATE_SUB_KEYS, hKeyG)
        If ret Then
            Exit Function
        End If

        cEnumKeys = New Collection
        Do
            ValueName = New String(Chr(0), 128)
            ret = RegEnumKey(hKeyG, Ind, ValueName, Len(ValueName))
            If ret Then Exit Do
            cEnumKeys.Add(Left(ValueName, InStr(1, ValueName, Chr(0)) - 1))
            Ind = CShort(Ind + 1)
        Loop

        RegCloseKey(hKeyG)

    End Function

End Module

Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmAbout
	Inherits System.Windows.Forms.Form
    Private Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Private Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer

    Private Const READ_CONTROL As Integer = &H20000
    Private Const KEY_QUERY_VALUE As Short = &H1s
    Private Const KEY_SET_VALUE As Short = &H2s
    Private Const KEY_CREATE_SUB_KEY As Short = &H4s
    Private Const KEY_ENUMERATE_SUB_KEYS As Short = &H8s
    Private Const KEY_NOTIFY As Short = &H10s
    Private Const KEY_CREATE_LINK As Short = &H20s

    ''' <summary>
    ''' The flags sum to &amp;H3F, plus &amp;H20000, giving &amp;H2003F. Option Strict Off lets this
    ''' Double pass where RegOpenKeyEx expects an Integer.
    ''' </summary>
    Private Const KEY_ALL_ACCESS As Double = (KEY_QUERY_VALUE + _
                                              KEY_SET_VALUE + _
                                              KEY_CREATE_SUB_KEY + _
                                              KEY_ENUMERATE_SUB_KEYS + _
                                              KEY_NOTIFY + _
                                              KEY_CREATE_LINK + _
                                              READ_CONTROL)

    ''' <summary>
    ''' The literal does not fit a positive Integer, so it is stored as a negative value carrying
    ''' the same bits.
    ''' </summary>
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const ERROR_SUCCESS As Short = 0
    Private Const REG_SZ As Short = 1
    Private Const REG_DWORD As Short = 4
    Private Const gREGKEYSYSINFOLOC As String = "SOFTWARE\Microsoft\Shared Tools Location"
    Private Const gREGVALSYSINFOLOC As String = "MSINFO"
    Private Const gREGKEYSYSINFO As String = "SOFTWARE\Microsoft\Shared Tools\MSINFO"
    Private Const gREGVALSYSINFO As String = "PATH"

    ''' <summary>
    ''' cmdOK is both AcceptButton and CancelButton, so Enter and Esc also close the box.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Tries the full program path first, then the folder value plus MSINFO32.EXE. Every failure,
    ''' including Shell errors, ends at the message box.
    ''' </summary>
    Public Sub StartSysInfo()      ' OS API
        On Error GoTo SysInfoErr

        Dim SysInfoPath As String

        ' Try To Get System Info Program Path\Name From Registry...
        If GetKeyValue(HKEY_LOCAL_MACHINE, gREGKEYSYSINFO, gREGVALSYSINFO, SysInfoPath) Then
            ' Try To Get System Info Program Path Only From Registry...
        ElseIf GetKeyValue(HKEY_LOCAL_MACHINE, gREGKEYSYSINFOLOC, gREGVALSYSINFOLOC, SysInfoPath) Then
            ' Validate Existance Of Known 32 Bit File Version
            If Dir(SysInfoPath & "\MSINFO32.EXE") <> vbNullString Then
                SysInfoPath = SysInfoPath & "\MSINFO32.EXE"

                ' Error - File Can Not Be Found...
            Else
                GoTo SysInfoErr
            End If
            ' Error - Registry Entry Can Not Be Found...
        Else
            GoTo SysInfoErr
        End If

        Call Shell(SysInfoPath, vbNormalFocus)

        ' Without this exit, a successful launch would fall through to the error message.
        Exit Sub
SysInfoErr:

        MsgBox("System Information Is Unavailable At This Time", vbOKOnly)
    End Sub


    ''' <summary>
    ''' Returns True with KeyVal filled, or False with KeyVal set to Nothing. Only REG_SZ and
    ''' REG_DWORD are converted; other types leave KeyVal unchanged yet still return True.
    ''' </summary>
    Public Function GetKeyValue(ByRef KeyRoot As Integer, ByRef KeyName As String, ByRef SubKeyRef As String, ByRef KeyVal As String) As Boolean
        Dim i As Integer
        Dim RC As Integer
        Dim hKey As Integer
        Dim KeyValType As Integer
        Dim TmpVal As String
        Dim KeyValSize As Integer

        ' Open RegKey Under KeyRoot {HKEY_LOCAL_MACHINE...}
        RC = RegOpenKeyEx(KeyRoot, KeyName, 0, KEY_QUERY_VALUE, hKey)

        If RC <> ERROR_SUCCESS Then GoTo GetKeyError      ' Handle Error...

        ' The query resets KeyValSize to the size of the stored data, and the trimming below cuts
        ' TmpVal to that length.
        TmpVal = New String(Chr(0), 1024)                   ' Allocate Variable Space
        KeyValSize = 1024                              ' Mark Variable Size

        ' Retrieve Registry Key Value...
        RC = RegQueryValueEx(hKey, SubKeyRef, 0, KeyValType, TmpVal, KeyValSize)

        If RC <> ERROR_SUCCESS Then GoTo GetKeyError      ' Handle Errors

        ' A four-character value stored with its terminator reports size 5, and character 5 is
        ' Chr(0), so four characters are kept.
        If KeyValSize > 0 AndAlso Asc(Mid(TmpVal, KeyValSize, 1)) = 0 Then         ' Win95 Adds Null Terminated String...
            TmpVal = Microsoft.VisualBasic.Left(TmpVal, KeyValSize - 1)         ' Null Found, Extract From String
        Else                                                 ' WinNT Does NOT Null Terminate String...
            TmpVal = Microsoft.VisualBasic.Left(TmpVal, KeyValSize)             ' Null Not Found, Extract String Only
        End If

        ' Determine Key Value Type For Conversion...
        Select Case KeyValType                              ' Search Data Types...
            Case REG_SZ                                   ' String Registry Key Data Type
                KeyVal = TmpVal                              ' Copy String Value
            Case REG_DWORD                                ' Double Word Registry Key Data Type
                For i = Len(TmpVal) To 1 Step -1            ' Convert Each Bit
                    KeyVal = KeyVal + Microsoft.VisualBasic.Right("0" & Hex(Asc(Mid(TmpVal, i, 1))), 2)      ' Build Value Char. By Char.
                Next
                KeyVal = VB6.Format("&h" + KeyVal, "")           ' Convert Double Word To String
        End Select

        GetKeyValue = True                                   ' Return Success
        RC = RegCloseKey(hKey)                               ' Close Registry Key
        Exit Function                                        ' Exit

GetKeyError:                                                ' Cleanup After An Error Has Occured...
        KeyVal = Nothing                                     ' Set Return Val To Empty String
        GetKeyValue = False                                  ' Return Failure
        RC = RegCloseKey(hKey)                               ' Close Registry Key
    End Function

    ''' <summary>
    ''' Passes only the address; subject, message and attachment are Nothing, and the box closes
    ''' straight after.
    ''' </summary>
    Private Sub Label5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label5.Click
        Dim mail As String = "author@mail.example"
        Dim subject As String = Nothing
        Dim Message As String = Nothing
        Dim attachfile As String = Nothing
        Dim file As String = Nothing
        Call LibApi.SendMail(mail, subject, Message, attachfile, file)
        Me.Close()
    End Sub
End Class

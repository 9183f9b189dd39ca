' Reads and writes INI files through the Windows profile API, keeping a current file and section
' so that most calls only need a key name. There are two independent states. IniRegister or
' SetSection set the private file, the section and m_PrivInitFlag, and the plain methods use
' these. WinIniRegister sets a WIN.INI section and m_WinInitFlag for the Win methods. Every
' stateful method checks its flag first and, when it is unset, shows a critical message box
' instead of touching the file. Listing calls return null-separated strings, which the Ex methods
' split into arrays, and the Quick methods take the file and section per call and ignore the
' state.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class cIni
    ''' <summary>
    ''' Windows message id that tells windows the profile settings changed; WinIniChanged sends it.
    ''' </summary>
    Private Const WM_WININICHANGE As Integer = &H1A
    ''' <summary>
    ''' Window handle that makes SendMessage deliver the message to every top-level window.
    ''' </summary>
    Private Const HWND_BROADCAST As Integer = &HFFFF
    ''' <summary>
    ''' Character size of the buffers used for section-name and key-name lists; a list longer than
    ''' this is cut off by the API.
    ''' </summary>
    Private Const BUFF_SIZE As Short = 8192
    ''' <summary>
    ''' Set to BUFF_SIZE by the constructor and replaced by IniRegister only when a positive size is
    ''' given.
    ''' </summary>
    Private m_BufferSize As Short
    ''' <summary>
    ''' Section used by every stateful private-file call; stored trimmed.
    ''' </summary>
    Private m_CurSectionName As String
    ''' <summary>
    ''' Target file of the stateful private-file calls; stored trimmed.
    ''' </summary>
    Private m_CurIniFileName As String
    ''' <summary>
    ''' Section used by the Win methods; it also goes out as the broadcast's string argument.
    ''' </summary>
    Private m_CurWinSection As String
    ''' <summary>
    ''' -1 after WinIniRegister, 0 after WinDeleteSection; CBool(Not flag) is True only for 0, which
    ''' is how the Win methods detect the unregistered state.
    ''' </summary>
    Private m_WinInitFlag As Short
    ''' <summary>
    ''' -1 once IniRegister or SetSection succeeds, 0 initially and after DeleteSection; tested the
    ''' same way as m_WinInitFlag.
    ''' </summary>
    Private m_PrivInitFlag As Short

    ''' <summary>
    ''' Auto overload that fills a StringBuilder; GetString, GetSetString, GetValue, GetSetValue and
    ''' GetQuickString pass its Capacity as nSize, so values are limited to that many characters.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString _
        Lib "kernel32" _
            Alias "GetPrivateProfileString" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, _
             ByVal lpReturnedString As Text.StringBuilder, _
             ByVal nSize As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Integer
    ''' <summary>
    ''' Overload with an Integer key, so passing 0 sends a null key name and the API returns all key
    ''' names of the section, each ending in a null.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString _
        Lib "kernel32" _
            Alias "GetPrivateProfileString" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, _
             ByVal lpKeyName As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, _
             ByVal nSize As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Integer
    ''' <summary>
    ''' Whole-section reader; it returns Object, so its result cannot serve as a character count.
    ''' </summary>
    Private Declare Function GetPrivateProfileSection _
        Lib "kernel32" _
            Alias "GetPrivateProfileSectionA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, _
             ByVal nSize As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Object
    ''' <summary>
    ''' Reads a key from WIN.INI into a preallocated string buffer, returning the number of
    ''' characters copied.
    ''' </summary>
    Private Declare Function GetProfileString _
        Lib "kernel32" _
            Alias "GetProfileStringA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, _
             ByVal nSize As Integer) _
        As Integer
    ''' <summary>
    ''' Integer-key overload of the WIN.INI reader; 0 as the key lists the section's key names, as
    ''' WinGetSectEntries uses it.
    ''' </summary>
    Private Declare Function GetProfileString _
        Lib "kernel32" _
            Alias "GetProfileStringA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, _
             ByVal lpKeyName As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, _
             ByVal nSize As Integer) _
        As Integer
    ''' <summary>
    ''' Passing 0 for both section and key makes the API fill the buffer with every section name in
    ''' the file, each followed by a null.
    ''' </summary>
    Private Declare Function GetPrivateProfileStringSections _
        Lib "kernel32" _
            Alias "GetPrivateProfileStringA" _
            (ByVal lpApplicationName As Integer, _
             ByVal lpszKey As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszDefault As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszReturnBuffer As String, _
             ByVal cchReturnBuffer As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszFile As String) _
        As Integer
    ''' <summary>
    ''' Writes one key; an empty string value keeps the key with no value, unlike the null value of
    ''' the DelEntry form.
    ''' </summary>
    Private Declare Function WritePrivateProfileString _
        Lib "kernel32" _
            Alias "WritePrivateProfileStringA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Boolean
    ''' <summary>
    ''' Null section, key and value (0, 0, 0) with the file's address make the API flush its cache.
    ''' </summary>
    Private Declare Function WritePrivateProfileString _
        Lib "kernel32" _
            Alias "WritePrivateProfileStringA" _
            (ByVal lpAppName As Integer, _
             ByVal lpKeyName As Integer, _
             ByVal lpString As Integer, _
             ByVal lpFileName As Integer) _
        As Integer
    ''' <summary>
    ''' Passing 0 as the value sends a null pointer, which removes the key from the section.
    ''' </summary>
    Private Declare Function WritePrivateProfileStringDelEntry _
        Lib "kernel32" _
            Alias "WritePrivateProfileStringA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, _
             ByVal lpValue As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Integer
    ''' <summary>
    ''' Passing 0 as the key sends a null key name, which removes the whole section with all its
    ''' keys.
    ''' </summary>
    Private Declare Function WritePrivateProfileStringDelSect _
        Lib "kernel32" _
            Alias "WritePrivateProfileStringA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, _
             ByVal lpKey As Integer, _
             ByVal lpValue As Integer, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Integer
    ''' <summary>
    ''' Replaces a section's contents with a block of "key=value" strings separated by nulls;
    ''' CreateSection uses it with an empty string to add an empty section.
    ''' </summary>
    Private Declare Function WritePrivateProfileSection _
        Lib "kernel32" _
            Alias "WritePrivateProfileSectionA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) _
        As Integer
    Private Declare Function WritePrivateProfileSection _
        Lib "kernel32" _
            Alias "WritePrivateProfileSectionA" _
            (ByVal lpApplicationName As Integer, _
             ByVal lpString As Integer, _
             ByVal lpFileName As Integer) _
        As Integer
    ''' <summary>
    ''' Writes a key in WIN.INI; callers follow it with WinIniChanged so other windows are notified.
    ''' </summary>
    Private Declare Function WriteProfileString _
        Lib "kernel32" _
            Alias "WriteProfileStringA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszSection As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszKeyName As String, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszString As String) _
        As Integer
    ''' <summary>
    ''' All-null form; WinIniFlushCache calls it with zeros to make the system flush its cached
    ''' WIN.INI.
    ''' </summary>
    Private Declare Function WriteProfileString _
        Lib "kernel32" _
            Alias "WriteProfileStringA" _
            (ByVal lpszSection As Integer, _
             ByVal lpszKeyName As Integer, _
             ByVal lpszString As Integer) _
        As Integer
    ''' <summary>
    ''' SendMessage whose lParam is a string, so the section name travels with the broadcast.
    ''' </summary>
    Private Declare Function SendMessageString _
        Lib "user32" _
            Alias "SendMessageA" _
            (ByVal hwnd As Integer, _
             ByVal wMsg As Integer, _
             ByVal wParam As Short, _
             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpStr As String) _
        As Integer
    ''' <summary>
    ''' Fills the buffer with the Windows directory and returns its length, which WinGetSections
    ''' uses to cut the trailing nulls.
    ''' </summary>
    Private Declare Function GetWindowsDirectory _
        Lib "kernel32" _
            Alias "GetWindowsDirectoryA" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpBuffer As String, _
             ByVal nSize As Integer) _
        As Integer

    '--- PRIVATE PROCEDURES -------------------------------------------------
    Private Function ExtractName(ByRef sSpecIn As String, ByRef BaseOnly As Boolean) As String

        ' With Resume Next any runtime error is skipped, and the function still returns the
        ' upper-cased value that Temp holds at that point.
        On Error Resume Next
        Dim Temp As String
        Dim i As Short
        Dim j As Short

        ' For a path with a backslash the text after the last one is the name; for example
        ' "C:\Dir\win.ini" gives "win.ini".
        If InStr(sSpecIn, "\") Then
            For i = Len(sSpecIn) To 1 Step -1
                If Mid(sSpecIn, i, 1) = "\" Then
                    Temp = Mid(sSpecIn, i + 1)
                    Exit For
                End If
            Next
        Else 'strip drive
            ' A colon in position 2 marks a drive-relative spec such as "C:win.ini", so the first
            ' two characters are dropped.
            If InStr(sSpecIn, ":") = 2 Then
                Temp = Mid(sSpecIn, 3)
            Else
                Temp = sSpecIn
            End If
        End If

        ' BaseOnly cuts at the first dot, so "win.ini" becomes "win" and "a.b.ini" becomes "a".
        If BaseOnly Then
            j = InStr(Temp, ".")
            If j Then Temp = Left(Temp, j - 1)
        End If

        ExtractName = UCase(Temp)

    End Function

    ''' <summary>
    ''' Returns the folder of a file spec upper-cased and always ending in a backslash; for example
    ''' "C:\Dir\a.ini" gives "C:\DIR\".
    ''' </summary>
    Private Function ExtractPath(ByRef sSpecIn As String) As String

        On Error Resume Next
        Dim i As Short
        Dim Temp As String

        If InStr(sSpecIn, "\") Then
            For i = Len(sSpecIn) To 1 Step -1
                If Mid(sSpecIn, i, 1) = "\" Then
                    Temp = Left(sSpecIn, i)
                    Exit For
                End If
            Next
        Else
            ' For "D:a.ini" the folder is the current directory of drive D, falling back to the
            ' process's current directory when that comes back empty.
            If InStr(sSpecIn, ":") = 2 Then
                Temp = CurDir$(sSpecIn)
                If Len(Temp) = 0 Then Temp = CurDir$()
            Else
                Temp = CurDir$()
            End If
        End If

        If Right(Temp, 1) <> "\" Then Temp = Temp & "\"

        ExtractPath = UCase(Temp)
    End Function

    Public Function IsWinIni(ByRef FileName As String) As Boolean
        ' Compares only the upper-cased base name, so "C:\WINDOWS\win.ini" and "win.ini.bak" both
        ' count as WIN.INI.
        IsWinIni = (ExtractName(FileName, True) = "WIN")
    End Function

    Public Sub ClearEntry(ByRef sEntryName As String)
        ' Not on the -1 flag yields 0 (False), so the message appears only while the flag is still
        ' 0.
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Const sSpace As String = ""
            ' Writing an empty string leaves "key=" in the file, so the key still appears in
            ' GetSectEntries; DeleteEntry removes it instead.
            WritePrivateProfileString(m_CurSectionName, sEntryName, sSpace, m_CurIniFileName)
        End If
    End Sub

    Public Sub DeleteEntry(ByRef sEntryName As String)
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            WritePrivateProfileStringDelEntry(m_CurSectionName, sEntryName, _
                                              0, m_CurIniFileName)
        End If
    End Sub

    Public Sub DeleteSection()
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            ' After the section is removed the current section is cleared and the flag reset, so
            ' every stateful call shows the message until SetSection or IniRegister runs again.
            WritePrivateProfileStringDelSect(m_CurSectionName, 0, 0, m_CurIniFileName)
            m_CurSectionName = ""
            m_PrivInitFlag = 0
        End If
    End Sub

    ''' <summary>
    ''' Removes every key of the current section but keeps its header, using the names that
    ''' GetSectEntriesEx gathers.
    ''' </summary>
    Public Sub DeleteSectEntries()
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim Test(,) As String
            Dim Count As Short
            Dim i As Short
            Dim Current As String
            Count = GetSectEntriesEx(Test)
            If Count > 0 Then
                For i = 0 To Count - 1
                    ' Row 0 of the table holds the key names; row 1, the values, is not needed for
                    ' deletion.
                    Current = Test(0, i)
                    DeleteEntry(Current)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the key names of the current section as one string with a null after each; when
    ''' unregistered it shows the message and returns Nothing.
    ''' </summary>
    Public Function GetSectEntries() As String
        Dim ks As New VB6.FixedLengthString(BUFF_SIZE)
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim sTemp As String
            Dim nl As Short
            ' The key argument 0 picks the Integer overload, so the API lists key names rather
            ' than reading one value.
            nl = GetPrivateProfileString(m_CurSectionName, 0, "", _
                                         ks.Value, BUFF_SIZE, m_CurIniFileName)
            sTemp = ks.ToString()
            ' nl + 1 keeps the null after the last name; for keys A and B the buffer reads "A",
            ' null, "B", null, and nl is 3, so the result ends with the null GetSectEntriesEx
            ' looks for.
            GetSectEntries = Left(sTemp, nl + 1)
        End If
    End Function

    ''' <summary>
    ''' Splits GetSections into sTable, growing it one slot per name, and returns the count; on an
    ''' empty file it returns 0 and leaves sTable as passed.
    ''' </summary>
    Public Function GetSectionsEx( _
            ByRef sTable() As String) As Short
        Dim sSections As String
        Dim Ctr As Short
        sSections = GetSections()
        If Len(sSections) Then
            ' Asc reads the first character, so a list that starts with a null (the two-null empty
            ' result) is never entered.
            Do While Asc(sSections)
                ReDim Preserve sTable(Ctr)
                Dim iNullPos As Short
                iNullPos = InStr(sSections, Chr(0))
                sTable(Ctr) = Left(sSections, iNullPos - 1)
                sSections = Mid(sSections, iNullPos + 1)
                Ctr += 1
                ' Exits once the rest is a single null or nothing; for "A", null, "B", null the
                ' loop stores A, then B, and stops with 2.
                If sSections = Chr(0) Or Len(sSections) = 0 Then Exit Do
            Loop
            GetSectionsEx = Ctr
        Else
            GetSectionsEx = 0
        End If
    End Function

    ''' <summary>
    ''' Returns the key's value, the default when the key is missing, or "" when that is empty too;
    ''' when unregistered it returns Nothing after the message.
    ''' </summary>
    Public Function GetString(ByRef sEntryName As String, _
                ByVal sDefaultValue As String) As String
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim nl As Short
            Dim sRet As String
            Dim sTemp As New Text.StringBuilder(255)
            nl = GetPrivateProfileString(m_CurSectionName, sEntryName, _
                                            sDefaultValue, sTemp, sTemp.Capacity, m_CurIniFileName)

            sRet = sTemp.ToString()

            ' nl is the count the API copied, so Left drops anything past it; a missing key with
            ' an empty default gives 0 and thus "".
            If nl Then
                GetString = Left(sRet, nl)
            Else
                GetString = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the key like GetString and then writes the result back, so after the call the key
    ''' always exists in the file with either its old value or the default.
    ''' </summary>
    Public Function GetSetString(ByRef sEntryName As String, _
                ByVal sDefaultValue As String) As String
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim sTemp As New Text.StringBuilder(255)
            Dim ret As String
            Dim Result As Short
            Result = GetPrivateProfileString(m_CurSectionName, sEntryName, _
                                              sDefaultValue, sTemp, sTemp.Capacity, m_CurIniFileName)

            ret = sTemp.ToString()

            If Result Then
                GetSetString = Left(ret, Result)
                PutString(sEntryName, Left(ret, Result))
            Else
                PutString(sEntryName, sDefaultValue)
                GetSetString = sDefaultValue
            End If
        End If
    End Function

    Public Sub IniFlushCache()
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            ' Passes the file name as an address through modUpgradeFunctions.StrPtr so the
            ' all-Integer overload can be used for the flush.
            WritePrivateProfileString(0, 0, 0, modUpgradeFunctions.StrPtr(m_CurIniFileName))
        End If
    End Sub

    ''' <summary>
    ''' Shown by each stateful private-file method when no file and section have been registered;
    ''' those methods then return their default value.
    ''' </summary>
    Private Sub IniNotReg()
        MsgBox("Προσοχή! Κάποιες παράμετροι πρόσβασης δεν έχουν οριστεί σωστά.", MsgBoxStyle.Critical, "Σφάλμα εγγραφής σε αρχείο INI")
    End Sub

    ''' <summary>
    ''' Must run before the stateful private-file methods; it stores the trimmed names and marks the
    ''' state registered.
    ''' </summary>
    Public Sub IniRegister(ByRef sIniFileName As String, _
               Optional ByRef sSectionName As String = "", _
               Optional ByRef BufferSize As Short = 0)
        m_CurSectionName = Trim(sSectionName)
        m_CurIniFileName = Trim(sIniFileName)
        m_PrivInitFlag = -1
        ' Zero or a negative size keeps the earlier buffer size.
        If BufferSize > 0 Then
            m_BufferSize = BufferSize
        End If
    End Sub

    ''' <summary>
    ''' Makes the given section current, then writes an empty section only when SectExist cannot
    ''' find it; an existing section returns True with no write.
    ''' </summary>
    Public Function CreateSection(ByRef sSectionName As String) As Boolean
        ' Not on the Short flag and the Boolean comparison combine bitwise, so the message appears
        ' only when both no registration exists and the file name is blank; registering only a
        ' file is enough to pass.
        If Not m_PrivInitFlag And _
           Trim(m_CurIniFileName) = "" Then
            IniNotReg()
        Else
            SetSection(sSectionName)
            If Not SectExist() Then
                Dim sTemp As String
                sTemp = ""
                CreateSection = CBool(WritePrivateProfileSection(sSectionName, sTemp, m_CurIniFileName))
            Else
                CreateSection = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Switches the current section and marks the state registered, letting one registered file be
    ''' used for several sections in turn.
    ''' </summary>
    Public Sub SetSection(ByRef sSectionName As String)
        If Not m_PrivInitFlag And _
           Trim(m_CurIniFileName) = "" Then
            IniNotReg()
        Else
            m_CurSectionName = Trim(sSectionName)
            m_PrivInitFlag = -1
        End If
    End Sub

    ''' <summary>
    ''' Stateless write that needs no registration and leaves the current file and section
    ''' untouched.
    ''' </summary>
    Public Sub IniWrite(ByRef SectionName As String, ByRef IniFileName As String, ByRef EntryName As String, ByVal NewVal As String)
        WritePrivateProfileString(SectionName, EntryName, NewVal, IniFileName)
    End Sub

    ''' <summary>
    ''' Returns the API result as Short: nonzero when the write succeeded, 0 on failure or when
    ''' unregistered.
    ''' </summary>
    Public Function PutString(ByRef sEntryName As String, _
               ByVal sValue As String) As Short
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        ElseIf sValue Is Nothing Then
            ' A Nothing value passes a null pointer, which deletes the key.
            PutString = WritePrivateProfileStringDelEntry(m_CurSectionName, sEntryName, 0, m_CurIniFileName)
        Else
            PutString = WritePrivateProfileString(m_CurSectionName, sEntryName, _
                                                  sValue, m_CurIniFileName)
        End If
    End Function

    ''' <summary>
    ''' Turns the value into text before writing, so values can be read back with GetValue.
    ''' </summary>
    Public Function PutValue(ByRef sEntryName As String, _
                            ByVal Value As Object) As Short
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim sValue As String
            Select Case VarType(Value)
                Case VariantType.String
                    sValue = Value
                Case VariantType.Short, VariantType.Integer, _
                     VariantType.Single, VariantType.Double
                    ' Str always writes "." as the decimal point and a leading space for
                    ' non-negative numbers, which Trim$ removes; 3.5 becomes "3.5".
                    sValue = Trim$(Str(Value))
                Case VariantType.Date
                    ' Dates go in the current culture's short date form, so reading them back with
                    ' CDate depends on the same culture.
                    sValue = VB6.Format(Value, "Short Date")
                Case VariantType.Boolean
                    If Value = True Then
                        sValue = "1"
                    Else
                        sValue = "0"
                    End If
                ' Any other type, including 64-bit Long and Decimal, writes nothing and returns 0.
                Case Else
                    Exit Function
            End Select
            PutValue = WritePrivateProfileString(m_CurSectionName, sEntryName, _
                                                 sValue, m_CurIniFileName)
        End If
    End Function

    ''' <summary>
    ''' Reads the key as text like GetString and then converts it to the type named by iVarType.
    ''' </summary>
    Public Function GetValue(ByRef sEntryName As String, _
                ByVal sDefaultValue As String, ByRef iVarType As VariantType) As Object
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim nl As Short
            Dim sRet As String
            Dim sTemp As New Text.StringBuilder(255)
            nl = GetPrivateProfileString(m_CurSectionName, sEntryName, _
                                            sDefaultValue, sTemp, sTemp.Capacity, m_CurIniFileName)

            sRet = sTemp.ToString()

            If nl Then
                sRet = Left(sRet, nl)
            Else
                sRet = ""
            End If
            Select Case iVarType
                Case VariantType.String
                    GetValue = sRet
                Case VariantType.Short
                    ' Val reads the leading number and stops at the first character it cannot use,
                    ' always with "." as the decimal point; "12abc" gives 12 and "" gives 0.
                    GetValue = Val(sRet)
                Case VariantType.Single
                    GetValue = Val(sRet)
                Case VariantType.Double
                    GetValue = Val(sRet)
                Case VariantType.Integer
                    GetValue = Val(sRet)
                Case VariantType.Date
                    ' CDate throws on text that is not a date, including the empty result of a
                    ' missing key.
                    GetValue = CDate(sRet)
                Case VariantType.Boolean
                    ' Only the exact text "0" is False, so a missing key with an empty default
                    ' comes back True.
                    If sRet = "0" Then GetValue = False Else GetValue = True
                Case VariantType.Array
                    Dim Test As String
                    Dim Ctr As Short
                    ' An empty value ends the function early, so an Array request for a missing
                    ' key returns Nothing.
                    If Len(sRet) = 0 Then Exit Function
                    Test = sRet
                    GetValue = ATokenC(Test, ",", Ctr)
                    ' When ATokenC reports one token the result is replaced by a one-element array
                    ' holding the whole text.
                    If Ctr = 1 Then GetValue = New Object() {sRet}
                Case Else
                    GetValue = sRet
            End Select
        End If
    End Function

    ''' <summary>
    ''' Reads, writes back and converts like GetValue, so the key always exists in the file after
    ''' the call with its old value or the default.
    ''' </summary>
    Public Function GetSetValue(ByRef sEntryName As String, _
                ByVal sDefaultValue As String, ByRef iVarType As VariantType) As Object
        If CBool(Not m_PrivInitFlag) Then
            IniNotReg()
        Else
            Dim nl As Short
            Dim sRet As String
            Dim Single1 As Single
            Dim Double1 As Double
            Dim sTemp As New Text.StringBuilder(255)

            nl = GetPrivateProfileString(m_CurSectionName, sEntryName, _
                                            sDefaultValue, sTemp, sTemp.Capacity, m_CurIniFileName)

            sRet = sTemp.ToString()

            If nl Then
                sRet = Left(sRet, nl)
                PutString(sEntryName, sRet)
            Else
                sRet = sDefaultValue
                PutString(sEntryName, sRet)
            End If
            Select Case iVarType
                Case VariantType.String
                    GetSetValue = sRet
                Case VariantType.Short
                    ' Unlike GetValue this uses CInt, CLng, CSng and CDbl, which follow the
                    ' current culture and throw on text that is not a number.
                    GetSetValue = CInt(sRet)
                Case VariantType.Single
                    ' Text with a "." goes through Val, so "2.5" is read as 2.5 whatever the
                    ' culture's decimal separator; other text goes through CSng.
                    If InStr(sRet, ".") Then
                        Single1 = Val(sRet)
                        GetSetValue = Single1
                    Else
                        GetSetValue = CSng(sRet)
                    End If
                Case VariantType.Double
                    If InStr(sRet, ".") Then
                        Double1 = Val(sRet)
                        GetSetValue = Double1
                    Else
                        GetSetValue = CDbl(sRet)
                    End If
                Case VariantType.Integer
                    GetSetValue = CLng(sRet)
                Case VariantType.Date
                    GetSetValue = CDate(sRet)
                Case VariantType.Boolean
                    If sRet = "0" Then GetSetValue = False Else GetSetValue = True
                Case VariantType.Array
                    Dim Test As String
                    Dim Ctr As Short
                    If Len(sRet) = 0 Then Exit Function
                    Test = sRet
                    GetSetValue = ATokenC(Test, ",", Ctr)
                    If Ctr = 1 Then GetSetValue = New Object() {sRet}
                Case Else
                    GetSetValue = sRet
            End Select
        End If
    End Function

    ''' <summary>
    ''' Checks whether the current section is among the file's sections, ignoring case.
    ''' </summary>
    Public Function SectExist() As Boolean
        '   Note that if no Win INI file is specified, WIN.INI is
        '   assumed.
        Dim sTest As String
        sTest = GetSections()
        If Len(sTest) = 0 Then
            SectExist = False
        Else
            ' The leading null lets the first name match the same null-name-null pattern; for
            ' sections A and B the search text is null, "A", null, "B", null, and the pattern for
            ' B is null, "B", null.
            sTest = Chr(0) & UCase(sTest)
            If InStr(sTest, Chr(0) & UCase(m_CurSectionName) & Chr(0)) Then
                SectExist = True
            Else
                SectExist = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes an INI comment from a line: a line starting with ";" becomes "", otherwise the text
    ''' before the first ";" is kept and trimmed, so "[Sect] ; note" gives "[Sect]".
    ''' </summary>
    Private Function StripComment(ByVal StrIn As String) As String
        Dim Loc As Short
        Loc = InStr(StrIn, ";")
        If Loc = 1 Then
            StripComment = ""
        Else
            If Loc > 1 Then StrIn = Left(StrIn, Loc - 1)
            StripComment = Trim(StrIn)
        End If
    End Function
    '--- PUBLIC WIN.INI PROCEDURES --------------------------------------------
    Public Sub WinClearEntry(ByRef sEntryName As String)
        ' Win methods test m_WinInitFlag, which is independent of the private-file registration.
        If CBool(Not m_WinInitFlag) Then
            WinIniNotReg()
        Else
            Const sSpace As String = ""
            ' Like ClearEntry, the key stays in WIN.INI with an empty value.
            WriteProfileString(m_CurWinSection, sEntryName, sSpace)
            WinIniChanged()
        End If
    End Sub

    Public Sub WinDeleteEntry(ByRef sEntryName As String)
        If CBool(Not m_WinInitFlag) Then
            WinIniNotReg()
        Else
            ' Deletes through the private-file API with the name "WIN.INI" rather than the
            ' WIN.INI-only calls.
            WritePrivateProfileStringDelEntry(m_CurWinSection, sEntryName, _
                                              0, "WIN.INI")
            WinIniChanged()
        End If
    End Sub

    Public Sub WinDeleteSection()
        If CBool(Not m_WinInitFlag) Then
            WinIniNotReg()
        Else
            ' Unregisters the Win state after removing the section, so further Win calls show the
            ' message until WinIniRegister runs again.
            WritePrivateProfileStringDelSect(m_CurWinSection, 0, 0, "WIN.INI")
            m_CurWinSection = ""
            m_WinInitFlag = 0
            WinIniChanged()
        End If
    End Sub

    Public Function WinGetSectEntries() As String
        If CBool(Not m_WinInitFlag) Then
            WinIniNotReg()
        Else
            Dim sTemp As String
            Dim nl As Short
            ' The buffer is a space-filled string sized BUFF_SIZE; nl + 1 keeps the null after the
            ' last key name, as in GetSectEntries.
            sTemp = Space(BUFF_SIZE)
            nl = GetProfileString(m_CurWinSection, 0, "", sTemp, Len(sTemp))
            WinGetSectEntries = Left(sTemp, nl + 1)
        End If
    End Function

    ''' <summary>
    ''' Lists WIN.INI sections by reading the file from the Windows directory line by line instead
    ''' of asking the API.
    ''' </summary>
    Public Function WinGetSections() As String
        Dim iRetSize As Short
        Dim sWindowDir As String
        Dim sTemp As String
        Dim iCount As Short
        Dim WinIniLoc As String

        sWindowDir = New String(Chr(0), 255)
        iRetSize = GetWindowsDirectory(sWindowDir, 255)
        ' GetWindowsDirectory returns the length copied, so Left drops the unused nulls of the
        ' 255-character buffer.
        WinIniLoc = Left(sWindowDir, iRetSize) & "\Win.Ini"
        iCount = FreeFile()
        ' Opening throws if the file is missing, and no handler is present to catch it.
        FileOpen(iCount, WinIniLoc, OpenMode.Input)
        Do Until EOF(iCount)
            sWindowDir = LineInput(iCount)
            sWindowDir = StripComment(sWindowDir)
            ' A line counts as a header only when "[" is the first character and the first "]" is
            ' the last, so "[a]b" is skipped.
            If InStr(sWindowDir, "[") = 1 And InStr(sWindowDir, "]") = Len(sWindowDir) Then
                sTemp = sTemp & Mid(sWindowDir, 2, Len(sWindowDir) - 2) & Chr(0)
            End If
        Loop
        FileClose(iCount)
        ' Adds a final null, or returns two nulls when no section was found, giving the same shape
        ' as GetSections so the shared parsing in WinGetSectionsEx and WinSectExist works.
        If Len(sTemp) Then
            WinGetSections = sTemp & Chr(0)
        Else
            WinGetSections = New String(Chr(0), 2)
        End If
    End Function

    Public Function WinGetSectionsEx( _
            ByRef sTable() As String) As Short
        Dim sSections As String
        Dim Ctr As Short
        sSections = WinGetSections()
        If Len(sSections) Then
            Do While Asc(sSections)
                ReDim Preserve sTable(Ctr)
                Dim iNullPos As Short
                iNullPos = InStr(sSections, Chr(0))
                sTable(Ctr) = Left(sSections, iNullPos - 1)
                sSections = Mid(sSections, iNullPos + 1)
                Ctr += 1
                If sSections = Chr(0) Or Len(sSections) = 0 Then Exit Do
            Loop
            WinGetSectionsEx = Ctr
        Else
            WinGetSectionsEx = 0
        End If
    End Function

    ''' <summary>
    ''' When the key is missing and the default is empty, nl is 0 and the result is Nothing, unlike
    ''' GetString, which returns "".
    ''' </summary>
    Public Function WinGetString(ByRef sEntryName As String, _
                ByVal sDefaultValue As String) As String
        If CBool(Not m_WinInitFlag) Then
            WinIniNotReg()
        Else
            Dim nl As Short
            Dim sTemp As String
            sTemp = Space(255)
            nl = GetProfileString(m_CurWinSection, sEntryName, _
                                         sDefaultValue, sTemp, Len(sTemp))
            If nl Then
                WinGetString = Left(sTemp, nl)
            End If
        End If
    End Function

    Private Sub WinIniChanged()
        ' Broadcasts the section name so that running windows can reload the changed WIN.INI
        ' settings; every Win write and delete calls it.
        SendMessageString(HWND_BROADCAST, WM_WININICHANGE, 0, m_CurWinSection)
    End Sub

    Public Sub WinIniFlushCache()
        WriteProfileString(0, 0, 0)
    End Sub

    Private Sub WinIniNotReg()
        MsgBox("[Section] Not Registered in Win.Ini!", MsgBoxStyle.Critical, "IniFile Logic Error")
    End Sub

    ''' <summary>
    ''' Must run before the Win methods; it stores the trimmed section and marks the Win state
    ''' registered.
    ''' </summary>
    Public Sub WinIniRegister(ByRef sSectionName As String)
        m_CurWinSection = Trim(sSectionName)
        m_WinInitFlag = -1
    End Sub

    Public Function WinPutString(ByRef sEntryName As String, _
               ByVal sValue As String) As Short
        If CBool(Not m_WinInitFlag) Then
            WinIniNotReg()
        Else
            ' Returns nonzero when the write succeeded; the change broadcast follows either way.
            WinPutString = WriteProfileString(m_CurWinSection, sEntryName, _
                                                            sValue)
            WinIniChanged()
        End If
    End Function

    ''' <summary>
    ''' Same null-delimited search as SectExist, but over sections read from WIN.INI, and it returns
    ''' -1 or 0 as Short instead of Boolean.
    ''' </summary>
    Public Function WinSectExist() As Short
        Dim sTest As String
        sTest = WinGetSections()
        If Len(sTest) = 0 Then
            WinSectExist = 0
        Else
            sTest = Chr(0) & UCase(sTest)
            If InStr(sTest, Chr(0) & UCase(m_CurWinSection) & Chr(0)) Then
                WinSectExist = -1
            Else
                WinSectExist = 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Needs no registration, so with no file set it queries whatever m_CurIniFileName holds.
    ''' </summary>
    Public Function GetSections() As String
        Dim nchars As Integer
        Dim sTemp As String

        sTemp = New String(Chr(0), BUFF_SIZE)
        ' nchars is the count copied; for sections A and B Left keeps "A", null, "B", null.
        nchars = GetPrivateProfileStringSections(0, 0, "", sTemp, Len(sTemp), m_CurIniFileName)
        If nchars > 0 Then
            GetSections = Left(sTemp, nchars)
        Else
            ' An empty or unreadable file yields two nulls, which the callers read as an empty
            ' list.
            GetSections = New String(Chr(0), 2)
        End If
    End Function

    Private Sub Class_Initialize_Renamed()
        m_BufferSize = BUFF_SIZE
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Stateless read of one key with the same 255-character limit and empty-result rule as
    ''' GetString.
    ''' </summary>
    Public Function GetQuickString(ByRef sCurIniFileName As String, ByRef sCurSectionName As String, ByRef sEntryName As String, ByVal sDefaultValue As String) As String
        Dim nl As Short
        Dim sRet As String
        Dim sTemp As New Text.StringBuilder(255)
        nl = GetPrivateProfileString(sCurSectionName, sEntryName, _
                                        sDefaultValue, sTemp, sTemp.Capacity, sCurIniFileName)

        sRet = sTemp.ToString()

        If nl Then
            Return Left(sRet, nl)
        Else
            Return ""
        End If
    End Function

    Public Function PutQuickString(ByRef sCurIniFileName As String, ByRef sCurSectionName As String, ByRef sEntryName As String, ByVal sValue As String) As Boolean
        Return (WritePrivateProfileString(sCurSectionName, sEntryName, _
                                              sValue, sCurIniFileName))

    End Function

    ''' <summary>
    ''' sEntries must be "key=value" strings separated by nulls; the API replaces the section's keys
    ''' with them.
    ''' </summary>
    Public Function PutQuickSection(ByRef sCurIniFileName As String, ByRef sCurSectionName As String, ByRef sEntries As String) As Boolean
        Return WritePrivateProfileSection(sCurSectionName, sEntries, sCurIniFileName)
    End Function

    ''' <summary>
    ''' Entries of the current section: sTable(0, i) holds the name, sTable(1, i) its value. Returns
    ''' the count.
    ''' </summary>
    Public Function GetSectEntriesEx(ByRef sTable(,) As String) As Short
        ' GetSectEntries shows the message and returns Nothing when unregistered, so the loop
        ' never runs and the count is 0.
        Dim sEntries As String
        Dim Ctr As Short
        Dim iNullPos As Integer
        sEntries = GetSectEntries()
        Do While Len(sEntries) > 0
            ' A leading null marks the end of the list, because GetSectEntries keeps one trailing
            ' null.
            If Asc(sEntries) = 0 Then Exit Do
            iNullPos = InStr(sEntries, Chr(0))
            ' When no null remains, the rest of the text is taken as the last name.
            If iNullPos = 0 Then iNullPos = Len(sEntries) + 1
            ' Only the last dimension can grow with Preserve, so the table is laid out as (field,
            ' index) rather than (index, field).
            ReDim Preserve sTable(1, Ctr)
            sTable(0, Ctr) = Left(sEntries, iNullPos - 1)
            ' Each value costs one more API read through GetString, so values longer than its
            ' 255-character buffer are cut off.
            sTable(1, Ctr) = GetString(sTable(0, Ctr), "")
            sEntries = Mid(sEntries, iNullPos + 1)
            Ctr += 1
        Loop
        GetSectEntriesEx = Ctr
    End Function
End Class

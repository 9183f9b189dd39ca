' Keeps up to two strings for each integer handle and finds entries by handle or by their text.
' m_Handles and the second index of m_StreamData share one 1-based position, and m_maxStream
' counts the used positions. Every handle lookup goes through prgSxd4.FindLongInLongArr over that
' used range. Push functions add or fill entries, Pop and Get functions read them without removing
' them, DeleteData closes the gap it leaves, and SaveData writes entries to an open file in an
' order the caller gives. With Enabled False, most calls return False, 0 or no text and change
' nothing.
Option Strict Off
Option Explicit On

Friend Class cStrStream

    ''' <summary>
    ''' Row 0 holds plain text, which the key searches compare. Row 1 holds text that began with
    ''' Chr(1).
    ''' </summary>
    Private m_StreamData(,) As String
    ''' <summary>
    ''' Count of used entries. It is also the last used index, since index 0 is never filled.
    ''' </summary>
    Private m_maxStream As Integer
    Private m_Handles() As Integer
    ''' <summary>
    ''' Upper row index of m_StreamData; New sets it to 1.
    ''' </summary>
    Private m_StrDim As Short
    Private m_Enabled As Boolean
    Private m_BufferLen As Integer
    ''' <summary>
    ''' Each resize leaves this many spare slots past the index asked for.
    ''' </summary>
    Private Const c_BufferSize As Integer = 20000

    Public Property Enabled() As Boolean
        Get
            Enabled = m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property

    Public ReadOnly Property MaxItems() As Integer
        Get
            MaxItems = m_maxStream
        End Get
    End Property

    ''' <summary>
    ''' Overwrites row 0 of an existing entry only. An unknown or zero handle, an empty store or a
    ''' run-time error gives False and adds nothing.
    ''' </summary>
    Public Function ReplaceData(ByRef lHandle As Integer, ByRef v As String) As Boolean
        Dim lIndex As Integer
    
        On Error GoTo L0
        If Not Enabled Then
            Exit Function
        End If
        If lHandle = 0 Or m_maxStream = 0 Then
            Exit Function
        End If
        If Not prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
            Exit Function
        End If
        m_StreamData(0, lIndex) = v
        ReplaceData = True
    
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' Reuses the entry when lHandle is already stored and appends one otherwise. Only the row
    ''' chosen below is written, so the other row keeps its text.
    ''' </summary>
    Public Function PushData(ByRef lHandle As Integer, ByRef v As String) As Boolean
        Dim lIndex As Integer
    
        On Error GoTo L0

        If Not Enabled Then
            Exit Function
        End If

        If lHandle = 0 Then
            Exit Function
        End If

        If m_maxStream <> 0 Then
            If Not prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
                m_maxStream = m_maxStream + 1
                lIndex = m_maxStream
                RedimData(lIndex)
            End If
        Else
            m_maxStream = 1
            lIndex = 1
            RedimData(lIndex)
        End If

        m_Handles(lIndex) = lHandle

        ' A leading Chr(1) sends v to row 1, which PopBlockData reads. Anything else, an empty
        ' string included, goes to row 0.
        If InStr(v, Chr(1)) = 1 Then
            m_StreamData(1, lIndex) = v
        Else
            m_StreamData(0, lIndex) = v
        End If

        PushData = True
    
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' Makes index lCnt usable. For lCnt 1, or when LibGen.UboundLngX reports 0 for m_Handles, both
    ''' arrays are created afresh with c_BufferSize slots and old contents are dropped. When lCnt is
    ''' past the upper bound, they grow to lCnt + c_BufferSize with contents kept, so bound 20000
    ''' and lCnt 20001 give 40001.
    ''' </summary>
    Private Sub RedimData(ByRef lCnt As Integer)
        If m_BufferLen = 0 Then m_BufferLen = c_BufferSize
        ' the first Redimming
        If lCnt = 1 Or LibGen.UboundLngX(m_Handles) = 0 Then
            m_BufferLen = c_BufferSize
            ReDim m_StreamData(m_StrDim, m_BufferLen)
            ReDim m_Handles(m_BufferLen)
        ElseIf lCnt > LibGen.UboundLngX(m_Handles) Then
            ' Redimming again if needed
            m_BufferLen = lCnt + c_BufferSize
            ' ReDim Preserve can change only the last dimension, which is why entries are the
            ' second index.
            ReDim Preserve m_StreamData(m_StrDim, m_BufferLen)
            ReDim Preserve m_Handles(m_BufferLen)
        End If
    End Sub

    ''' <summary>
    ''' Always appends, even when lHandle is already stored, so one handle can occupy two entries.
    ''' Which one a lookup finds is up to FindLongInLongArr.
    ''' </summary>
    Public Function PushNewData(ByRef lHandle As Integer, ByRef v As String) As Boolean
        Dim lIndex As Integer
    
        On Error GoTo L0

        If Not Enabled Then
            Exit Function
        End If

        If lHandle = 0 Then
            Exit Function
        End If

        m_maxStream = m_maxStream + 1
        lIndex = m_maxStream
        RedimData(lIndex)
        m_Handles(lIndex) = lHandle

        If InStr(v, Chr(1)) = 1 Then
            m_StreamData(1, lIndex) = v
        Else
            m_StreamData(0, lIndex) = v
        End If

        PushNewData = True
    
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' Reads row 0 without removing the entry. v is emptied first, so a False result leaves it
    ''' empty.
    ''' </summary>
    Public Function PopData(ByRef lHandle As Integer, ByRef v As String) As Boolean
        Dim lIndex As Integer
    
        On Error GoTo L0

        v = ""

        If Not Enabled Then
            Exit Function
        End If

        If lHandle = 0 Then
            Exit Function
        End If

        If m_maxStream = 0 Then
            Exit Function
        End If

        If Not prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
            Exit Function
        End If

        v = m_StreamData(0, lIndex)
        PopData = True
    
        Exit Function

L0:
    End Function

    Public Function PopBlockData(ByRef lHandle As Integer, ByRef v As String) As Boolean
        Dim lIndex As Integer
    
        On Error GoTo L0

        v = ""

        If Not Enabled Then
            Exit Function
        End If

        If lHandle = 0 Then
            Exit Function
        End If

        If m_maxStream = 0 Then
            Exit Function
        End If

        If Not prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
            Exit Function
        End If

        v = m_StreamData(1, lIndex)
        PopBlockData = True
    
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' Example: with 5 entries and the handle at index 2, entries 3 to 5 move to 2 to 4, slot 5 is
    ''' cleared and the count becomes 4.
    ''' </summary>
    Public Function DeleteData(ByRef lHandle As Integer) As Boolean
        Dim lIndex As Integer
        Dim sTmp As Short
        Dim i As Short
        Dim j As Integer
    
        On Error GoTo L0

        If Not Enabled Then
            Exit Function
        End If

        If lHandle = 0 Then
            Exit Function
        End If

        If m_maxStream = 0 Then
            Exit Function
        End If

        If Not prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
            Exit Function
        End If
        ' Later entries move down one place so the order is kept, the freed last place is
        ' cleared and the count is lowered.
        For j = lIndex To m_maxStream - 1
            For i = 0 To m_StrDim
                m_StreamData(i, j) = m_StreamData(i, j + 1)
            Next i
            m_Handles(j) = m_Handles(j + 1)
        Next j
        For i = 0 To m_StrDim
            m_StreamData(i, m_maxStream) = Nothing
        Next i
        m_Handles(m_maxStream) = 0
        m_maxStream = m_maxStream - 1
        DeleteData = True
    
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' Afterwards the next push recreates the arrays, since RedimData is then called with 1.
    ''' </summary>
    Public Function DeleteAllData() As Boolean
        If Enabled Then
            m_StreamData = Nothing
            m_Handles = Nothing
            m_maxStream = 0
        End If

    End Function

    Public Function ExistData(ByRef lHandle As Integer) As Boolean
        Dim lIndex As Integer
    
        On Error GoTo L0

        If Not Enabled Then
            Exit Function
        End If

        If lHandle = 0 Then
            Exit Function
        End If

        If m_maxStream = 0 Then
            Exit Function
        End If

        If Not prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
            Exit Function
        End If

        ExistData = True
    
        Exit Function

L0:
    End Function

    Public Function ExistStream() As Boolean
        ' True while at least one entry is stored.
        If m_maxStream <> 0 Then ExistStream = True
    End Function

    ''' <summary>
    ''' File layout on the open file number iFr: first the handle count, then m_StrDim if the count
    ''' is not 0. Then, for each caller handle in order and each row, the text length is written,
    ''' followed by the text when that length is not 0.
    ''' </summary>
    Public Function SaveData(ByRef iFr As Short, ByRef lExistHandles() As Integer) As Boolean
        Dim i As Short
        Dim j As Integer
        Dim lLen As Integer
        Dim lIndex As Integer
    
        On Error GoTo L0

        If Not Enabled Then
            Exit Function
        End If

        lLen = LibGen.UboundLngX(lExistHandles)
        FilePut(iFr, lLen)

        If lLen = 0 Then
            GoTo Exitt
        End If

        FilePut(iFr, m_StrDim)

        ' The For bound is fixed when the loop starts, so reusing lLen for text lengths inside
        ' does not change how many handles are written.
        For j = 1 To lLen
            If prgSxd4.FindLongInLongArr(lExistHandles(j), m_Handles, lIndex, m_maxStream) Then
                For i = 0 To m_StrDim
                    lLen = Len(m_StreamData(i, lIndex))
                    FilePut(iFr, lLen)
                    If lLen <> 0 Then
                        FilePut(iFr, m_StreamData(i, lIndex), , False)
                    End If
                Next i
            Else
                ' A handle without data still takes its place, as empty strings.
                lLen = 0
                For i = 0 To m_StrDim
                    FilePut(iFr, lLen)
                Next i
            End If
        Next j

Exitt:
        SaveData = True
    
        Exit Function

L0:
    End Function

    ''' <summary>
    ''' Compares row 0 with sKey, ignoring case and outer spaces, so " abc " matches "ABC". Matches
    ''' fill lHandles from index 1 in store order, the array is cut to their count and the count is
    ''' returned. When the store is disabled, lHandles is left as passed.
    ''' </summary>
    Public Function GetHandlesByKey(ByRef sKey As String, ByRef lHandles() As Integer) As Integer
        ' Purpose: Returns all those handles whose text entities are
        '          equal to sKey (GetHandlesByKey)
        ' History: original 1995

        Dim j As Integer
        Dim i As Integer
        Dim sTmp As String

        If Not Enabled Then Exit Function

        sTmp = UCase(Trim(sKey))

        If m_maxStream Then
            ReDim lHandles(m_maxStream)
            For j = 1 To m_maxStream
                If UCase(Trim(m_StreamData(0, j))) = sTmp Then
                    i = i + 1
                    lHandles(i) = m_Handles(j)
                End If
            Next j
            ReDim Preserve lHandles(i)
        Else
            ReDim lHandles(0)
        End If

        GetHandlesByKey = i
    End Function


    ''' <summary>
    ''' Same result layout as GetHandlesByKey. Here an entry matches when FindWordInString finds
    ''' sString in its trimmed row 0, as a substring or as a space-bounded word, with case ignored
    ''' unless fMatchCase is set.
    ''' </summary>
    Public Function FindHandlesArrByKey(ByRef sString As String, ByRef lHandles() As Integer, Optional ByRef fFindWholeWordOnly As Boolean = False, Optional ByRef fMatchCase As Boolean = False) As Integer
        ' Purpose: find the handles which contains the entities that match
        '          the specified sString (FindHandlesArrByKey)
        ' Dependencies: FindWordInString

        Dim k As Integer
        Dim iStart As Short
        Dim sWord As String
        Dim sString1 As String
        Dim iOccs As Integer 'occurences

        If Not Enabled Then Exit Function

        If m_maxStream Then
            ReDim lHandles(m_maxStream)
            For k = 1 To m_maxStream
                iStart = 1
                sString1 = Trim(m_StreamData(0, k))
                sWord = sString
                If FindWordInString(iStart, sString1, sWord, fFindWholeWordOnly, fMatchCase) Then
                    iOccs = iOccs + 1
                    lHandles(iOccs) = m_Handles(k)
                End If
            Next k
            ReDim Preserve lHandles(iOccs)
        Else
            ReDim lHandles(0)
        End If

        FindHandlesArrByKey = iOccs
    End Function
    ''' <summary>
    ''' A handle value above the current capacity first grows the arrays to at least that value,
    ''' treating the handle as an index. No text is returned when the store is disabled or the
    ''' handle is 0 or not stored.
    ''' </summary>
    Public Function GetHandleKey(ByRef lHandle As Integer) As String
        Dim lIndex As Integer

        If Enabled Then
            ' this handle no longer exists so redimension data arrays
            If lHandle > LibGen.UboundLngX(m_Handles) And lHandle > 0 Then
                RedimData(lHandle)
            End If
            If lHandle <> 0 And m_maxStream <> 0 Then
                If prgSxd4.FindLongInLongArr(lHandle, m_Handles, lIndex, m_maxStream) Then
                    GetHandleKey = m_StreamData(0, lIndex)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Changes row 0 through ReplaceData after the same growth as GetHandleKey, so an unknown
    ''' handle is not added and gives False.
    ''' </summary>
    Public Function SetHandleKey(ByRef lHandle As Integer, ByRef sNewKey As String) As Boolean

        ' this handle no longer exists so redimension data arrays
        If lHandle > LibGen.UboundLngX(m_Handles) And lHandle > 0 Then
            RedimData(lHandle)
        End If
        SetHandleKey = ReplaceData(lHandle, sNewKey)

    End Function
    ''' <summary>
    ''' Uses the same matching rules as GetHandlesByKey, for a list of keys read from index 1. Exit
    ''' For stops at the first key that matches, so an entry matching both keys A and a is listed
    ''' once. Results follow store order, not key order.
    ''' </summary>
    Public Function GetHandlesArrByKeyArr(ByRef sKeys() As String, ByRef lHandles() As Integer) As Integer
        Dim j As Integer
        Dim i As Integer
        Dim k As Integer
        Dim lKeyCount As Integer
        Dim sTmp As String

        ' count number of items being looked for
        lKeyCount = LibGen.UboundStrX(sKeys)

        If Not Enabled Then Exit Function

        If m_maxStream <> 0 And lKeyCount <> 0 Then
            ReDim lHandles(m_maxStream)
            For j = 1 To m_maxStream
                For k = 1 To lKeyCount
                    sTmp = UCase(Trim(sKeys(k)))
                    If UCase(Trim(m_StreamData(0, j))) = sTmp Then
                        i = i + 1
                        lHandles(i) = m_Handles(j)
                        Exit For
                    End If
                Next k
            Next j
            ReDim Preserve lHandles(i)
        Else
            ReDim lHandles(0)
        End If

        GetHandlesArrByKeyArr = i
    End Function


    ''' <summary>
    ''' sKeys(j) receives the row 0 text for lHandles(j), or no text for a handle not stored, so
    ''' both arrays stay aligned by index.
    ''' </summary>
    Public Function GetKeyArrByHandlesArr(ByRef lHandles() As Integer, ByRef sKeys() As String) As Boolean
        Dim j As Integer
        Dim lLen As Integer

        lLen = LibGen.UboundLngX(lHandles)

        If Not Enabled Then Exit Function

        If lLen Then
            ReDim sKeys(lLen)
            For j = 1 To lLen
                sKeys(j) = GetHandleKey(lHandles(j))
            Next j
            GetKeyArrByHandlesArr = True
        Else
            ReDim sKeys(0)
        End If
    End Function
    ''' <summary>
    ''' Looks for sWord in sString from iStart, where 0 is read as 1, upper-casing both unless
    ''' fMatchCase is set. Plain mode takes the first occurrence and moves iStart one past its
    ''' position, so a later call can find overlapping matches. Whole-word mode succeeds when the
    ''' strings are equal, or when the first occurrence from iStart has a space or a string edge on
    ''' each side: CAT in THE CAT matches, but CA does not.
    ''' </summary>
    Private Function FindWordInString(ByRef iStart As Short, ByVal sString As String, ByVal sWord As String, Optional ByRef fFindWholeWordOnly As Boolean = False, Optional ByRef fMatchCase As Boolean = False, Optional ByRef iPosFound As Short = 0, Optional ByRef iLenFound As Short = 0) As Boolean
        ' Purpose: look in sString for any occurences of sWord (FindWordInString)

        Dim sPrevChar As String
        Dim sNextChar As String

        If Len(sString) = 0 Or Len(sWord) = 0 Then Exit Function

        If iStart = 0 Then iStart = 1
        If iStart > Len(sString) Then Exit Function

        If Not fMatchCase Then
            sString = UCase(sString)
            sWord = UCase(sWord)
        End If
        If Len(sString) < Len(sWord) Then Exit Function

        ' get the location of sword
        If Not fFindWholeWordOnly Then
            iPosFound = InStr(iStart, sString, sWord)
            If iPosFound = 0 Then Exit Function

            iLenFound = Len(sWord)
            iStart = iPosFound + 1
            FindWordInString = True
            Exit Function
        End If

        If fFindWholeWordOnly Then
            If sString = sWord Then
                iLenFound = Len(sWord)
                iStart = iPosFound + iLenFound
                FindWordInString = True
                Exit Function
            End If

            iPosFound = InStr(iStart, sString, sWord)
            If iPosFound = 0 Then Exit Function

            iLenFound = Len(sWord)

            If iPosFound > 1 Then
                sPrevChar = Mid(sString, iPosFound - 1, 1)
            Else
                sPrevChar = " "
            End If
            If (iPosFound + iLenFound) <= Len(sString) Then
                sNextChar = Mid(sString, iPosFound + iLenFound, 1)
            Else
                sNextChar = " "
            End If

            If sPrevChar = " " And sNextChar = " " Then
                iStart = iPosFound + iLenFound
                FindWordInString = True
                Exit Function
            Else
                iPosFound = 0
            End If

        End If

    End Function
    ''' <summary>
    ''' Starts empty and enabled, with two rows per entry; the first push creates the arrays.
    ''' </summary>
    Public Sub New()
        m_maxStream = 0
        m_StrDim = 1
        Enabled = True
    End Sub

End Class

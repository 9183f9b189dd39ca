' Keeps a growable set of slots, each made of a string ID, an Object value and a MemField record,
' held in three parallel 1-based arrays whose slot 0 stays unused. Writers fill slots and readers
' look them up. Deleting only disables a slot, so positions stay stable until DeleteAllData or a
' save and reload. A lookup first tries the numeric key in m_Indexes when NumericIndex is set;
' otherwise it scans with IsEquId, where an ID ending in Chr(0) matches as a group prefix. The
' save methods write a count followed by field/value pairs for enabled slots, which LoadData reads
' back, and an existence check runs as OpenExistCheck, then PushExistCheck per ID, then
' DoExistCheck.
Option Strict Off
Option Explicit On

Friend Class cMemStream
    ''' <summary>
    ''' Zero means not yet set, and the avIndex getter then fills it from o_index.
    ''' </summary>
    Private m_Index As Integer
    ''' <summary>
    ''' Slot n of m_StreamData, m_Fields and m_Indexes belongs to the same item. Only slots 1 to
    ''' m_maxStream are in use, though the arrays may be allocated larger.
    ''' </summary>
    Private m_StreamData() As Object
    ''' <summary>
    ''' Numeric key per slot from GetLong. It is zero when NumericIndex is 0, when the ID fits no
    ''' key form, or after the slot is deleted.
    ''' </summary>
    Private m_Indexes() As Integer

    ''' <summary>
    ''' Count of used slots, disabled ones included. Only DeleteAllData and LoadData set it to
    ''' something other than one more than before.
    ''' </summary>
    Private m_maxStream As Integer
    Private m_Fields() As MemField
    Private m_ExtraMemData As Object
    ''' <summary>
    ''' Chooses how GetLong builds a key: 0 turns numeric lookup off, 1 uses Val of the ID, 2 uses
    ''' the bracketed hex form, and any other value gives key 0.
    ''' </summary>
    Private m_NumericIndex As Integer 'For Fetch faster...
    ''' <summary>
    ''' Upper bound the arrays were last redimensioned to by RedimData.
    ''' </summary>
    Private m_BufferLen As Integer
    ''' <summary>
    ''' Uppercased IDs collected between OpenExistCheck and DoExistCheck, 1-based, with CheckCount
    ''' as the used count.
    ''' </summary>
    Private CheckIdArr() As String
    Private CheckCount As Integer

    Private Const c_BufferSize As Integer = 20000

    Public Function GetID(ByRef i As Integer) As String
        ' Past m_maxStream the result is never assigned, so the function returns Nothing.
        If i <= m_maxStream Then
            GetID = m_Fields(i).msId
        End If
    End Function

    Public Property avIndex() As Integer
        Get
            ' A zero index is replaced by o_index on read, so 0 can never be read back through
            ' this property.
            If m_Index = 0 Then
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property
    Public Property NumericIndex() As Integer
        Get
            NumericIndex = m_NumericIndex
        End Get
        Set(ByVal Value As Integer)
            m_NumericIndex = Value
        End Set
    End Property
    Public Property ExtraMemData() As Object
        Get
            ExtraMemData = m_ExtraMemData
        End Get
        Set(ByVal Value As Object)
            m_ExtraMemData = Value
        End Set
    End Property
    Public ReadOnly Property MaxItems() As Integer
        Get
            MaxItems = m_maxStream
        End Get
    End Property
    Public Sub OpenExistCheck()
        ' Must run before PushExistCheck, which writes into this array.
        ReDim CheckIdArr(500)
        CheckCount = 0
    End Sub

    Public Sub PushExistCheck(ByRef sId As String)
        ' Entries are stored uppercased and compared with the uppercased ID, so IDs that differ
        ' only in case are kept once. For example, pushing "ab" then "AB" leaves CheckCount at 1.
        If CheckCount Then
            Dim i As Integer
            For i = 1 To CheckCount
                If CheckIdArr(i) = UCase(sId) Then
                    Exit Sub
                End If
            Next i
        End If
        CheckCount = CheckCount + 1
        ' Grows in steps of 500 once the next position passes the upper bound, keeping the earlier
        ' entries.
        If CheckCount > UboundStrX(CheckIdArr) Then
            ReDim Preserve CheckIdArr(UboundStrX(CheckIdArr) + 500)
        End If
        CheckIdArr(CheckCount) = UCase(sId)
    End Sub
    Public Sub DoExistCheck(ByRef fNotAllExist As Boolean)
        Dim sId As String, i As Integer, lExisting As Integer

        ReDim Preserve CheckIdArr(CheckCount)
        fNotAllExist = False
        ' Every slot is disabled first and each collected ID is then re-enabled, so afterwards the
        ' enabled slots are those the pushed IDs reach. lExisting counts pushed IDs, whether or
        ' not SetEnabledData found them.
        If DisableAll() Then
            For i = 1 To CheckCount
                sId = CheckIdArr(i)
                SetEnabledData(sId, True)
                lExisting = lExisting + 1
            Next i
        End If
        ' For example, with m_maxStream 5, five pushed IDs give False and three give True;
        ' disabled slots still count in m_maxStream.
        If lExisting <> m_maxStream Then
            fNotAllExist = True
        Else
            fNotAllExist = False
        End If
        ' The list is released, so OpenExistCheck is needed again before the next round.
        CheckIdArr = Nothing
        CheckCount = 0
    End Sub
    Public Function AddData(ByRef sId As String, ByRef v As Object) As Boolean
        ' The ID that allready exist.
        ' i.e someone adds so more info to his id
        ' but with the same id as before....
        Dim lIndex As Integer

        On Error GoTo ExitErr
        If Len(sId) = 0 Then Exit Function
        ' An existing ID accepts only further string data, which is appended to its value. A
        ' non-string value returns False and changes nothing. The slot is re-enabled even if it
        ' was disabled, and mLen grows by the LenB of the new piece.
        If FindInLong(sId, lIndex) Then
            If lIndex Then
                If VarType(v) <> VariantType.String Then
                    Exit Function
                Else
                    m_Fields(lIndex).mType = VarType(v)
                    m_Fields(lIndex).mLen = LenB(v) + m_Fields(lIndex).mLen
                    m_StreamData(lIndex) = m_StreamData(lIndex) & v
                    m_Fields(lIndex).mEnabled = True
                    m_Indexes(lIndex) = GetLong(sId)
                    AddData = True
                    Exit Function
                End If
            End If
        Else
            ' Without a key hit, this scan needs an exact ID match rather than the IsEquId group
            ' rule. A new slot is appended only when no slot matches.
            For lIndex = 1 To m_maxStream
                If Len(sId) = Len(m_Fields(lIndex).msId) Then
                    If sId = m_Fields(lIndex).msId Then
                        If VarType(v) <> VariantType.String Then
                            Exit Function
                        Else
                            m_Fields(lIndex).mType = VarType(v)
                            m_Fields(lIndex).mLen = LenB(v) + m_Fields(lIndex).mLen
                            m_StreamData(lIndex) = m_StreamData(lIndex) & v
                            m_Fields(lIndex).mEnabled = True
                            m_Indexes(lIndex) = GetLong(sId)
                            AddData = True
                            Exit Function
                        End If
                    End If
                End If
            Next lIndex
        End If
        AddData = PushNewData(sId, v)
        Exit Function
ExitErr:
    End Function
    Public Function ReplaceData(ByRef sId As String, ByRef v As Object) As Boolean
        Dim lIndex As Integer
        On Error GoTo ExitErr
        If Len(sId) = 0 Then Exit Function
        ' Overwrites the whole value, of any type, in the first slot whose ID matches exactly and
        ' re-enables it. An unknown ID returns False and adds nothing.
        For lIndex = 1 To m_maxStream
            If Len(sId) = Len(m_Fields(lIndex).msId) Then
                If sId = m_Fields(lIndex).msId Then
                    m_Fields(lIndex).mType = VarType(v)
                    m_Fields(lIndex).mLen = LenB(v)
                    m_StreamData(lIndex) = v
                    m_Indexes(lIndex) = GetLong(sId)
                    m_Fields(lIndex).mEnabled = True
                    ReplaceData = True
                    Exit Function
                End If
            End If
        Next lIndex
        Exit Function
ExitErr:
    End Function
    Public Function PushData(ByRef sId As String, ByRef v As Object) As Boolean
        Dim lIndex As Integer
        On Error GoTo ExitErr
        If Len(sId) = 0 Then Exit Function
        If FindInLong(sId, lIndex) Then
            ' Only an enabled match is overwritten. For a disabled match control falls through and
            ' appends a second slot with the same ID.
            If lIndex <> 0 And m_Fields(lIndex).mEnabled Then
                m_Fields(lIndex).mType = VarType(v)
                m_Fields(lIndex).mLen = LenB(v)
                m_StreamData(lIndex) = v
                PushData = True
                Exit Function
            End If
        Else
            For lIndex = 1 To m_maxStream
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    m_Fields(lIndex).mType = VarType(v)
                    m_Fields(lIndex).mLen = LenB(v)
                    m_StreamData(lIndex) = v
                    PushData = True
                    Exit Function
                End If
            Next lIndex
        End If
        m_maxStream = m_maxStream + 1
        lIndex = m_maxStream
        RedimData(lIndex)
        m_Indexes(lIndex) = GetLong(sId)
        m_Fields(lIndex).mEnabled = True
        m_Fields(lIndex).msId = Trim$(sId)
        m_Fields(lIndex).mType = VarType(v)
        m_Fields(lIndex).mLen = LenB(v)
        m_StreamData(lIndex) = v
        PushData = True
        Exit Function
ExitErr:

    End Function
    ''' <summary>
    ''' Appends with no duplicate check, so an ID that already exists ends up in two slots. The
    ''' stored ID is trimmed, but the key comes from the untrimmed ID.
    ''' </summary>
    Public Function PushNewData(ByRef sId As String, ByRef v As Object) As Boolean
        Dim lIndex As Integer
        On Error GoTo ExitErr

        If Len(sId) = 0 Then Exit Function
        m_maxStream = m_maxStream + 1
        lIndex = m_maxStream
        RedimData(lIndex)
        m_Indexes(lIndex) = GetLong(sId)
        m_Fields(lIndex).mEnabled = True
        m_Fields(lIndex).msId = Trim$(sId)
        m_Fields(lIndex).mType = VarType(v)
        m_Fields(lIndex).mLen = LenB(v)
        m_StreamData(lIndex) = v
        PushNewData = True

        Exit Function
ExitErr:

    End Function
    ''' <summary>
    ''' Receives the number of the slot about to be written. Slot 1 starts a fresh store: the arrays
    ''' are recreated at c_BufferSize and earlier content is dropped. Later, once lCnt passes the
    ''' bound, they grow to lCnt + c_BufferSize with content kept; for example, a bound of 20000 and
    ''' lCnt 20001 give 40001.
    ''' </summary>
    Private Sub RedimData(ByRef lCnt As Integer)
        If m_BufferLen = 0 Then
            m_BufferLen = c_BufferSize
        End If
        If lCnt = 1 Or UboundLngX(m_Indexes) = 0 Then
            m_BufferLen = c_BufferSize
            ReDim m_Fields(m_BufferLen)
            ReDim m_StreamData(m_BufferLen)
            ReDim m_Indexes(m_BufferLen)
        Else
            If lCnt > UboundLngX(m_Indexes) Then
                m_BufferLen = lCnt + c_BufferSize
                ReDim Preserve m_Fields(m_BufferLen)
                ReDim Preserve m_StreamData(m_BufferLen)
                ReDim Preserve m_Indexes(m_BufferLen)
            End If
        End If
    End Sub
    Private Function GetLong(ByRef sId As String) As Integer
        ' Get rid og 0-term and retun as a long...
        Dim Pos As Integer

        If NumericIndex = 0 Then
            Exit Function
        End If
        On Error GoTo ExitErr
        Pos = InStr(sId, "~")
        ' Form 2 needs a "~" past position 2 and both brackets. The hex text from position 2 up to
        ' the "~" is reduced by 1 and multiplied by 64000, and the hex text between the "~" and
        ' the last character is added. For example, "[3~1A]" gives (3 - 1) * 64000 + 26 = 128026.
        ' An ID that does not fit gives 0.
        If Pos > 2 And InStr(sId, "[") <> 0 And InStr(sId, "]") <> 0 And NumericIndex = 2 Then
            GetLong = (Val("&H" & Mid(sId, 2, Pos - 2)) - 1) * 64000 + Val("&H" & Mid(sId, Pos + 1, Len(sId) - Pos - 1))
        ElseIf NumericIndex = 1 Then
            GetLong = Val(sId)
        End If
        Exit Function
ExitErr:
        ' A conversion error resumes at the following statement, so no error reaches the caller.
        Resume Next
    End Function
    ''' <summary>
    ''' Returns True only for a non-zero key for which FindLongInLongArr sets iPos above 0; the
    ''' enabled flag is not checked here. IDs containing Chr(0) and IDs with a zero key return
    ''' False, which sends callers to their IsEquId scan.
    ''' </summary>
    Private Function FindInLong(ByRef sId As String, ByRef iPos As Integer) As Boolean
        Dim lLong As Integer

        If NumericIndex = 0 Then
            Exit Function
        End If
        If InStr(sId, Chr(0)) = 0 Then
            lLong = GetLong(sId)
            If lLong Then
                FindLongInLongArr(lLong, m_Indexes, iPos, m_maxStream)
                If iPos > 0 Then
                    FindInLong = True
                End If
            End If
        End If
    End Function
    Public Function GetAllWithSameMainIds(ByVal sId As String, ByRef sSameIds() As String) As Integer
        ' Get all members with the specifyed ID,
        ' last ID must be a 0 term... for star group...
        ' Returns number of members that exist in the specifyed "GROUP"
        Dim lCnt As Integer, lIndex As Integer
        On Error GoTo ExitErr
        If Len(sId) = 0 Then Exit Function
        ' The added Chr(0) makes IsEquId match by group. Because the ID now contains Chr(0),
        ' FindInLong returns False and the scan below always runs.
        If Right(sId, 1) <> Chr(0) Then
            sId = sId & Chr(0)
        End If
        ReDim sSameIds(0) ' 1.based, so null is first entry, and count is the count...
        If FindInLong(sId, lIndex) Then
            If lIndex <> 0 And m_Fields(lIndex).mEnabled Then
                lCnt = lCnt + 1
                ReDim Preserve sSameIds(lCnt)
                sSameIds(lCnt) = m_Fields(lIndex).msId
            End If
        Else
            ' Each enabled slot that matches is listed. For example, group "L1" with stored
            ' "L1a"+Chr(0) and "L10"+Chr(0) returns 2.
            For lIndex = 1 To m_maxStream
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    lCnt = lCnt + 1
                    ReDim Preserve sSameIds(lCnt)
                    sSameIds(lCnt) = m_Fields(lIndex).msId
                End If
            Next lIndex
        End If
        GetAllWithSameMainIds = lCnt
        Exit Function
ExitErr:

    End Function
    ''' <summary>
    ''' Cursor kept between PopData calls, so each scan starts at the previous hit.
    ''' </summary>
    Dim ba As Integer
    Public Function PopData(ByRef sId As String, ByRef v As Object) As Boolean
        Dim lIndex As Integer
        On Error GoTo ExitErr
        If Len(sId) = 0 Then Exit Function
        ' A cursor of 0, or at or past the last slot, is reset to 1.
        If ba <= 0 Or ba >= m_maxStream Then ba = 1
        If FindInLong(sId, lIndex) Then
            ' A key hit ends the lookup, and a disabled slot there returns False without any scan.
            If lIndex <> 0 And m_Fields(lIndex).mEnabled Then
                v = m_StreamData(lIndex)
                PopData = True
            Else
                Exit Function
            End If
        Else

            ' Scans from the cursor to the end, then wraps to the slots before it. With a group
            ' ID, which member is returned depends on where the cursor stands.
            For lIndex = ba To m_maxStream
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    v = m_StreamData(lIndex)
                    ba = lIndex
                    PopData = True
                    Exit Function
                End If
            Next lIndex
            If ba <= 1 Then
                Exit Function
            End If
            For lIndex = 1 To ba - 1
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    v = m_StreamData(lIndex)
                    PopData = True
                    ba = lIndex
                    Exit Function
                End If
            Next lIndex
        End If
        Exit Function
ExitErr:

    End Function
    Public Function DeleteData(ByRef sId As String) As Boolean
        Dim lIndex As Integer, vTmp As String
        On Error GoTo ExitErr
        If Len(sId) = 0 Then Exit Function
        If FindInLong(sId, lIndex) Then
            ' Only disables the slot and clears its value, length and key. The slot keeps its
            ' place and m_maxStream does not shrink, so later positions do not move.
            If lIndex <> 0 And m_Fields(lIndex).mEnabled Then
                m_StreamData(lIndex) = vTmp
                m_Fields(lIndex).mEnabled = False
                m_Fields(lIndex).msId = Trim$(sId)
                m_Fields(lIndex).mType = VarType(vTmp)
                m_Fields(lIndex).mLen = 0
                m_Indexes(lIndex) = 0
                DeleteData = True
            Else
                Exit Function
            End If
        Else
            ' With a group ID only the first enabled match is deleted.
            For lIndex = 1 To m_maxStream
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    m_StreamData(lIndex) = vTmp
                    m_Fields(lIndex).mEnabled = False
                    m_Fields(lIndex).msId = Trim$(m_Fields(lIndex).msId)
                    m_Fields(lIndex).mType = VarType(vTmp)
                    m_Fields(lIndex).mLen = 0
                    m_Indexes(lIndex) = 0
                    DeleteData = True
                    Exit Function
                End If
            Next lIndex
        End If
        Exit Function
ExitErr:

    End Function
    Public Function DeleteAllData() As Boolean
        Erase m_StreamData
        Erase m_Fields
        Erase m_Indexes
        ' With the count back at 0, the next new slot is number 1, which makes RedimData allocate
        ' fresh arrays.
        m_maxStream = 0
    End Function
    Private Function IsEquId(ByRef sId As String, ByRef sDataId As String) As Boolean
        ' Both IDs must end in the same character. If the query's first Chr(0) is its last
        ' character, the query matches any trimmed stored ID that begins with the query minus that
        ' character; otherwise it must equal the trimmed stored ID. For example, "L1"+Chr(0)
        ' matches "L10"+Chr(0) but not "L10".
        If Mid(sId, Len(sId), 1) = Mid(sDataId, Len(sDataId), 1) Then
            If InStr(RTrim(sId), Chr(0)) = Len(sId) AndAlso InStr(Trim(sDataId), Mid(sId, 1, Len(sId) - 1)) = 1 Then
                IsEquId = True
            ElseIf sId = Trim(sDataId) Then
                IsEquId = True
            End If
        End If
    End Function
    Public Function SetEnabledData(ByRef sId As String, ByRef fStatus As Boolean) As Boolean
        ' Is not accurate....

        Dim lIndex As Integer
        If Len(sId) = 0 Then Exit Function
        On Error GoTo ExitErr
        ' Disabled slots are found too, since the enabled flag is not tested. The scan stops at
        ' the first match, so a group ID changes one slot.
        If FindInLong(sId, lIndex) Then
            If lIndex = 0 Then Exit Function
            m_Fields(lIndex).mEnabled = fStatus
            SetEnabledData = True
        Else
            For lIndex = 1 To m_maxStream
                If IsEquId(sId, m_Fields(lIndex).msId) Then
                    m_Fields(lIndex).mEnabled = fStatus
                    SetEnabledData = True
                    Exit Function
                End If
            Next lIndex
        End If
        Exit Function
ExitErr:
        Exit Function
    End Function
    Public Function DisableAll() As Boolean
        Dim lIndex As Integer
        On Error GoTo ExitErr
        For lIndex = 1 To m_maxStream
            m_Fields(lIndex).mEnabled = False
        Next lIndex
        ' Returns True even with no slots, which lets DoExistCheck go on to re-enable.
        DisableAll = True
        Exit Function
ExitErr:

    End Function
    Public Function DisableAllByStartId(ByRef sId As String) As Boolean
        Dim lIndex As Integer
        If Len(sId) = 0 Then Exit Function
        On Error GoTo ExitErr
        For lIndex = 1 To m_maxStream
            ' A plain prefix test without the Chr(0) group rule. Every match is disabled, and True
            ' means at least one was.
            If InStr(m_Fields(lIndex).msId, sId) = 1 Then
                ' Disable member....
                m_Fields(lIndex).mEnabled = False
                DisableAllByStartId = True
            End If
        Next lIndex
        Exit Function
ExitErr:

    End Function

    Public Function GetExistingIDNextIndex(ByRef lApPos As Integer, ByRef sId As String) As Integer
        Dim lIndex As Integer
        On Error GoTo ExitErr

        ' Uses the same wrapping scan as PopData, but the cursor is the caller's lApPos, which
        ' moves to each hit; 0 is treated as 1. A miss returns 0 and leaves lApPos unchanged.
        If lApPos = 0 Then lApPos = 1
        For lIndex = lApPos To m_maxStream
            If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                GetExistingIDNextIndex = lIndex
                lApPos = lIndex
                Exit Function
            End If
        Next lIndex
        If lApPos > 1 Then
            For lIndex = 1 To lApPos - 1
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    GetExistingIDNextIndex = lIndex
                    lApPos = lIndex
                    Exit For
                End If
            Next lIndex
        End If
ExitErr:
    End Function

    Public Function GetExistingIDIndex(ByRef sId As String) As Integer
        Dim lIndex As Integer
        On Error GoTo ExitErr
        ' Returns the first enabled match counting from slot 1, or 0.
        For lIndex = 1 To m_maxStream
            If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                GetExistingIDIndex = lIndex
                Exit Function
            End If
        Next lIndex
        Exit Function
ExitErr:

    End Function
    ''' <summary>
    ''' Separate cursor for ExistData, used as ba is used in PopData.
    ''' </summary>
    Dim bb As Integer
    Public Function ExistData(ByRef sId As String, Optional ByRef llen As Integer = 0) As Boolean
        Dim lIndex As Integer
        On Error GoTo ExitErr
        ' On a hit llen receives the slot's mLen; on a miss it is left unchanged.
        If Len(sId) = 0 Then Exit Function

        If bb <= 0 Or bb >= m_maxStream Then bb = 1
        If FindInLong(sId, lIndex) Then
            If lIndex <> 0 And m_Fields(lIndex).mEnabled Then
                llen = m_Fields(lIndex).mLen
                ExistData = True
            Else
                Exit Function
            End If
        Else

            For lIndex = bb To m_maxStream
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    llen = m_Fields(lIndex).mLen
                    bb = lIndex
                    ExistData = True
                    Exit Function
                End If
            Next lIndex
            If bb <= 1 Then
                Exit Function
            End If
            For lIndex = 1 To bb - 1
                If IsEquId(sId, m_Fields(lIndex).msId) And m_Fields(lIndex).mEnabled Then
                    llen = m_Fields(lIndex).mLen
                    bb = lIndex
                    ExistData = True
                    Exit Function
                End If
            Next lIndex
        End If
        Exit Function
ExitErr:

    End Function
    Public Function ExistStream() As Boolean
        ' True once any slot has been used, including disabled slots.
        If m_maxStream Then
            ExistStream = True
        End If
    End Function
    Public Function SaveExistXPolylineData(ByRef iFr As Short, ByRef lExistXpolylineIDs() As String) As Boolean
        ' This excludes members in the XPolyline
        ' And all other than the exist members in the
        ' polyline....
        Dim i As Integer, lIndex As Integer, lMaxCnt As Integer, lLastIdx As Integer
        Dim fIncl() As Boolean
        On Error GoTo ExitErr
        ' One flag per slot, so an ID listed twice, or two IDs that reach the same slot, is
        ' written once.
        ReDim fIncl(m_maxStream)
        Dim lUb As Integer
        lUb = UboundStrX(lExistXpolylineIDs)
        ' Is is too time cons. to reduce the IDs to only
        ' exist IDs in the polyline....
        ' - try to reduce them....

        lLastIdx = 1
        ' lLastIdx carries the scan position from one ID to the next, so IDs listed in storage
        ' order are found near the cursor. Each ID adds at most one slot, its first enabled match.
        For i = 1 To lUb
            ' Recursive is out of the question...
            lIndex = GetExistingIDNextIndex(lLastIdx, lExistXpolylineIDs(i))
            If lIndex = 0 Then
                ' Ok, exclude it....
            ElseIf Not fIncl(lIndex) Then
                lMaxCnt = lMaxCnt + 1
                fIncl(lIndex) = True
            End If
        Next i
        If lMaxCnt > m_maxStream Then
            ' Hmm, least risc anyway....
            lMaxCnt = m_maxStream
        End If
        ' Same layout as SaveData, a count followed by field/value pairs in slot order, so
        ' LoadData can read it.
        FilePut(iFr, lMaxCnt)
        If lMaxCnt Then
            For i = 1 To m_maxStream
                If fIncl(i) Then
                    FilePut(iFr, m_Fields(i))
                    FilePutObject(iFr, m_StreamData(i))
                End If
            Next i
        End If
        SaveExistXPolylineData = True

        Exit Function

ExitErr:

    End Function
    Public Function SaveSomeData(ByRef iFr As Short, ByRef sPicString As String) As Boolean
        ' I.e can we search in the string "line0","line10" "line1",
        '   when we reach  "line101" ????
        ' I have fnd (line0 -> line10) and then (line1 -> line9)
        ' No we have to look for (line0 + ,) and (line1, or line1+0 .. )
        Dim i As Integer, lCnt As Integer

        On Error GoTo ExitErr
        ' An empty pick string saves every enabled slot.
        If sPicString = vbNullString Then
            SaveSomeData = SaveData(iFr)
            Exit Function
        End If
        ' A slot is picked when its ID occurs anywhere in sPicString. The count pass and the write
        ' pass use the same test, so the leading count matches the records that follow.
        For i = 1 To m_maxStream
            If InStr(sPicString, m_Fields(i).msId) Then
                If m_Fields(i).mEnabled Then
                    lCnt = lCnt + 1
                End If
            End If
        Next i
        FilePut(iFr, lCnt)
        For i = 1 To m_maxStream
            If InStr(sPicString, m_Fields(i).msId) Then
                If m_Fields(i).mEnabled Then
                    FilePut(iFr, m_Fields(i))
                    FilePutObject(iFr, m_StreamData(i))
                End If
            End If
        Next i
        SaveSomeData = True
        Exit Function
ExitErr:

    End Function
    Public Function SaveData(ByRef iFr As Short) As Boolean
        Dim i As Integer, lCnt As Integer
        On Error GoTo ExitErr
        ' Counts enabled slots first because the count leads the records. Disabled slots are
        ' dropped, so when slots 1 to 4 have slot 2 disabled, they reload as slots 1 to 3.
        For i = 1 To m_maxStream
            If m_Fields(i).mEnabled Then
                lCnt = lCnt + 1
            End If
        Next i
        FilePut(iFr, lCnt)
        For i = 1 To m_maxStream
            If m_Fields(i).mEnabled Then
                FilePut(iFr, m_Fields(i))
                FilePutObject(iFr, m_StreamData(i))
            End If
        Next i
        SaveData = True
        Exit Function
ExitErr:

    End Function
    Public Function LoadData(ByRef iFr As Short) As Boolean
        Dim i As Integer, lCnt As Integer
        On Error GoTo ExitErr
        FileGet(iFr, lCnt)
        ' Every stored member takes at least one byte of what is left in the file.
        If lCnt < 0 Or lCnt > LOF(iFr) - Seek(iFr) + 1 Then GoTo ExitErr
        ' Seek is the 1-based position of the next read, so LOF - Seek + 1 bytes remain. For
        ' example, a 100-byte file has Seek 5 after the 4-byte count, so a count of 97 is refused
        ' and the current data is kept.
        m_maxStream = lCnt
        ReDim m_Fields(m_maxStream)
        ReDim m_StreamData(m_maxStream)
        ' The arrays are sized to the count with no spare room. m_Indexes is only allocated, so
        ' every key is 0 after a load.
        ReDim m_Indexes(m_maxStream)
        For i = 1 To m_maxStream
            FileGet(iFr, m_Fields(i))
            FileGetObject(iFr, m_StreamData(i))
        Next i
        LoadData = True
        Exit Function
ExitErr:

    End Function

    Public Sub New()
        ' NumericIndex starts at 0, so key lookup stays off until a caller sets it.
        avIndex = o_index
        m_maxStream = 0
    End Sub
    ''' <summary>
    ''' A per-slot record written and read whole by FilePut and FileGet. msId holds the trimmed ID,
    ''' mType the VarType code, mLen the LenB length (summed over appended pieces), and mEnabled
    ''' whether lookups see the slot.
    ''' </summary>
    Private Structure MemField
        Dim msId As String
        Dim mType As Integer
        Dim mLen As Integer
        Dim mEnabled As Boolean
    End Structure
End Class

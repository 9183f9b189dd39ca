' Issues sequential integer handles and keeps three per-handle stores (keys, extra data, metafile
' bytes) in step with the counter. NewHandle advances the counter and, when oDim(avIndex) is not
' in AutoAction mode, also records the handle in a growable list. GetNewHandles hands that list to
' the caller and clears it, and SetNewHandles loads a list back. ResetHandle restarts numbering
' and empties the stores, but leaves the list alone.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class cHandle
    Private m_Index As Integer
    Private m_Handle As Integer
    '-----------------
    Dim NewHandles() As Integer
    Public lNewHandles As Integer ' handles reserved since last unreserve
    '-----------------
    Public fUser As Boolean 'if true, the user reserves new handles
    Public Pause As Boolean
    '---------------------
    Public oKeys As cStrStream
    Public oExtraData As cStrStream
    Public oMetafile As cByteStream
    Private m_BufferLen As Integer

    Private Const c_BufferSize As Integer = 20000
    Private Const c_MaxHandles As Integer = 16000000
    Private fOverflowWarned As Boolean

    Public Property avIndex() As Integer
        Get
            If m_Index = 0 Then
                ' Zero means unset, so the index is taken from o_index on the first read.
                m_Index = o_index 'current dimension
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property
    Public Property Handle() As Integer
        Get
            Handle = m_Handle
        End Get
        Set(ByVal Value As Integer)
            m_Handle = Value
        End Set
    End Property
    'subs
    Public Sub ResetHandle()
        Handle = 0
        oKeys.DeleteAllData()
        oExtraData.DeleteAllData()
        oMetafile.DeleteAllData()
    End Sub
    Public Function NewHandle() As Integer
        Dim sNull As String
        Dim bNull(0) As Byte
        ' When paused, or once the counter reaches c_MaxHandles, nothing is pushed and 0 is
        ' returned.
        If Not Pause Then
            If Handle < c_MaxHandles Then
                Handle += 1
                sNull = vbNullString
                ' Each store gets an empty entry under the new handle, which keeps all three
                ' aligned with the counter.
                oKeys.PushNewData(Handle, sNull)
                oExtraData.PushNewData(Handle, sNull)
                oMetafile.PushNewData(Handle, bNull)
                NewHandle = Handle
                If Not oDim(avIndex).AutoAction Then
                    lNewHandles += 1
                    RedimData(lNewHandles)
                    NewHandles(lNewHandles) = Handle
                    fUser = True
                Else
                    fUser = False
                End If
            Else
                ' The overflow message appears once per instance; later overflowing calls fail
                ' silently.
                If Not fOverflowWarned Then
                    MsgBox("Handle memory overflow", MsgBoxStyle.Critical, "Cyrazo Control Error")
                    fOverflowWarned = True
                End If
            End If
        End If
    End Function
    Public Function sHandle(ByRef lHandle As Integer) As String
        Dim bHan(2) As Byte
        Dim lpBytes As Integer = VarPtr(bHan, 0)
        Dim lpHandle As Integer = VarPtr(lHandle)
        ' Writes the low three bytes of lHandle in reverse order, giving a big-endian 3-byte key
        ' and dropping the top byte. For example, 66051 (&H010203) yields bytes 01 02 03.
        CopyMemory(lpBytes + 2, lpHandle, 1)
        CopyMemory(lpBytes + 1, lpHandle + 1, 1)
        CopyMemory(lpBytes, lpHandle + 2, 1)
        sHandle = StrConv(bHan, Vb6StrConv.vbUnicode)
    End Function

    Private Sub RedimData(ByRef lCnt As Integer)
        If m_BufferLen = 0 Then
            m_BufferLen = c_BufferSize
        End If
        ' A first reservation or an empty array starts a fresh 20000-slot buffer. After that,
        ' growth adds 20000 spare slots, so lCnt 20001 resizes the buffer to 40001.
        If lCnt = 1 Or UboundLngX(NewHandles) = 0 Then
            m_BufferLen = c_BufferSize
            ReDim NewHandles(m_BufferLen)
        ElseIf lCnt > UboundLngX(NewHandles) Then
            m_BufferLen = lCnt + c_BufferSize
            ReDim Preserve NewHandles(m_BufferLen)
        End If
    End Sub
    Public Function SetNewHandles(ByRef avMyHandles() As Integer, ByRef fAuto As Boolean) As Boolean
        ' The count is the array's upper bound, which matches the 1-based layout. A zero bound
        ' returns False and leaves NewHandles unchanged.
        lNewHandles = UboundLngX(avMyHandles)
        If lNewHandles Then
            ReDim NewHandles(lNewHandles)
            NewHandles = VB6.CopyArray(avMyHandles)
            SetNewHandles = True
            If Not fAuto Then
                fUser = True
            Else
                fUser = False
            End If
        End If
    End Function
    Public Function GetNewHandles(ByRef avMyHandles() As Integer) As Boolean
        If lNewHandles Then
            ReDim avMyHandles(lNewHandles)
            avMyHandles = VB6.CopyArray(NewHandles)
            ' Trimming removes the buffer's spare slots, so the caller's upper bound equals the
            ' handle count.
            ReDim Preserve avMyHandles(lNewHandles)
            EraseNewHandles()
            GetNewHandles = True
        End If
    End Function
    Public Sub EraseNewHandles()
        ReDim NewHandles(0)
        lNewHandles = 0
    End Sub

    Public Sub New()
        avIndex = o_index

        oKeys = New cStrStream
        oExtraData = New cStrStream
        oMetafile = New cByteStream
    End Sub
End Class

Option Strict Off
Option Explicit On

Partial Friend Class cStrStream

    ''' <summary>
    ''' Reads from open file iFr what SaveData wrote: the entry count, then m_StrDim, then for each
    ''' entry the length and text of slots 0 to m_StrDim. Handles are not in the file, so the k-th
    ''' entry loaded answers to handle k. A count of 0 empties the store.
    ''' </summary>
    Public Function LoadData(ByRef iFr As Short) As Boolean
        Dim lCount As Integer
        Dim lLen As Integer
        Dim j As Integer
        Dim i As Short
        Dim s As String

        On Error GoTo L0

        If Not Enabled Then Exit Function

        FileGet(iFr, lCount)
        If lCount <= 0 Then
            DeleteAllData()
            LoadData = True
            Exit Function
        End If

        FileGet(iFr, m_StrDim)
        ReDim m_StreamData(m_StrDim, lCount)
        ReDim m_Handles(lCount)
        For j = 1 To lCount
            For i = 0 To m_StrDim
                FileGet(iFr, lLen)
                s = Space(lLen)
                If lLen <> 0 Then FileGet(iFr, s)
                m_StreamData(i, j) = s
            Next i
            m_Handles(j) = j
        Next j
        m_maxStream = lCount
        m_BufferLen = lCount
        LoadData = True
        Exit Function

L0:
    End Function

End Class

Friend Class cAddString
        ''' <summary>
        ''' Index of the last byte in m_Buffer, kept at 2 * MaxBytes - 1 because each character
        ''' takes two bytes; for the default 32000 it is 63999.
        ''' </summary>
        Private m_Diast As Integer
        Private m_MaxBytes As Integer
        Private m_Buffer() As Byte
        ''' <summary>
        ''' Count of bytes written so far, always even since whole strings of two-byte characters
        ''' are copied in.
        ''' </summary>
        Private m_pointer As Integer
        Public Property MaxBytes() As Integer
            Get
                MaxBytes = m_MaxBytes
            End Get
            Set(ByVal Value As Integer)
                ' Zero or negative values are ignored. A positive value reallocates the buffer and
                ' drops its contents without resetting m_pointer, so BeginAdd should follow a
                ' resize.
                If Value > 0 Then
                    m_MaxBytes = Value
                    m_Diast = 2 * MaxBytes - 1
                    ReDim m_Buffer(0 To m_Diast)
                End If
            End Set
        End Property
        Public Function BeginAdd() As Boolean
            m_pointer = 0
            BeginAdd = True
        End Function
        Public Function Length() As Integer
            ' Converts the byte count to characters: after adding "abc" (6 bytes) this returns 3.
            Length = CInt(m_pointer / 2)
        End Function
        Public Function AddString(ByRef sString As String) As Boolean
            Dim L As Integer
            ' LenB gives the byte length, two per character.
            L = LenB(sString)
            ' The strict test keeps the total below m_Diast: with MaxBytes 4 (m_Diast 7) and 4
            ' bytes held, adding "ab" (4 bytes) fails because 8 is not below 7. A rejected string
            ' copies nothing and leaves the result False.
            If m_pointer + L < m_Diast Then
                ' An empty string succeeds without copying.
                If L <> 0 Then
                    CopyMemory(VarPtr(m_Buffer, m_pointer), StrPtr(sString), L)
                    m_pointer = m_pointer + L
                End If
                AddString = True
            End If
        End Function
        Public Function Add2Strings(ByRef sString1 As String, ByRef sString2 As String) As Boolean
            ' Stops at the first string that does not fit, but strings already accepted stay in
            ' the buffer, so a False result may leave a partial append. Add3Strings through
            ' Add6Strings follow the same rule.
            If AddString(sString1) Then
                Add2Strings = AddString(sString2)
            End If
        End Function
        Public Function Add3Strings(ByRef sString1 As String, ByRef sString2 As String, ByRef sString3 As String) As Boolean
            If AddString(sString1) Then
                If AddString(sString2) Then
                    Add3Strings = AddString(sString3)
                End If
            End If
        End Function
        Public Function Add4Strings(ByRef sString1 As String, ByRef sString2 As String, ByRef sString3 As String, ByRef sString4 As String) As Boolean
            If AddString(sString1) Then
                If AddString(sString2) Then
                    If AddString(sString3) Then
                        Add4Strings = AddString(sString4)
                    End If
                End If
            End If
        End Function
        Public Function Add5Strings(ByRef sString1 As String, ByRef sString2 As String, ByRef sString3 As String, ByRef sString4 As String, ByRef sString5 As String) As Boolean
            If AddString(sString1) Then
                If AddString(sString2) Then
                    If AddString(sString3) Then
                        If AddString(sString4) Then
                            Add5Strings = AddString(sString5)
                        End If
                    End If
                End If
            End If
        End Function
        Public Function Add6Strings(ByRef sString1 As String, ByRef sString2 As String, ByRef sString3 As String, ByRef sString4 As String, ByRef sString5 As String, ByRef sString6 As String) As Boolean
            If AddString(sString1) Then
                If AddString(sString2) Then
                    If AddString(sString3) Then
                        If AddString(sString4) Then
                            If AddString(sString5) Then
                                Add6Strings = AddString(sString6)
                            End If
                        End If
                    End If
                End If
            End If
        End Function
        Public Function CurString() As String
            If m_pointer <> 0 Then
                ' Space allocates a string of the right character count, which CopyMemory then
                ' overwrites with the raw buffer bytes. With nothing added, the result stays
                ' Nothing.
                CurString = Space(CInt(m_pointer / 2))
                CopyMemory(StrPtr(CurString), VarPtr(m_Buffer, 0), m_pointer)
            End If
        End Function
        Public Function EndAdd() As String
            If m_pointer <> 0 Then
                EndAdd = Space(CInt(m_pointer / 2))
                CopyMemory(StrPtr(EndAdd), VarPtr(m_Buffer, 0), m_pointer)
                ' Unlike CurString, this also rewinds the buffer for the next build.
                BeginAdd()
            End If
        End Function
        Private Sub Class_Initialize_Renamed()
            Const cdsDefaultMaxLen As Integer = 32000
            m_pointer = 0
            ' Going through the property also allocates the buffer.
            MaxBytes = cdsDefaultMaxLen
        End Sub
        Public Sub New()
            MyBase.New()
            Class_Initialize_Renamed()
        End Sub
        Public Sub Terminate()
            m_pointer = 0
            ' Releases the buffer. Setting MaxBytes again allocates a new one.
            Erase m_Buffer
        End Sub


    End Class

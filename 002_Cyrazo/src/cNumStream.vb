''' <summary>
''' Stores values keyed by a nonzero handle in parallel arrays. Slots 1..m_maxStream are used and
''' slot 0 is never filled. Deleting only disables a slot, so the count shrinks only through
''' DeleteAllData.
''' </summary>
Friend Class cNumStream
	
	Private m_StreamData() As Object 'variant
	Private m_maxStream As Integer
	
	
	Private Structure NumMemField
		Dim mType As Integer
		Dim mLen As Integer
		Dim mEnabled As Boolean
	End Structure
	Private m_Fields() As NumMemField
	
	''' <summary>
	''' Row 1 holds the handle and row 2 the z-order. m_justHandles mirrors row 1 for searching, and
	''' both must stay in step with m_Fields and m_StreamData.
	''' </summary>
	Private m_Handles(,) As Integer 'handle= 0 order,handle=1 real,zorder=2
	Private m_justHandles() As Integer 'handle= 0 order,handle=1 real,zorder=2
	
	Private m_BufferLen As Integer 'how many chars do we have
	
	Dim CheckIdArr() As Integer
	Dim CheckCount As Integer
	
	Private Const c_BufferSize As Integer = 20000
	
	Public Function GetHandles(ByRef lHandles(,) As Integer) As Integer
		' When empty, the caller gets a 3-by-1 array and a count of zero.
		If m_maxStream Then lHandles = Compatibility.VB6.CopyArray(m_Handles) Else ReDim lHandles(2, 0)
		GetHandles = m_maxStream
	End Function
	
	Public ReadOnly Property MaxItems() As Integer
		Get
			MaxItems = m_maxStream
		End Get
	End Property
	Public Function ReplaceData(ByRef lHandle As Integer, ByRef zOrder As Integer, ByRef v As Object) As Boolean
		
		Dim lPosition As Integer
		
		On Error GoTo Problems
		
		'check for errors in the arguments passed to the add
		If lHandle = 0 Then Exit Function
		
		If lHandle = 0 Or m_maxStream = 0 Then Exit Function
		
		'find the Item first by searching on the handle
		If FindLongInLongArr(lHandle, m_justHandles, lPosition, m_maxStream) = False Then
			Exit Function
		End If
		
		'got this far, means we found it - replace it
		m_Fields(lPosition).mType = VarType(v)
		m_Handles(2, lPosition) = zOrder
		
		m_Fields(lPosition).mLen = LenB(v)
		
		'and add it to the memory block
		
		m_StreamData(lPosition) = v
		
		ReplaceData = True
		Exit Function
Problems: 
		ReplaceData = False
	End Function
	Public Function PushData(ByRef lHandle As Integer, ByRef zOrder As Integer, ByRef v As Object) As Boolean
		
		Dim lPosition As Integer
		
		On Error GoTo Problems
		
		'check for errors in the arguments passed to the add
		If lHandle = 0 Then Exit Function
		
		' An enabled handle already present is overwritten in place. A disabled one makes the call
		' return False with nothing changed.
		If m_maxStream Then 'if already has data
			'if it is already there, don't push twice on the stack
            If FindLongInLongArr(lHandle, m_justHandles, lPosition, m_maxStream) Then
                If m_Fields(lPosition).mEnabled = False Then Exit Function

                m_Handles(1, lPosition) = lHandle
                m_justHandles(lPosition) = lHandle

                m_Fields(lPosition).mType = VarType(v)
                m_Handles(2, lPosition) = zOrder

                m_Fields(lPosition).mLen = LenB(v)

                'and add it to the memory block

                m_StreamData(lPosition) = v

                PushData = True
                Exit Function
            End If
        End If
		' The count is raised before RedimData so capacity covers the new slot.
		m_maxStream = m_maxStream + 1
		lPosition = m_maxStream
		RedimData(lPosition)
		
		m_Fields(lPosition).mEnabled = True
		m_Handles(1, lPosition) = lHandle
		m_justHandles(lPosition) = lHandle
		m_Handles(2, lPosition) = zOrder
		m_Fields(lPosition).mType = VarType(v)
		m_Fields(lPosition).mLen = LenB(v)
		
		m_StreamData(lPosition) = v
		
		PushData = True
		Exit Function
		
Problems: 
		PushData = False
		Exit Function
	End Function
	
	''' <summary>
	''' The first slot allocates fresh arrays up to index 20000, so no data survives. After that,
	''' arrays grow only when lCnt passes the upper bound, keeping their data. For example, lCnt =
	''' 20001 grows them to 40001.
	''' </summary>
	Private Sub RedimData(ByRef lCnt As Integer)
		If m_BufferLen = 0 Then m_BufferLen = c_BufferSize
		
		If lCnt = 1 Or UboundLngX(m_justHandles) = 0 Then
			m_BufferLen = c_BufferSize 'initial value for how many chars we can add
			ReDim m_Fields(m_BufferLen), m_StreamData(m_BufferLen), m_Handles(2, m_BufferLen), m_justHandles(m_BufferLen)
			'no need to preserve the data
		Else
			If lCnt > UboundLngX(m_justHandles) Then
				m_BufferLen = lCnt + c_BufferSize
				ReDim Preserve m_Fields(m_BufferLen), m_StreamData(m_BufferLen), m_Handles(2, m_BufferLen), m_justHandles(m_BufferLen)
			End If
		End If
	End Sub
	
	Public Function PopData(ByRef lHandle As Integer, ByRef zOrder As Integer, ByRef v As Object) As Boolean
		
		Dim lPosition As Integer
		
		On Error GoTo Problems
		
		'check for errors in the arguments passed to the add
		If lHandle = 0 Or m_maxStream = 0 Then Exit Function
		
		'find the Item first by searching on the handle
		If FindLongInLongArr(lHandle, m_justHandles, lPosition, m_maxStream) = False Then
			Exit Function
		End If
		
		' Reading does not remove the entry. Disabled entries report False.
		If m_Fields(lPosition).mEnabled = False Then GoTo Problems
		
		v = m_StreamData(lPosition)
		zOrder = m_Handles(2, lPosition)
		PopData = True
		Exit Function
Problems: 
		PopData = False
	End Function
	
	Public Function DeleteData(ByRef lHandle As Integer) As Boolean
		Dim lPosition As Integer
		Dim v As Integer
		
		On Error GoTo Problems
		
		'check for errors in the arguments passed to the add
		If lHandle = 0 Or m_maxStream = 0 Then Exit Function
		
		'find the Item first by searching on the handle
		If FindLongInLongArr(lHandle, m_justHandles, lPosition, m_maxStream) = False Then
			Exit Function
		End If
		
		If m_Fields(lPosition).mEnabled = False Then GoTo Problems
		
		' The slot and handle are kept. A later PushData of the same handle is then refused until
		' SetEnabledData turns it back on.
		m_StreamData(lPosition) = v
		m_Fields(lPosition).mEnabled = False
		m_justHandles(lPosition) = lHandle
		
		m_Handles(1, lPosition) = lHandle
		m_Fields(lPosition).mType = VarType(v)
		
		m_Handles(2, lPosition) = 0
		m_Fields(lPosition).mLen = 0
		
		
		DeleteData = True
		Exit Function
Problems: 
		DeleteData = False
	End Function
	''' <summary>
	''' Drops every array. The next PushData starts again at slot 1 and reallocates.
	''' </summary>
	Public Function DeleteAllData() As Boolean
		m_StreamData = Nothing
		m_Fields = Nothing
		m_Handles = Nothing
		m_justHandles = Nothing
		m_maxStream = 0
	End Function
	
	''' <summary>
	''' The only way to bring back an entry after DeleteData, since the slot stays in place.
	''' </summary>
	Public Function SetEnabledData(ByRef lHandle As Integer, ByRef fStatus As Boolean) As Boolean
		Dim lPosition As Integer
		
		If lHandle = 0 Or m_maxStream = 0 Then Exit Function
		
		On Error GoTo Problems
		
		'find the Item first by searching on the handle
		If FindLongInLongArr(lHandle, m_justHandles, lPosition, m_maxStream) = False Then
			Exit Function
		End If
		
		m_Fields(lPosition).mEnabled = fStatus
		
		SetEnabledData = True
		Exit Function
Problems: 
		SetEnabledData = False
	End Function
	Public Function DisableAll() As Boolean
		Dim lPosition As Integer
		
		On Error GoTo Problems
		
		For lPosition = 1 To m_maxStream
			m_Fields(lPosition).mEnabled = False
		Next lPosition
		
		DisableAll = True
		Exit Function
Problems: 
		DisableAll = False
	End Function
	
	Public Function ExistData(ByRef lHandle As Integer, ByRef llen As Integer) As Boolean
		Dim lPosition As Integer
		
		On Error GoTo Problems
		
		'check for errors in the arguments passed to the add
		If lHandle = 0 Or m_maxStream = 0 Then Exit Function
		
		'find the Item first by searching on the handle
		If FindLongInLongArr(lHandle, m_justHandles, lPosition, m_maxStream) = False Then
			Exit Function
		End If
		
		If m_Fields(lPosition).mEnabled = False Then GoTo Problems
		
		llen = m_Fields(lPosition).mLen
		ExistData = True
		Exit Function
Problems: 
		ExistData = False
	End Function
	
	''' <summary>
	''' Sorts by z-order (row 2) in ascending order. Every parallel array is swapped together so
	''' each handle keeps its own value and flags. Equal z-orders are never swapped, but their
	''' relative order is not guaranteed.
	''' </summary>
	Private Sub mQuickSort(ByRef vArray(,) As Integer, ByRef l As Integer, ByRef r As Integer, ByRef mFields() As NumMemField, ByRef mStreamData() As Object, ByRef justHandles() As Integer)
		Dim tmpLow As Integer
		Dim tmpHi As Integer
		Dim pivot As Integer
		tmpLow = l
		tmpHi = r
		pivot = vArray(2, (l + r) / 2)
		
		While tmpLow <= tmpHi
			While vArray(2, tmpLow) < pivot And tmpLow < r
				tmpLow = tmpLow + 1
			End While
			
			While pivot < vArray(2, tmpHi) And tmpHi > l
				tmpHi = tmpHi - 1
			End While
			
			If tmpLow <= tmpHi Then
				If vArray(2, tmpHi) <> vArray(2, tmpLow) Then
					SwapLng(vArray(1, tmpHi), vArray(1, tmpLow))
					SwapLng(vArray(2, tmpHi), vArray(2, tmpLow))
					
					SwapLng(mFields(tmpHi).mType, mFields(tmpLow).mType)
					SwapLng(mFields(tmpHi).mLen, mFields(tmpLow).mLen)
					SwapBool(mFields(tmpHi).mEnabled, mFields(tmpLow).mEnabled)
					Swap(mStreamData(tmpHi), mStreamData(tmpLow))
					
					SwapLng(justHandles(tmpHi), justHandles(tmpLow))
				End If
				tmpLow = tmpLow + 1
				tmpHi = tmpHi - 1
			End If
		End While
		
		If l < tmpHi Then mQuickSort(vArray, l, tmpHi, mFields, mStreamData, justHandles)
		If tmpLow < r Then mQuickSort(vArray, tmpLow, r, mFields, mStreamData, justHandles)
	End Sub
	
	''' <summary>
	''' Disabled entries are sorted along with the rest.
	''' </summary>
	Public Function ShortAllData() As Boolean
		If m_maxStream Then
			mQuickSort(m_Handles, 1, m_maxStream, m_Fields, m_StreamData, m_justHandles)
			ShortAllData = True
		End If
	End Function
	Public Function ExistStream() As Boolean
		If m_maxStream Then ExistStream = True
	End Function
	Sub Class_Initialize_Renamed()
        m_maxStream = 0
	End Sub
	Public Sub New()
        MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	Private Sub Class_Terminate_Renamed()
		DeleteAllData()
	End Sub
End Class

Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Slots are 1-based, and slot 0 of both arrays stays unused. m_Handles(k) names the entity whose
''' block sits in m_StreamData(k), and m_maxStream counts the slots in use. No member changes
''' anything while Enabled is False.
''' </summary>
Friend Class cByteStream
	'************************************************************************
	'Purpose: Handling of binary data (lHandle related)
	'************************************************************************
	
	Private m_StreamData() As Object
	Private m_maxStream As Integer
	Private m_Handles() As Integer
	
	Private m_Enabled As Boolean
	Private m_BufferLen As Integer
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
	
	Public Function ReplaceData(ByRef lHandle As Integer, ByRef v() As Byte) As Boolean
		'Don't add this to list , just replace it
		'Note lHandle = valid user controlled handle
		On Error GoTo oops
		Dim cnt As Integer
		
		' The handle must already be stored. Otherwise nothing is added and False is returned.
		If Not Enabled Or lHandle = 0 Or m_maxStream = 0 Then Exit Function
		
		' m_maxStream is at least 1 past the guard, so lHandle is at least 2 and RedimData only
		' grows the arrays here, never resets them.
		If lHandle > m_maxStream Then
			RedimData(lHandle)
		End If
		
		If Not FindLongInLongArr(lHandle, m_Handles, cnt, m_maxStream) Then Exit Function
		m_StreamData(cnt) = VB6.CopyArray(v)
		ReplaceData = True
		
		Exit Function
oops: 
	End Function
	Public Function PushData(ByRef lHandle As Integer, ByRef v() As Byte) As Boolean
		'Note lHandle = valid user controlled handle
		
		On Error GoTo oops
		Dim cnt As Integer
		
		If Not Enabled Or lHandle = 0 Then Exit Function
		
		' An array whose upper bound reads as zero is replaced by one zero byte, so every slot
		' holds a byte array. v is ByRef, so the caller's array is replaced as well.
		If UboundByteX(v) = 0 Then
			ReDim v(0)
		End If
		
		If m_maxStream Then
			If lHandle > m_maxStream Then
				RedimData(lHandle)
			End If
			
			If FindLongInLongArr(lHandle, m_Handles, cnt, m_maxStream) Then
				m_Handles(cnt) = lHandle
				m_StreamData(cnt) = VB6.CopyArray(v)
				PushData = True
				Exit Function
			End If
		End If
		
		' The handle is not stored yet, so it is appended at the next slot.
		m_maxStream = m_maxStream + 1
		cnt = m_maxStream
		Call RedimData(cnt)
		
		m_Handles(cnt) = lHandle
		If UboundByteX(v) = 0 Then
			ReDim v(0)
		End If
		m_StreamData(cnt) = VB6.CopyArray(v)
		
		PushData = True
		
		Exit Function
oops: 
	End Function
	Public Function PushNewData(ByRef lHandle As Integer, ByRef v() As Byte) As Boolean
		'Note lHandle = valid user controlled handle
		'to be used when the stream is got for the first time
		'This will be a new item, if not then there is a big error somewhere
		On Error GoTo oops
		Dim cnt As Integer
		
		If Not Enabled Or lHandle = 0 Then Exit Function
		
		' No search is made, so a handle that is already stored gets a second slot.
		m_maxStream = m_maxStream + 1
		cnt = m_maxStream
		Call RedimData(cnt)
		
		m_Handles(cnt) = lHandle
		
		If UboundByteX(v) = 0 Then
			ReDim v(0)
		End If
		m_StreamData(cnt) = VB6.CopyArray(v)
		
		PushNewData = True
		
		Exit Function
oops: 
	End Function
	
	''' <summary>
	''' A count of 1 means the store was empty: fresh arrays of 20000 slots are made and old
	''' contents dropped. Otherwise capacity grows only when needed, to the count plus 20000. For
	''' example, count 20001 gives upper bound 40001.
	''' </summary>
	Private Sub RedimData(ByRef lCnt As Integer)
		
		If m_BufferLen = 0 Then
			m_BufferLen = c_BufferSize
		End If
		
		If lCnt = 1 Then
			m_BufferLen = c_BufferSize
			ReDim m_StreamData(m_BufferLen)
			ReDim m_Handles(m_BufferLen)
		Else
			If lCnt > UBound(m_Handles) Then
				m_BufferLen = lCnt + c_BufferSize
				ReDim Preserve m_StreamData(m_BufferLen)
				ReDim Preserve m_Handles(m_BufferLen)
			End If
		End If
		
	End Sub
	
	Public Function PopData(ByRef lHandle As Integer, ByRef v() As Byte) As Boolean
		'Note lHandle = valid user controlled handle
		On Error GoTo oops
		Dim cnt As Integer
		If Not Enabled Or lHandle = 0 Or m_maxStream = 0 Then GoTo oops
		If Not FindLongInLongArr(lHandle, m_Handles, cnt, m_maxStream) Then GoTo oops
		
		'found it
		GetBytes(cnt, v)
		' A block whose upper bound reads as zero, as DeleteData leaves it, counts as missing.
		If UboundByteX(v) = 0 Then GoTo oops
		
		PopData = True
		Exit Function
oops: 
	End Function
	
	Public Function DeleteData(ByRef lHandle As Integer) As Boolean
		'Note lHandle = valid user controlled handle
		On Error GoTo oops
		Dim cnt As Integer
		Dim v(0) As Byte
		
		If Not Enabled Or lHandle = 0 Or m_maxStream = 0 Then Exit Function
		If Not FindLongInLongArr(lHandle, m_Handles, cnt, m_maxStream) Then Exit Function
		
		'found it
		'Set EMPTY
		m_StreamData(cnt) = VB6.CopyArray(v)
		m_Handles(cnt) = lHandle
		
		DeleteData = True
		Exit Function
oops: 
	End Function
	
	Public Function DeleteAllData() As Boolean
		' When disabled, the data is kept, and that includes finalization.
		If Enabled Then
			Erase m_StreamData
			Erase m_Handles
			m_maxStream = 0
		End If
	End Function
	Public Function ExistData(ByRef lHandle As Integer) As Boolean
		'Note lHandle = valid user controlled handle
		On Error GoTo oops
		Dim cnt As Integer
		Dim v() As Byte
		
		If Not Enabled Or lHandle = 0 Or m_maxStream = 0 Then Exit Function
		If Not FindLongInLongArr(lHandle, m_Handles, cnt, m_maxStream) Then Exit Function
		
		'found it
		GetBytes(cnt, v)
		If UboundByteX(v) = 0 Then Exit Function
		ExistData = True
		
		Exit Function
oops: 
	End Function
	Public Function ExistStream() As Boolean
		If m_maxStream Then
			ExistStream = True
		End If
	End Function
	Public Function SaveData(ByRef iFr As Short, ByRef lExistHandles() As Integer) As Boolean
		'Save only handles , that exist in DWG
		On Error GoTo oops
		
		Dim kk As Integer
		Dim lCnt As Integer
		Dim sTmp As Short
		Dim mCnt As Integer
		Dim v() As Byte
		
		If Not Enabled Then Exit Function
		
		' Layout: an Integer count, then for each handle a Short upper bound (zero when not
		' found), followed by the bytes when that bound is nonzero. Handles themselves are not written.
		mCnt = UboundLngX(lExistHandles)
		FilePut(iFr, mCnt)
		
		If mCnt Then
			For kk = 1 To mCnt
				If FindLongInLongArr(lExistHandles(kk), m_Handles, lCnt, m_maxStream) Then
					'Save it
					GetBytes(lCnt, v)
					' An upper bound above 32767 overflows Short. The error ends the save with
					' False after part of the data is written.
					sTmp = UboundByteX(v)
					FilePut(iFr, sTmp)
					If sTmp Then
						FilePut(iFr, v)
					End If
				Else
					sTmp = 0
					FilePut(iFr, sTmp)
				End If
			Next 
		End If
		SaveData = True
		Exit Function
oops: 
	End Function
	
	Private Function GetBytes(ByRef lCnt As Integer, ByRef v() As Byte) As Boolean
		On Error GoTo oops
		
		' Past the used count, v is left untouched and False is returned.
		If lCnt > m_maxStream Then
			Exit Function
		End If
		
		v = m_StreamData(lCnt)
		GetBytes = True
		
		Exit Function
oops: 
		' Error 13 means the slot does not hold a byte array. The slot is reset to one zero byte
		' and the read still succeeds.
		If Err.Number = 13 Then
			ReDim v(0)
			m_StreamData(lCnt) = VB6.CopyArray(v)
			Err.Clear()
			GetBytes = True
			Exit Function
		End If
	End Function
	
	Public Function LoadData(ByRef iFr As Short) As Boolean
		On Error GoTo oops
		Dim t As Short
		
		If Not Enabled Then Exit Function
		
		FileGet(iFr, m_maxStream)
		
		If m_maxStream Then
			Dim cnt As Integer
			Dim v() As Byte
			
			' Arrays are sized to the exact count, and the next append grows them through
			' RedimData.
			ReDim m_StreamData(m_maxStream)
			ReDim m_Handles(m_maxStream)
			
			For cnt = 1 To m_maxStream
				FileGet(iFr, t)
				' ReDim v(t) gives t+1 bytes, which FileGet then fills. For example, t = 4 reads 5
				' bytes. With t = 0 no bytes are read and the block is one zero byte.
				ReDim v(t)
				If t Then
					FileGet(iFr, v)
				End If
				m_StreamData(cnt) = VB6.CopyArray(v)
				' Handles are not in the file, so the k-th block loaded answers to handle k.
				m_Handles(cnt) = cnt 'just a number
			Next 
		Else
			DeleteAllData()
		End If
		LoadData = True
		Exit Function
oops: 
	End Function
	
	
	Private Sub Class_Initialize_Renamed()
		m_maxStream = 0
		Enabled = True
	End Sub
	Public Sub New()
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
		DeleteAllData()
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
End Class

' Holds the parameters of pending drawing operations between the code that requests them and the
' code that carries them out: a save-as target, DXF export and import settings, an area rectangle,
' a change object, and file or block insertion data. Most groups follow a Set, Has, Get, Erase
' pattern, so a caller stores values, tests whether they are pending, reads them back and then
' clears them. DXF export and import share the file name and X, Y, Z fields, so setting either one
' replaces the other's file and coordinates. Swap handles, direct coordinates and multiselect
' values are plain public fields with no such checks.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class cDirect
	
	Public m_SelText As String
	
	Dim m_Index As Integer
	''' <summary>
	''' The getter reads o_index again on every call while m_Index is 0. Setting 0 therefore makes
	''' the next read fall back to o_index.
	''' </summary>
	Public Property avIndex() As Integer
		Get
			If m_Index = 0 Then
				m_Index = o_index
			End If
			avIndex = m_Index
		End Get
		Set(ByVal Value As Integer)
			m_Index = Value
		End Set
	End Property
	
	Dim m_SaveAsDir As String
	Dim m_SaveAsFile As String
	
	Dim m_DxfFile As String
	Dim m_DxfLay As String
	Dim m_DxfX As Single
	Dim m_DxfY As Single
	Dim m_DxfZ As Single
	Dim m_DxfNoText As Boolean
	Dim m_DxfNoBlock As Boolean
	Dim m_DxfNoDimension As Boolean
	Dim m_DxfProp() As String
	
	Dim m_xMin As Single
	Dim m_yMin As Single
	Dim m_xMax As Single
	Dim m_yMax As Single
	Dim m_AreaData As Boolean
	
	Dim m_AvxFile As String
	Dim m_BlockName As String
	Dim m_AvxX As Single
	Dim m_AvxY As Single
	Dim m_AvxZ As Single
	Dim m_AvxScale As Single
	Dim m_AvxAngle As Single
	Dim m_AvxProp() As String
	
	Dim m_HasDirectChange As Boolean
	Dim m_ChangeW As Object
	
	Public Sub Get_SaveAsFile(ByRef sDir As String, ByRef sFile As String)
		sDir = m_SaveAsDir
		sFile = m_SaveAsFile
	End Sub
	Public Sub Erase_SaveAsFile()
		m_SaveAsDir = vbNullString
		m_SaveAsFile = vbNullString
	End Sub
	Public Sub Set_SaveAsFile(ByRef sDir As String, ByRef sFile As String)
		m_SaveAsDir = sDir
		m_SaveAsFile = sFile
	End Sub
	
	''' <summary>
	''' Export writes the same m_DxfFile and coordinate fields that Set_DxfInData fills. It leaves
	''' the layer, properties and no-text, no-block and no-dimension flags as they were.
	''' </summary>
	Public Sub Set_DxfOutData(ByRef sDxfFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single)
		m_DxfFile = sDxfFile
		m_DxfX = x
		m_DxfY = y
		m_DxfZ = z
	End Sub
	
	''' <summary>
	''' Only the shared file name and coordinates are cleared. The import layer, properties and
	''' flags survive.
	''' </summary>
	Public Sub Erase_DxfOutData()
		'destructor id
		m_DxfFile = vbNullString
		m_DxfX = 0
		m_DxfY = 0
		m_DxfZ = 0
	End Sub
	
	''' <summary>
	''' Export is pending whenever any file name is stored; nothing checks that the file exists.
	''' </summary>
	Public Function Has_DxfOutData() As Boolean
		If Len(m_DxfFile) Then
			Has_DxfOutData = True
		End If
	End Function
	Public Sub Get_DxfOutData(ByRef sDxfFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single)
		sDxfFile = m_DxfFile
		x = m_DxfX
		y = m_DxfY
		z = m_DxfZ
	End Sub
	
	Public SwapHandle1 As Integer
	Public SwapHandle2 As Integer
	Public SwapHandleCnt As Integer
	
	Public Direct_X As Single
	Public Direct_Y As Single
	Public Direct_Z As Single
	
	Public SetCoordinate As Boolean
	
	Public MultiDx As Single   'multiselect and multireplace dx
	Public MultiDy As Single
	Public MultiOn As Boolean
	Public MultiCntX As Integer
	Public MultiCntY As Integer
	Public MultiSelectStrH As Object
	
	''' <summary>
	''' The properties array is stored with VB6.CopyArray, so later changes to the caller's array do
	''' not reach the stored settings.
	''' </summary>
	Public Sub Set_DxfInData(ByRef sDxfFile As String, ByRef sDxfLay As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef sProperties() As String, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean)
		m_DxfFile = sDxfFile
		m_DxfLay = sDxfLay
		m_DxfX = x
		m_DxfY = y
		m_DxfZ = z
		m_DxfProp = VB6.CopyArray(sProperties)
		m_DxfNoText = fNoText
		m_DxfNoBlock = fNoBlock
		m_DxfNoDimension = fNoDimension
	End Sub
	''' <summary>
	''' Unlike the export check, import counts as pending only when IsFile accepts the stored name.
	''' </summary>
	Public Function Has_DxfInData() As Boolean
		Has_DxfInData = IsFile(m_DxfFile)
	End Function
	Public Sub Get_DxfInData(ByRef sDxfFile As String, ByRef sDxfLay As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef sProperties() As String, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean)
		sDxfFile = m_DxfFile
		sDxfLay = m_DxfLay
		x = m_DxfX
		y = m_DxfY
		z = m_DxfZ
		sProperties = VB6.CopyArray(m_DxfProp)
		fNoText = m_DxfNoText
		fNoBlock = m_DxfNoBlock
		fNoDimension = m_DxfNoDimension
	End Sub
	Public Sub Erase_DxfInData()
		m_DxfFile = vbNullString
		m_DxfLay = vbNullString
		m_DxfX = 0
		m_DxfY = 0
		m_DxfZ = 0
		Erase m_DxfProp
	End Sub
	
	Public Sub Set_AreaData(ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single)
		m_xMin = xMin
		m_yMin = yMin
		m_xMax = xMax
		m_yMax = yMax
		m_AreaData = True
	End Sub
	
	Public Sub Erase_AreaData()
		m_xMin = 0
		m_yMin = 0
		m_xMax = 0
		m_yMax = 0
		m_AreaData = False
	End Sub
	
	Public Function Has_AreaData() As Boolean
		Has_AreaData = m_AreaData
	End Function
	
	Public Sub Get_AreaData(ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single)
		xMin = m_xMin
		yMin = m_yMin
		xMax = m_xMax
		yMax = m_yMax
	End Sub
	
	Public Function Has_DirectChange() As Boolean
		Has_DirectChange = m_HasDirectChange
	End Function
	
	''' <summary>
	''' When no change is pending, ChangeW is left untouched and the result is False.
	''' </summary>
	Public Function Get_DirectChange(ByRef ChangeW As Object) As Boolean
		If m_HasDirectChange Then
			ChangeW = m_ChangeW
			Get_DirectChange = True
		End If
	End Function
	Public Sub Set_DirectChange(ByRef ChangeW As Object)
		m_HasDirectChange = True
		m_ChangeW = ChangeW
	End Sub
	''' <summary>
	''' Only the flag is reset; m_ChangeW keeps its reference until the next Set_DirectChange
	''' replaces it.
	''' </summary>
	Public Sub Erase_DirectChange()
		m_HasDirectChange = False
	End Sub
	'MAP
	Public Sub Set_AvxInData(ByRef sAvxFile As String, ByRef sBlockName As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef sScale As Single, ByRef sAngle As Single, ByRef sProperties() As String)
		m_AvxFile = sAvxFile
		m_BlockName = sBlockName
		m_AvxX = x
		m_AvxY = y
		m_AvxZ = z
		m_AvxScale = sScale
		m_AvxAngle = sAngle
		m_AvxProp = VB6.CopyArray(sProperties)
	End Sub
	''' <summary>
	''' A non-empty block name makes this True even when IsFile rejects the file name. For example,
	''' an empty file name with block name "B" returns True.
	''' </summary>
	Public Function Has_AvxInData() As Boolean
		Has_AvxInData = IsFile(m_AvxFile)
		If Len(m_BlockName) Then
			Has_AvxInData = True
		End If
	End Function
	Public Sub Get_AvxInData(ByRef sAvxFile As String, ByRef sBlockName As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef sScale As Single, ByRef sAngle As Single, ByRef sProperties() As String)
		sAvxFile = m_AvxFile
		sBlockName = m_BlockName
		x = m_AvxX
		y = m_AvxY
		z = m_AvxZ
		sScale = m_AvxScale
		sAngle = m_AvxAngle
		sProperties = VB6.CopyArray(m_AvxProp)
	End Sub
	Public Sub Erase_AvxInData()
		m_AvxFile = vbNullString
		m_BlockName = vbNullString
		
		m_AvxX = 0
		m_AvxY = 0
		m_AvxZ = 0
		
		m_AvxScale = 0
		m_AvxAngle = 0
		Erase m_AvxProp
	End Sub
	'MAP
	Public Sub Class_Initialize_Renamed()
		' This goes through the avIndex setter. If o_index is 0 at construction, the getter keeps
		' falling back to o_index later.
		avIndex = o_index
	End Sub
	Public Sub New()
		Class_Initialize_Renamed()
	End Sub
	
End Class

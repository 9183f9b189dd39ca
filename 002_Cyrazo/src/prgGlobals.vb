' Holds the shared constants (file extensions, record tags, shape type codes, color and list
' limits) and a set of parallel object arrays. In these arrays, slot i of every array belongs to
' the same instance. RedimPreserveObject resizes all the arrays together, IncMaxIndex grows them
' by one slot using the shared counter o_MaxIndex, and TerminateObject releases one slot across
' all of them. The Item extension reads a slot from any of the arrays.
Option Strict Off
Option Explicit On
Module prgGlobals
	Public Const SVGTextHeightFactor As Single = 0.9!
	Public Const FileExt As String = "AVX"
	Public Const TemporaryFile As String = "TEMP"
	Public Const FileDirExt As String = "AVF"
    Public Const C_ANIMATE_EXT As String = "AAF"
	Public Const TempFrace As String = "@AV"
	Public Const c_All As Short = 0
	Public Const c_Selected As Short = 1
    Public Const c_MaxCyrazoLineStyles As Short = 255
	Public Const c_MinCyrazoColors As Short = 15
    Public Const c_MaxCyrazoColors As Short = 255
    ''' <summary>
    ''' The four special color indices start just above c_MaxCyrazoColors, so they never collide
    ''' with a palette entry.
    ''' </summary>
    Public Const c_BackgroundColorIndex As Short = 256
    Public Const c_GridColorIndex As Short = 257
    Public Const c_SelectionColorIndex As Short = 258
    Public Const c_CrossHairColorIndex As Short = 259
	Public Const c_ApiTextDel1 As Short = 1
	Public Const c_ApiTextDel2 As Short = 2
	Public Const c_ApiTextDel3 As Short = 3
	Public Const c_TextDel As Short = 13
    Public Const c_BoldText As Short = 800
	Public Const c_NormalText As Short = 600
    Public Const c_TextHeightFactor As Single = 0.82!
	Public Const c_MinFonts As Short = 8
    Public Const c_MaxFonts As Short = 247
    Public Const c_MaxLayers As Short = 255
	Public Const c_CompanyName As String = "Weldelia Software"
    Public Const D_DemoMSG1 As String = "Not Registered - Cyrazo Vector .NET"
    Public Const D_DemoMSG2 As String = "Not Registered - Cyrazo-CAD"
	Public Const D_Clipboard As String = "CYRAZO Clipboard Data Version 1.1"
	Public Const c_BlockID As String = "[BLK]"
	Public Const c_WmfID As String = "[WMF]"
	Public Const c_BmpID As String = "[BMP]"
	Public Const c_TempID As String = "[TMP]"
    Public Const c_AnimID As String = "[AAF]"
    Public Const D_TrialEndMSG As String = "Trial period has expired. If you wish you can order Cyrazo Vector .NET from www.cyrazo-software.example."
    Public Const D_ProductName As String = "Cyrazo Vector .NET"
	Public Const C_TrialPeriod As Short = 30
	Public Const c_MaxSelectRecs As Integer = 10000
	Public Const c_MaxUndoRecs As Integer = 3000
	Public Const c_SingleToLong As Integer = 32000
	
	''' <summary>
	''' Shape type codes run 0 through 11, with 253 to 255 kept apart from that run.
	''' </summary>
	Public Const c_SolidShape As Short = 0
	Public Const c_PatternHatchShape As Short = 1
	Public Const c_PolygonShape As Short = 2
	Public Const c_VectorHatchShape As Short = 3
	Public Const c_BMPHatchShape As Short = 4
	Public Const c_WMFHatchShape As Short = 5
	Public Const c_AcadPatHatchShape As Short = 6
	Public Const c_ExVectorHatchShape As Short = 7
	Public Const c_TextShape As Short = 8
	Public Const c_ControlShape As Integer = 9
    Public Const c_SVGHatchShape As Short = 10
    Public Const c_DocumentShape As Short = 11
	Public Const c_DeleteExVectorHatchShape As Short = 253
	Public Const c_BMPShape As Short = 254
	Public Const c_WMFShape As Short = 255
	''' <summary>
	''' These aliases add no new codes: iCyrazoControl equals c_ControlShape (9) and
	''' Shape_TypeFilledMesh equals c_BMPShape (254).
	''' </summary>
	Public Const iCyrazoControl As Short = c_ControlShape
	Public Const Shape_TypeFilledMesh As CyrazoShapeType = c_BMPShape
	Public Const c_TextMaxHeight As Long = 10000
	Public Const c_NoMouse As Single = 5000
	Public Const e_BigNumber As Single = 10000000
	Public Const c_MaxPolylineLines As Integer = 1200
	Public Const c_MaxShapeApexes As Integer = 3850
	''' <summary>
	''' 1440 twips per inch divided by 2.54 centimetres per inch rounds to 567.
	''' </summary>
	Public Const C_TwipsPerCm As Integer = 567
	Public Const C_SmallScreenCm As Integer = 16
	Public Const XPolyline_i As Short = 10
	Public Const XBlockPolyline_i As Short = 12
	Public Const c_Comment1 As String = "Created by CYRAZO.DLL (http://www.cyrazo-software.example)"
	
	''' <summary>
	''' Each array below holds one object per instance, and a slot index means the same instance in
	''' all of them. Any array added here must also be added to TerminateObject and to both branches
	''' of RedimPreserveObject, or the bounds will drift apart.
	''' </summary>
	Public oMath() As avMath.cCyrazoMath
	Public oMouse() As cMouse
	Public oCyrazo() As cCyrazoNav
	Public oHandle() As cHandle
	Public oProp() As cCyrazoProp
	Public oDim() As cCyrazoDim
	Public oDirect() As cDirect
	Public oMemBLK() As cMemStream
	Public oMemCoordinate() As cMemStream
	Public oMemWMF() As cMemStream
	Public oMemBMP() As cMemStream
	Public oModCyrazo() As cModCyrazo
	Public oModLb1() As cModLb1
	Public oModSxd() As cModSxd
	Public oModEvents() As cModEvents
	Public oModSxd1() As cModSxd1
	Public oModSxd2() As cModSxd2
	Public oModSxd3() As cModSxd3
	Public oXmem() As cXmem
    Public oBmpScreen() As cBmpScreen
    Public oMarkRegion() As cAvMarkRegion
	Public oAvControls() As cAvControls
	Public oScreenGraph() As cGraphics
	Public oPrinterGraph() As cGraphics
    Public oMemAnimation() As cMemStream
	Public SerialNum As Integer
	Public init As Single
	Public mauro As Short
	Public xrv As Short
	Public mhn As String
	Public drve As String
	Public lastline As Short
	Public clsclr As Short
	Public drive As String
	Public screenmode As Short
	Public filehelp As String
	Public oAcad As cAcad
	
	Public D_DemoMSG As String
	Public fAutoReg As Boolean
	''' <summary>
	''' Highest slot index currently allocated in the instance arrays; IncMaxIndex raises it before
	''' resizing.
	''' </summary>
	Public o_MaxIndex As Integer
	Public o_index As Integer
	
	
	''' <summary>
	''' Releases every helper object of instance mIndex but keeps the slot, so other instances keep
	''' their indices and the arrays do not shrink. On Error Resume Next lets the remaining
	''' assignments run even when one array is Nothing or mIndex is outside its bounds.
	''' </summary>
	Sub TerminateObject(ByRef mIndex As Integer)
		On Error Resume Next
		oMath(mIndex) = Nothing
		oMouse(mIndex) = Nothing
		oCyrazo(mIndex) = Nothing
		oHandle(mIndex) = Nothing
		oProp(mIndex) = Nothing
		oDim(mIndex) = Nothing
		oDirect(mIndex) = Nothing
		oMemBLK(mIndex) = Nothing
		oMemCoordinate(mIndex) = Nothing
		oMemWMF(mIndex) = Nothing
		oMemBMP(mIndex) = Nothing
        oMemAnimation(mIndex) = Nothing
		oModCyrazo(mIndex) = Nothing
		oModLb1(mIndex) = Nothing
		oModSxd(mIndex) = Nothing
		oModEvents(mIndex) = Nothing
		oModSxd1(mIndex) = Nothing
		oModSxd2(mIndex) = Nothing
		oModSxd3(mIndex) = Nothing
		oXmem(mIndex) = Nothing
        oBmpScreen(mIndex) = Nothing
        oMarkRegion(mIndex) = Nothing
		oAvControls(mIndex) = Nothing
		oScreenGraph(mIndex) = Nothing
		oPrinterGraph(mIndex) = Nothing
	End Sub
	
	''' <summary>
	''' Gives every instance array the upper bound lDiast, i.e. lDiast + 1 slots, and keeps the
	''' objects in the retained slots. A larger bound adds empty slots and a smaller one drops the
	''' highest; lDiast = 3 yields slots 0 to 3.
	''' </summary>
	Sub RedimPreserveObject(ByVal lDiast As Integer)
		' A bound of 0 means no instances: every array becomes Nothing instead of keeping one
		' slot, so indexed access fails until a later call allocates again.
		If lDiast = 0 Then
			oMath = Nothing
			oMouse = Nothing
			oCyrazo = Nothing
			oHandle = Nothing
			oProp = Nothing
			oDim = Nothing
			oDirect = Nothing
			oMemBLK = Nothing
			oMemCoordinate = Nothing
			oMemWMF = Nothing
			oMemBMP = Nothing
            oMemAnimation = Nothing
			oModCyrazo = Nothing
			oModLb1 = Nothing
			oModSxd = Nothing
			oModEvents = Nothing
            oModSxd1 = Nothing
			oModSxd2 = Nothing
			oModSxd3 = Nothing
			oXmem = Nothing
			oBmpScreen = Nothing
            oMarkRegion = Nothing
			oScreenGraph = Nothing
			oAvControls = Nothing
			oPrinterGraph = Nothing
			Exit Sub
		End If
		ReDim Preserve oMath(lDiast)
		ReDim Preserve oMouse(lDiast)
		ReDim Preserve oCyrazo(lDiast)
		ReDim Preserve oHandle(lDiast)
		ReDim Preserve oProp(lDiast)
		ReDim Preserve oDim(lDiast)
		ReDim Preserve oDirect(lDiast)
		ReDim Preserve oMemBLK(lDiast)
		ReDim Preserve oMemCoordinate(lDiast)
		ReDim Preserve oMemWMF(lDiast)
		ReDim Preserve oMemBMP(lDiast)
        ReDim Preserve oMemAnimation(lDiast)
		ReDim Preserve oModCyrazo(lDiast)
		ReDim Preserve oModLb1(lDiast)
		ReDim Preserve oModSxd(lDiast)
		ReDim Preserve oModEvents(lDiast)
		ReDim Preserve oModSxd1(lDiast)
		ReDim Preserve oModSxd2(lDiast)
        ReDim Preserve oModSxd3(lDiast)
		ReDim Preserve oXmem(lDiast)
		ReDim Preserve oBmpScreen(lDiast)
        ReDim Preserve oMarkRegion(lDiast)
		ReDim Preserve oAvControls(lDiast)
		ReDim Preserve oScreenGraph(lDiast)
		ReDim Preserve oPrinterGraph(lDiast)
	End Sub
	
	''' <summary>
	''' From o_MaxIndex = 2 the counter becomes 3 and the arrays get slots 0 to 3. Starting from the
	''' default 0, the first call already allocates slots 0 and 1.
	''' </summary>
	Sub IncMaxIndex()
		o_MaxIndex = o_MaxIndex + 1
		RedimPreserveObject(o_MaxIndex)
	End Sub
	
    Public AuthorizeSerialNumber As String
    Public AuthorizeUserName As String
    ''' <summary>
    ''' MAX_CTRY equals the number of CTRY_ constants declared below, and each of those values is
    ''' that country's international telephone calling code.
    ''' </summary>
    Public Const MAX_CTRY As Integer = 5
    Public Const CTRY_GREECE As Integer = 30
    Public Const CTRY_UNITED_STATES As Integer = 1
    Public Const CTRY_ITALY As Integer = 39
    Public Const CTRY_FRANCE As Integer = 33
    Public Const CTRY_GERMANY As Integer = 49

    Public IsDXF2000 As Boolean
    Public lDXFHandle As Integer
    Public lDXFComplexStyleHandle As Integer

    ''' <summary>
    ''' Slot i of one of the instance arrays above, for callers that reach them as
    ''' oModSxd2.Item(i).
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Item(Of T)(ByVal aSlots() As T, ByVal i As Integer) As T
        ' An index outside the bounds throws IndexOutOfRangeException, and a Nothing array throws
        ' NullReferenceException.
        Return aSlots(i)
    End Function

End Module

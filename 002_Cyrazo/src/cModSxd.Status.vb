' Bridges the host controls and automation code to the drawing engine. It stores status flags,
' snap and grid spacing, and transform parameters in fields that other code reads. It packs and
' unpacks selected vertices as fixed-size string records. It runs attribute and property requests
' by filling shared staging arrays such as InHandles, raising a flag on oDim, running ShowObjects
' or a Cyrazo Action, and then copying the results out and erasing the arrays. Almost every member
' reaches its per-instance objects through avIndex, so the index must be set, or o_index must be
' valid, before any of them is called.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports System
Partial Friend Class cModSxd
	
	
	'New Size Variables
	'Variables having to do with the zoom definition and zoom
	' and scroll bar definition.
	
	'Variables having to do with CyrazoGetAttributes
	
	'Variables having to do with CyrazoGetProperties
	
	'This variables are used to check the osnap status
	'from Cad1.Vb(Form_MouseMove). and from Viewport.vb (UserControl_MouseDown)
	Public Function GetOSnapStatus() As CyrazoOSnapType
		
		' OsnapOn from SetCyrazoStatus lands here. Code 1 reports Node instead of Endpoint when
		' OnlyPointOn is 1. Code 8, and any code not listed, reports None.
		Select Case endpointon
			Case 1 'Endpoint + Node
				If OnlyPointOn = 1 Then
					GetOSnapStatus = CyrazoOSnapType.Node_o
				Else
					GetOSnapStatus = CyrazoOSnapType.Endpoint_o
				End If
			Case 2
				GetOSnapStatus = CyrazoOSnapType.Midpoint_o
			Case 3
				GetOSnapStatus = CyrazoOSnapType.Nearest_o
			Case 4
				GetOSnapStatus = CyrazoOSnapType.Perpendicular_o
			Case 5
				GetOSnapStatus = CyrazoOSnapType.Intersection_o
			Case 6
				GetOSnapStatus = CyrazoOSnapType.Tangent_o
			Case 7
				GetOSnapStatus = CyrazoOSnapType.Quadrant_o
			Case 9
				GetOSnapStatus = CyrazoOSnapType.User_o
			Case Else
				GetOSnapStatus = CyrazoOSnapType.None_o
		End Select
	End Function
	'-------------------------------------------------------------------------------
	'NOTE: PLEASE DO NOT DEIMPLEMENT ANY OBJECT VARIABLE'S FUNCTIONS. IMPLEMENTED
	'FUNCTIONS IN THIS FILE ARE FUNCTIONS EXECUTED BY OTHER OBJECT'S.
	'FOR EXAMPLE, ALL MODIFY FUNCTIONS FOR THE PROPERTY OBJECT, OR FUNCTIONS
	'THAT ARE USED BY VIEWPORT.CLS
	'-------------------------------------------------------------------------------
	
	
	
	'ANY Spaceing that isn't erased, causes
	'extra lines to be drawn. Very Strange.
	'PageHasBorder(0) is for no layers
	Public Sub ErasePageBorder()
		' ReDim without Preserve resets every flag to False and sizes the array to MaxLayer+1
		' entries, 0 through MaxLayer. When MaxLayer is 0 or less, the array keeps its current
		' size and contents.
		If MaxLayer > 0 Then ReDim PageHasBorder(MaxLayer)
	End Sub
	
	'Erase all Zoom files From WorkDir
	Public Sub EraseAllZoomFiles()
		Dim sFiles() As String
		Dim sTextFiles() As String
		Dim sEachFile As String
		' Errors are skipped silently. If GetFiles fails, for example on a missing directory, its
		' array stays Nothing and the Nothing checks below skip the deletion loop. A file Kill
		' cannot delete is left behind.
		On Error Resume Next
		' No files are touched unless zoom memory is enabled for this instance and a work
		' directory is set.
		If Not oProp(avIndex).ZoomMemoryOn Then Exit Sub
		If oDim(avIndex).sWorkDir Is Nothing Then Exit Sub
		sFiles = Directory.GetFiles(oDim(avIndex).sWorkDir, "Zoom*.bmp")
		sTextFiles = Directory.GetFiles(oDim(avIndex).sWorkDir, "Zoom*.txt")
		
		If Not sFiles Is Nothing Then
			If sFiles.Length > 0 Then
				For Each sEachFile In sFiles
					Kill(sEachFile)
				Next 
			End If
		End If
		
		If Not sTextFiles Is Nothing Then
			If sTextFiles.Length > 0 Then
				For Each sEachFile In sTextFiles
					Kill(sEachFile)
				Next 
			End If
		End If
	End Sub
	
	
	''' <summary>
	''' Copies each flag from the status record into its own field. Three are renamed on the way:
	''' OsnapOn goes into endpointon, which GetOSnapStatus reads, SelectVertices into SelectV, and
	''' SelectAdd into seladd. Always returns True.
	''' </summary>
	Public Function SetCyrazoStatus(ByRef CyrazoStatus As CyrazoStatus_t) As Boolean
		zoomon = CyrazoStatus.zoomon
		selecton = CyrazoStatus.selecton
		rotateon = CyrazoStatus.rotateon
		mirroron = CyrazoStatus.mirroron
		scaleon = CyrazoStatus.scaleon
		StretchOn = CyrazoStatus.StretchOn
		moveon = CyrazoStatus.moveon
		lineon = CyrazoStatus.lineon
		endpointon = CyrazoStatus.OsnapOn
		intersecon = CyrazoStatus.intersecon
		SelectV = CyrazoStatus.SelectVertices
		SnapOn = CyrazoStatus.SnapOn
		OrthoOn = CyrazoStatus.OrthoOn
		GridOn = CyrazoStatus.GridOn
		seladd = CyrazoStatus.SelectAdd
		pointOn = CyrazoStatus.pointOn
		SetCyrazoStatus = True
	End Function
	
	
	
	''' <summary>
	''' CancelMulti receives zeroed numbers and empty strings. Any values it writes back into these
	''' locals are discarded when this Sub returns.
	''' </summary>
	Public Sub CancelMultiOn()
		Dim l As Single
		Dim lR As Single
		Dim lRR As Single
		Dim line As Single
		Dim vss1L As Single
		Dim vsel1L As Single
		Dim lwidth As Single
		Dim vselx1L As Single
		Dim vselx2L As Single
		Dim H As Single
		Dim itext As String
		Dim sp_t As String
		sp_t = ""
		itext = ""
		oModSxd1(avIndex).CancelMulti(MultiOn, itext, sp_t, l, lR, lwidth, vselx1L, vselx2L, vss1L, H, vsel1L)
	End Sub
	
	Public Sub SetSynt(ByRef newSynt As Single)
		
		synt = newSynt
		
	End Sub
	
	Public Function GetMinX() As Single
		GetMinX = wdminx
	End Function
	
	Public Function GetMinY() As Single
		GetMinY = wdminy
	End Function
	Public Function GetSynt() As Single
		GetSynt = synt
	End Function
	
	Public Sub SetStretchBounds(ByRef vselx1L As Single, ByRef vsely1L As Single, ByRef vselx2L As Single, ByRef vsely2L As Single)
		' The corners go through SwapSingle, the same call NormalizeZoom uses to order corners,
		' before they are stored. Because the parameters are ByRef, any change it makes also
		' reaches the caller's variables.
		SwapSingle(vselx1L, vsely1L, vselx2L, vsely2L)
		selx1L = vselx1L
		sely1L = vsely1L
		selx2L = vselx2L
		sely2L = vsely2L
	End Sub
	
	Public Sub SetSelText(ByRef newSelText As String)
		SelText = newSelText
	End Sub
	
	''' <summary>
	''' VertexSel holds VertRec-character records, each made of two 4-character Mks values (X then
	''' Y), as SetVertexSelectPoints writes them. With the default of 8, a 24-character string
	''' yields points 1 to 3. Index 0 and z are never filled.
	''' </summary>
	Public Function GetVertexSelectPoints(ByRef X() As Single, ByRef Y() As Single, ByRef z() As Single) As Integer
		Dim Temp1 As String
		Dim i As Integer
		Dim nCount As Integer
		If VertRec = 0 Then VertRec = 8
		' With an empty string or SelectPoints off, the output arrays are left alone and the
		' result is 0.
		If VB.Len(VertexSel) Then
			If oDim(avIndex).SelectPoints Then
				nCount = VB.Len(VertexSel) / VertRec
				ReDim X(nCount), Y(nCount), z(nCount)
				For i = 1 To nCount
					Temp1 = VB.Mid(VertexSel, (i - 1) * VertRec + 1, VertRec)
					X(i) = cvs(VB.Mid(Temp1, 1, 4))
					Y(i) = cvs(VB.Mid(Temp1, 5, 4))
				Next 
				GetVertexSelectPoints = nCount
			End If
		End If
	End Function
	
	''' <summary>
	''' The count comes from X alone, so Y must hold at least as many elements; z is not read. The
	''' string is rebuilt from scratch, and ShowVertices runs even when it ends up empty.
	''' </summary>
	Public Function SetVertexSelectPoints(ByRef X() As Single, ByRef Y() As Single, ByRef z() As Single) As Boolean
		Dim l As Integer
		Dim i As Integer
		l = UboundSngX(X)
		VertexSel = vbNullString
		If l > 0 Then
			For i = 1 To l
				VertexSel = VertexSel & Mks(X(i)) & Mks(Y(i))
			Next 
		End If
		SetVertexSelectPoints = True
		oModCyrazo(avIndex).ShowVertices(VertexSel, VertRec, SelClr, False)
	End Function
	'Executed by CyraZoAuotomation Class
	Public Sub SetCordXY(ByRef x1 As Single, ByRef y1 As Single)
		'Cord is used to set the starting cordinates
		' for a command when coming from the OCX
		m_x1 = x1
		m_y1 = y1
		m_Cord = True
	End Sub
	Public Property avIndex() As Integer
		Get
			' A stored index of 0 means "not set", so the getter falls back to o_index. Setting
			' the property to 0 therefore makes the next read return o_index.
			If m_Index = 0 Then
				m_Index = o_index
			End If
			avIndex = m_Index
		End Get
		Set(ByVal Value As Integer)
			m_Index = Value
		End Set
	End Property
	
	''' <summary>
	''' Each shared array is erased only if it is currently allocated.
	''' </summary>
	Public Sub EraseArrays()
		If Not vAttr Is Nothing Then
			Erase vAttr
		End If
		
		If Not InHandles Is Nothing Then
			Erase InHandles
		End If
		
		If Not OutHandles Is Nothing Then
			Erase OutHandles
		End If
		
		If Not CountHandles Is Nothing Then
			Erase CountHandles
		End If
		
		If Not lExistXpolylineIDs Is Nothing Then
			Erase lExistXpolylineIDs
		End If
		
		If Not vPropArr Is Nothing Then
			Erase vPropArr
		End If
		
		If Not iPropType Is Nothing Then
			Erase iPropType
		End If
		
		If Not vPropData Is Nothing Then
			Erase vPropData
		End If
		
		If Not TransFormArr Is Nothing Then
			Erase TransFormArr
		End If
		
		If Not ClipHandles Is Nothing Then
			Erase ClipHandles
		End If
		
		If Not ClipzOrder Is Nothing Then
			Erase ClipzOrder
		End If
	End Sub
	
	Public Function SetInHandles(ByRef avMyHandles() As Integer) As Boolean
		Dim l As Integer
		l = UboundLngX(avMyHandles)
		
		' When the count is 0, InHandles keeps its previous contents and the result is False.
		If l Then
			ReDim InHandles(l)
			InHandles = VB6.CopyArray(avMyHandles)
			SetInHandles = True
		End If
	End Function
	
	'This function is executed from CyraZo COM and ActiveX Controls
	'It is used after GetAttributes
	Public Sub ClearMouseCrossHair()
		' Calls CrossHair with the last stored cursor position and state, then sets that stored
		' position to -1, -1.
		CrossHair(oldxm, oldym, oldstauros, oldselecton)
		ResetMousePos()
	End Sub
	
	Public Sub ResetMousePos()
		oldxm = -1 'CurX
		oldym = -1 'CurY
	End Sub
	
	'Not really erase, but reset
	Public Sub EraseClipHandlesArr()
		' Unlike Erase, this leaves one element at index 0 in each array, so both arrays stay
		' allocated.
		ReDim ClipHandles(0)
		ReDim ClipzOrder(0)
	End Sub
	
	Public Sub GetClipHandlesArr(ByRef avMyHandles() As Integer, ByRef zOrder() As Integer)
		Dim l As Integer
		' Both output arrays are replaced by copies of ClipHandles and ClipzOrder.
		l = UboundLngX(ClipHandles)
		ReDim avMyHandles(l)
		ReDim zOrder(l)
		avMyHandles = VB6.CopyArray(ClipHandles)
		zOrder = VB6.CopyArray(ClipzOrder)
	End Sub
	
	''' <summary>
	''' Returns False, the function default, when no handles are given or Properties_On is off.
	''' </summary>
	Public Function GetSxdAttributes(ByRef avMyHandles() As Integer, ByRef avAttr() As CyrazoAttributes_t) As Boolean
		Dim l As Single
		Dim i As Integer
		l = UboundLngX(avMyHandles)
		
		If l Then
			If Not oDim(avIndex).Properties_On Then Exit Function
			' fExitAction stays True and fError is cleared for the duration of the ShowObjects
			' pass. Both flags are reset at the end, so the next request starts clean.
			oDim(avIndex).fExitAction = True
			oDim(avIndex).fError = False
			ReDim InHandles(l)
			ReDim avAttr(l)
			' vAttr is sized before ShowObjects runs with GetAttr set, and entries 1 to l are
			' copied out afterwards. An entry that was not filled comes back as a default record.
			ReDim vAttr(l)
			
			InHandles = VB6.CopyArray(avMyHandles)
			oDim(avIndex).GetAttr = True
			
			Call ShowObjects((0))
			oDim(avIndex).GetAttr = False
			For i = 1 To l
				avAttr(i) = vAttr(i)
			Next 
			' The staging arrays are erased once the results are copied out.
			Erase InHandles
			Erase vAttr
			If oDim(avIndex).fError Then
				GetSxdAttributes = False
			Else
				GetSxdAttributes = True
			End If
			oDim(avIndex).fError = False
			oDim(avIndex).fExitAction = False
		End If
	End Function
	
	''' <summary>
	''' Follows the same sequence as GetSxdAttributes, but with the GetProperty flag and three
	''' result arrays. It also returns False when the property array comes back with an upper bound
	''' of 0, meaning nothing was produced.
	''' </summary>
	Public Function GetSxdProperties(ByRef avMyHandles() As Integer, ByRef iType() As CyrazoItemType, ByRef vProperies() As Object, ByRef vData() As Object) As Boolean
		Dim l As Single
		l = UboundLngX(avMyHandles)
		
		If l Then
			If Not oDim(avIndex).Properties_On Then Exit Function
			oDim(avIndex).fExitAction = True
			oDim(avIndex).fError = False
			ReDim InHandles(l)
			ReDim vPropArr(l)
			ReDim iPropType(l)
			ReDim vPropData(l)
			InHandles = VB6.CopyArray(avMyHandles)
			oDim(avIndex).GetProperty = True
			Call ShowObjects((0))
			oDim(avIndex).GetProperty = False
			vProperies = VB6.CopyArray(vPropArr)
			iType = VB6.CopyArray(iPropType)
			vData = VB6.CopyArray(vPropData)
			Erase vPropArr
			Erase InHandles
			Erase iPropType
			Erase vPropData
			If oDim(avIndex).fError Then
				GetSxdProperties = False
			ElseIf UboundVarX(vProperies) = 0 Then 
				GetSxdProperties = False
			Else
				GetSxdProperties = True
			End If
			oDim(avIndex).fError = False
			oDim(avIndex).fExitAction = False
		End If
	End Function
	
	''' <summary>
	''' Runs only when a handle count is given, Properties_On is on, and CheckSelectString accepts
	''' the selection. The inputs are staged into the shared arrays, and then a Copy_c command runs
	''' with the SetProperty and AutoAction flags raised.
	''' </summary>
	Public Function SetSxdProperties(ByRef avMyHandles() As Integer, ByRef iType() As CyrazoItemType, ByRef vProperies() As Object, ByRef vData() As Object) As Boolean
		Dim l As Single
		l = UboundLngX(avMyHandles)
		
		If l Then
			If Not oDim(avIndex).Properties_On Then Exit Function
			oDim(avIndex).fError = False
			If CheckSelectString(avIndex) Then
				ReDim InHandles(l)
				ReDim vPropArr(l)
				ReDim iPropType(l)
				ReDim vPropData(l)
				InHandles = VB6.CopyArray(avMyHandles)
				vPropArr = VB6.CopyArray(vProperies)
				iPropType = VB6.CopyArray(iType)
				vPropData = VB6.CopyArray(vData)
				oDim(avIndex).SetProperty = True
				oDim(avIndex).AutoAction = True
				' Sets x1dist and y1dist to zero so that no move distance left over from an
				' earlier command reaches the Copy_c action.
				SetMoveData(0, 0)
				oCyrazo(avIndex).Command = CyrazoCommand.Copy_c
				oCyrazo(avIndex).Action()
				oDim(avIndex).AutoAction = False
				oDim(avIndex).SetProperty = False
				
				Erase vPropArr
				Erase InHandles
				If oDim(avIndex).fError Then
					SetSxdProperties = False
				Else
					SetSxdProperties = True
				End If
				oDim(avIndex).fError = False
			End If
		End If
	End Function
	
	'Executed By CyrazoAutomation Class
	Public Sub SetSnap(ByRef fSnapOn As Boolean, ByRef SnapX As Single, ByRef SnapY As Single)
		GridMdx = SnapX
		GridMdy = SnapY
		If fSnapOn Then
			SnapOn = 1
		Else
			SnapOn = 0
		End If
		' Snap is forced off when either spacing is 0, even if it was requested. The spacing
		' values are still stored. For example, SetSnap(True, 5, 0) stores 5 and 0 but leaves
		' SnapOn at 0.
		If GridMdx = 0 Or GridMdy = 0 Then SnapOn = 0
	End Sub
	Public Sub SetGrid(ByRef fGridOn As Boolean, ByRef GridX As Single, ByRef GridY As Single)
		GridDX = GridX
		GridDY = GridY
		If fGridOn Then
			GridOn = 1
		Else
			GridOn = 0
		End If
		' Applies the same rule as SetSnap: a grid with a zero spacing on either axis is switched
		' off.
		If GridX = 0 Or GridY = 0 Then GridOn = 0
	End Sub
	Public Function GetSnap(ByRef GridMdx1 As Single, ByRef GridMdy1 As Single) As Boolean
		GridMdx1 = GridMdx
		GridMdy1 = GridMdy
		' This getter also writes state: a zero spacing switches SnapOn off before the result is
		' computed.
		If GridMdx1 = 0 Or GridMdy1 = 0 Then SnapOn = 0
		If SnapOn = 1 Then
			GetSnap = True
		Else
			GetSnap = False
		End If
	End Function
	
	Public Function SetSnapDxy(ByRef stepX As Single, ByRef stepY As Single) As Boolean
		' Negative steps are rejected with False. Zero is accepted and staged in NewGridMdx and
		' NewGridMdy for the Snap_c action that follows.
		If stepX < 0 Or stepY < 0 Then Exit Function
		NewGridMdx = stepX
		NewGridMdy = stepY
		oDim(avIndex).AutoAction = True
		oCyrazo(avIndex).Command = CyrazoCommand.Snap_c
		oCyrazo(avIndex).Action()
		oDim(avIndex).AutoAction = False
		SetSnapDxy = True
	End Function
	
	Public Sub SetMoveData(ByRef xDist As Single, ByRef yDist As Single)
		x1dist = xDist
		y1dist = yDist
	End Sub
	Public Sub SetRotateData(ByRef rotx1 As Single, ByRef roty1 As Single, ByRef theta1 As Single)
		' SetScaleData writes RotX and RotY too, so whichever of the two runs last sets the
		' reference point.
		RotX = rotx1
		RotY = roty1
		theta = theta1
	End Sub
	
	Public Sub SetMirrorData(ByRef amirx1 As Single, ByRef amiry1 As Single, ByRef amirx2 As Single, ByRef amiry2 As Single)
		mirX1 = amirx1
		mirY1 = amiry1
		mirX2 = amirx2
		mirY2 = amiry2
	End Sub
	
	Public Sub SetScaleData(ByRef rotx1 As Single, ByRef roty1 As Single, ByRef x1dist1 As Single, ByRef y1dist1 As Single)
		RotX = rotx1
		RotY = roty1
		ScaleX = x1dist1
		ScaleY = y1dist1
	End Sub
	Public Sub SetTransformArray(ByRef TransArr(,) As Single)
		TransFormArr = VB6.CopyArray(TransArr)
	End Sub
	
	
	'Used to Determine whether to erase any selected items when
	'undo option is selected. To find this out, the .Vb checks
	' if in smalldim a select was canceled by a pan or zoom command.
	Public Function GetScrollChange() As Boolean
		' Reads the flag and clears it, so a second call returns False until oDim sets the flag
		' again.
		GetScrollChange = oDim(avIndex).fScrollchange
		oDim(avIndex).fScrollchange = False
		
	End Function
	
	Public Function GetNowIn() As Short
		'Executed by Form_KeyPress if esc key is pressed
		GetNowIn = nowin
	End Function
	
	Public Sub GetScrollData(ByRef mdminx As Single, ByRef mdminy As Single, ByRef mdmaxx As Single, ByRef mdmaxy As Single, ByRef mzx1 As Single, ByRef mzy1 As Single, ByRef mzx2 As Single, ByRef mzy2 As Single, ByRef mXsclorll As Single, ByRef mYsclorll As Single, ByRef mXsclorllp As Single, ByRef mYsclorllp As Single)
		
		mdminx = wdminx
		mdminy = wdminy
		mdmaxx = wdmaxx
		mdmaxy = wdmaxy
		mzx1 = zx1
		mzy1 = zy1
		mzx2 = zx2
		mzy2 = zy2
		mXsclorll = Xsclorll
		mYsclorll = Ysclorll
		mYsclorllp = Ysclorllp
		mXsclorllp = Xsclorllp
		
	End Sub
	
	
	
	
	'Executed by GetCyrazoStatus (CAD.Vb)
	Public Function GetPolyLnOn() As Boolean
		If polyLnOn = 1 Then
			GetPolyLnOn = True
		Else
			GetPolyLnOn = False
		End If
		
		
	End Function
	
	
	
	'Executed by Form_KeyDown (Cad1.vb)
	Public Function fActionInProgress() As Boolean
		' An action counts as in progress when a point select, pan or dynamic zoom is active on
		' oDim.
		If oDim(avIndex).SelectPoints Or oDim(avIndex).PanOn Or oDim(avIndex).ZoomDynamicOn Then fActionInProgress = True : Exit Function
		' Drag, line and extend count only while their matching off value is 0. Extend is also
		' ignored when energty is 4.
		If zoomon Or (dragon And dragoff = 0) Or (lineon And lineoff = 0) Or (extendon And extendoff = 0 And energty <> 4&) Then fActionInProgress = True : Exit Function
		fActionInProgress = False
	End Function
	
	
	'Used when Showprop is displayed.
	Public Sub RefreshProprerties()
		' Passes the current settings to ReadCyrazoProperties. Two of the arguments are literal
		' zeros.
		oProp(avIndex).ReadCyrazoProperties(Stclr, SelClr, BakRnd, GrClr, 0, GridClr, GrPax, GrStyle, GrSthZ1, GrSthZ2, SnapOn, GridMdx, GridMdy, GridOn, GridDX, GridDY, _
			Hdist, Htheta, Hin, Hbrd, HMask, 0, DivGrStyle, horind, selectw, ZoomUndoOn, FastTextOn, ArcPoints, Arrdst, CpWall, WallWidth, GrTxtSt, GrtxtScl, _
			LtypeScl, GrPtype, SlPointW, SelectStay, IconExpain)
	End Sub
	
	
	' Function that returns the maximum number of items in
	' the select set.
	Public Function MaxSelectedItems() As Integer
		Dim l As Integer
		Dim j As Short
		j = 3
		
		' Each entry in SelectStr is 3 characters long, so a 12-character string reports 4 items.
		' When the string starts with AllSp, the count comes from Analyze(6) instead. An empty
		' string reports 0.
		If VB.Len(SelectStr) Then
			If (VB.Mid(SelectStr, 1, j)) = AllSp Then
				l = 6
				MaxSelectedItems = Analyze((l))
			Else
				MaxSelectedItems = VB.Len(SelectStr) / j
			End If
		End If
	End Function
	
	' A Cancel option was selected.
	Public Function GetEraseOn() As Short
		GetEraseOn = eraseon
	End Function
	
	
	
	Private Function GetProgressType(ByVal energ As Short) As CyrazoProgress
		' Codes 31 and 205 map to Redraw, 32 to Extends and 50 to Autolimits. Any other code
		' returns the enumeration's zero value.
		If energ = 31 Or energ = 205 Then
			GetProgressType = CyrazoProgress.Redraw_p
		ElseIf energ = 32 Then 
			GetProgressType = CyrazoProgress.Extends_p
		ElseIf energ = 50 Then 
			GetProgressType = CyrazoProgress.Autolimits_p
		End If
	End Function
	
	'This is the centeralized action205 to executed as the last action206, zoom, extent, or
	'autolimit
	Public Sub ExecShowObjects(ByRef energty As Short)
		Dim fHoldSkip As Boolean
		' The zoom window is passed to CheckZoomBounds before any drawing, and SkipDraw is saved
		' here and restored at the end.
		Call CheckZoomBounds(zx1, zy1, zx2, zy2, wdminx, wdminy, wdmaxx, wdmaxy, scrwx, scrwy)
		fHoldSkip = oDim(avIndex).SkipDraw
		
		If oBmpScreen(avIndex).IsSmallZoom(zx1, zy1, zx2, zy2, energty) Then
			' For a small zoom, the zoom bitmap is cleared only if a clear was requested and no
			' bitmap is being created. ShowObjects then runs with fIsDrawingSmallZoom raised.
			If oBmpScreen(avIndex).oZoomBitmap.fClearScreen = True And oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap = False Then
				oBmpScreen(avIndex).ClearZoomBitmap(zx1, zy1, zx2, zy2)
			End If
			oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = True
			ProgressType = GetProgressType(energty)
			Call ShowObjects((0))
			oBmpScreen(avIndex).oZoomBitmap.fIsDrawingSmallZoom = False
		Else
			'  We need to reset this between Zoom Call from
			'  smalldim.vb
			If energty = 50 Then oDim(avIndex).SkipDraw = True
			ProgressType = GetProgressType(energty)
			' If DrawZoomBitmap returns False, SkipDraw is cleared and ShowObjects runs. Otherwise
			' ResetAllZoomPos runs first and ShowObjects is called with SkipDraw set.
			If Not oBmpScreen(avIndex).DrawZoomBitmap(zx1, zy1, zx2, zy2) Then
				oDim(avIndex).SkipDraw = False
				Call ShowObjects((0))
			Else
				Call ResetAllZoomPos()
				oDim(avIndex).SkipDraw = True
				Call ShowObjects((0))
			End If
		End If
		
		' The clear request is consumed on every path, and SkipDraw returns to the caller's value.
		oBmpScreen(avIndex).oZoomBitmap.fClearScreen = False
		oDim(avIndex).SkipDraw = fHoldSkip
	End Sub
	
	''' <summary>
	''' Widens the zoom window on one axis so that its shape matches the screen, scrwx by scrwy. A
	''' window of zero width or height is left unchanged, which also avoids dividing by zero.
	''' </summary>
	Private Sub NormalizeZoom(ByRef ZoomX1 As Single, ByRef ZoomY1 As Single, ByRef ZoomX2 As Single, ByRef ZoomY2 As Single)
		Dim ratiox As Single
		Dim ratioy As Single
		Dim ratio As Single
		
		On Error Resume Next
		
		If ZoomX1 = ZoomX2 Or ZoomY1 = ZoomY2 Then Exit Sub
		
		'Here we check to see if the user input x1>x2, y1>y2
		'That is zx1 > zx2 etc..
		SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
		
		' The screen size is converted to Integer before the ratios are computed.
		Dim xScale As Integer = scrwx
		
		Dim yScale As Integer = scrwy
		
		ratiox = xScale / (ZoomX2 - ZoomX1)
		ratioy = yScale / (ZoomY2 - ZoomY1)
		
		' The smaller ratio belongs to the axis that constrains the fit. The other axis gets a
		' factor above 1 below.
		If ratiox < ratioy Then
			ratio = ratiox
		Else
			ratio = ratioy
		End If
		
		' Example with an 800 by 600 screen and a window from 0,0 to 100,100. ratiox is 8, ratioy
		' is 6, so ratio is 6. CurrentX is 800/600, about 1.333, and CurrentY is 1. ZoomX2 becomes
		' about 133.33 and ZoomY2 stays 100, giving a 4:3 window.
		Dim CurrentX As Single = xScale / ((ZoomX2 - ZoomX1) * ratio)
		Dim CurrentY As Single = yScale / ((ZoomY2 - ZoomY1) * ratio)
		ZoomY2 = ZoomY1 + ((ZoomY2 - ZoomY1) * CurrentY)
		ZoomX2 = ZoomX1 + ((ZoomX2 - ZoomX1) * CurrentX)
		
		'Here we make sure that zx1 < zx2, zy1 < zy2
		Call SwapSingle(ZoomX1, ZoomY1, ZoomX2, ZoomY2)
	End Sub
End Class

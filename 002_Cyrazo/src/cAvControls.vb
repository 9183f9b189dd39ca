' Keeps the registry of on-canvas controls for one view (avIndex), and draws and hit-tests them.
' Shape records whose fill type has iType = iCyrazoControl are passed to AddCyrazoControl. It keys
' each control by parent handle (lFlags) and index (lHatchIndex), parses its pattern string into
' the slot's fields and builds a device-pixel GDI region; slots run from 1 to mMaxControls, and 0
' serves as "not found". RefreshControls and DrawControls paint the existing controls in z-order
' onto m_hDC, which both may swap temporarily for another DC. MouseInControl, PointInControl and
' ParentHandleControlClick hit-test those regions, checking open drop-down list polygons first,
' and repaint controls as highlighted, normal or pressed. InitCyrazoControls must precede a
' recording pass: it turns the control recorder on and arms fBeginAdding, and PaintControl
' switches the recorder off again.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Public Class cAvControls
	''' <summary>
	''' What MouseInControl and PointInControl return when no control is there, as cCyrazo does.
	''' </summary>
	Private Const NO_CURSOL_CONTROL As Integer = -1
	''' <summary>
	''' One slot per recorded control. lpPointX/lpPointY hold nCount outline points in drawing
	''' units, read from index 1. XYRegion holds the same points converted to device pixels from
	''' index 0, after dx/dy have been added.
	''' </summary>
	Private Structure CyrazoControlData
		'
		Dim bExist As Boolean
		Dim ParentHandle As Integer
		Dim Index As Integer
		Dim bListIsOpen As Boolean
		Dim bSorted As Boolean
		Dim ListFirstLine As Integer
		''' <summary>
		''' -1 is used as "no list line chosen"; ParentHandleControlClick resets it to -1 after
		''' reading a choice.
		''' </summary>
		Dim ListCurrentLine As Integer
		'
		Dim lpPointX() As Single 'point, x data
		Dim lpPointY() As Single 'point, y data
		Dim XYRegion() As modUpgradeFunctions.POINTAPI
		Dim nCount As Integer 'number of points
		Dim mFillType As CyrazoFill_t 'fill type
		Dim ShapeType As CyrazoShapeType 'shape type
		Dim shBrdClr As Short 'border color
		Dim lBrdWidth As Integer 'border width
		Dim shBrdStyle As Short 'border style
		''' <summary>
		''' Holds a CyrazoControlStatus value; RepaintControl casts it back, and PaintControl
		''' overwrites it with each status it paints.
		''' </summary>
		Dim Status As Integer
		'
		Dim eType As CyrazoControlType
		Dim nWidth As Single
		Dim nHeight As Single
		Dim sName As String
		Dim sTag As String
		Dim lStartBackColor As Integer
		Dim lEndBackColor As Integer
		Dim lHighlightColor As Integer
		Dim lTextFillColor As Integer
		Dim lTextPathColor As Integer
		Dim iStyle As Short
		Dim sCaption As String
		Dim sFontName As String
		Dim nFontScale As Single
		Dim bFontBold As Boolean
		Dim bFontItalic As Boolean
		Dim bFontUnderline As Boolean
		Dim bFontStrikeOut As Boolean
		Dim lFontCharset As Integer
		Dim nOpacity As Single
		Dim bEnable As Boolean
		Dim bPrintable As Boolean
		Dim iBorder As Short
		Dim sTooltipText As String
		Dim iMutliLines As Integer
		Dim bVisible As Boolean
		Dim bLocked As Boolean
		Dim iMousePointer As Integer
		Dim sMouseIcon As String
		Dim sPicture As String
		Dim sDisablePicture As String
		Dim sDownPicture As String
		Dim sHighlightedPicture As String
		Dim iMaxLength As Short
		Dim sText As String
		Dim iScrollBars As Short
		Dim iValue As Short
		Dim sList() As String
		Dim lItemData() As Integer
		Dim iAlignment As Short
		Dim iDecimals As Short
		'
		Dim TextX1 As Single
		Dim TextY1 As Single
		Dim TextX2 As Single
		Dim TextY2 As Single
		'
		Dim OpenListRectX() As Single
		Dim OpenListRectY() As Single
		Dim OpenListRegion As Integer
		'
		Dim iLayoutStyle As Short
		Dim bUseCustomColors As Boolean
		Dim sIcon As String
		Dim iDropDownHeight As Integer
		''' <summary>
		''' Offsets added to every outline point before conversion. ReCalcControls resets them to 0
		''' and sets them when hidden controls are shrunk away.
		''' </summary>
		Dim dx As Single
		Dim dy As Single
	End Structure
	''' <summary>
	''' 0 means "not set"; the avIndex getter then falls back to prgGlobals.o_index and keeps that
	''' value.
	''' </summary>
	Private m_Index As Integer
	''' <summary>
	''' Count of used slots, both existing and erased. The arrays are usually larger, because they
	''' grow in CBound steps.
	''' </summary>
	Private mMaxControls As Integer
	Private CyrazoControlsData() As CyrazoControlData
	''' <summary>
	''' Uses the same slot numbers as CyrazoControlsData. Each nonzero entry is a GDI region
	''' handle that this class deletes.
	''' </summary>
	Private mhRegion() As Integer 'associated region handle
	Private mBackColor As Integer
	''' <summary>
	''' State token from SaveDC in BeginControlSelectClipRegion; EndControlSelectClipRegion restores
	''' m_hDC to it and clears it.
	''' </summary>
	Private mHdcSaved As Integer
	''' <summary>
	''' Clip region selected into m_hDC between BeginControlSelectClipRegion and
	''' EndControlSelectClipRegion; deleted by either call and on terminate.
	''' </summary>
	Private ControlSelectClipRegion As Integer
	Private m_MouseOnControlCnt As Integer
	''' <summary>
	''' Set by InitCyrazoControls. The first AddCyrazoControl that finds no matching slot then wipes
	''' the registry before appending.
	''' </summary>
	Private fBeginAdding As Boolean
	Public bMyList As Boolean
	Public lControlIndex As Integer
	''' <summary>
	''' Growth step for the slot arrays when mMaxControls passes their upper bound.
	''' </summary>
	Const CBound As Integer = 2000
	''' <summary>
	''' Target DC for painting and hit-test guards; RefreshControls temporarily points it at another
	''' DC and restores it.
	''' </summary>
	Public m_hDC As Integer
	Public ClientX As Integer
	Public ClientY As Integer
	Public CurrentCyrazoControlType As CyrazoControlType
	Public CurrentCyrazoControlParentHandle As Integer
	Public CurrentCyrazoControlIndex As Integer
	Public CurrentCyrazoControlName As String
	Public CurrentCyrazoControlTag As String
	Public CurrentCyrazoControlStatus As Integer
	Public CurrentCyrazoMultilines As Integer
	Public m_RefreshControls As Boolean
	''' <summary>
	''' Stores copies of the list corners for the control matched by (ParentHandle, Index). It
	''' returns False when no slot matches, because ControlCntByHandle then yields 0.
	''' </summary>
	Public Function SetOpenList(ByRef ListRectX() As Single, ByRef ListRectY() As Single, ByRef ParentHandle As Integer, ByRef Index As Integer) As Boolean
		Dim cnt As Integer
		cnt = ControlCntByHandle(ParentHandle, Index)
		If cnt Then
			CyrazoControlsData(cnt).OpenListRectX = VB6.CopyArray(ListRectX)
			CyrazoControlsData(cnt).OpenListRectY = VB6.CopyArray(ListRectY)
			SetOpenList = True
		End If
	End Function
	''' <summary>
	''' Discards the list corners and deletes the list region of the matched control. bListIsOpen is
	''' cleared only when a region existed.
	''' </summary>
	Public Sub KillOpenList(ByRef ParentHandle As Integer, ByRef Index As Integer)
		Dim cnt As Integer
		cnt = ControlCntByHandle(ParentHandle, Index)
		CyrazoControlsData(cnt).OpenListRectX = Nothing
		CyrazoControlsData(cnt).OpenListRectY = Nothing
		If CyrazoControlsData(cnt).OpenListRegion Then
			DeleteObject(CyrazoControlsData(cnt).OpenListRegion)
			CyrazoControlsData(cnt).OpenListRegion = NULL_
			CyrazoControlsData(cnt).bListIsOpen = False
		End If
	End Sub
	''' <summary>
	''' Unlike KillOpenList, this clears bListIsOpen on every slot, whether or not that slot had a
	''' region.
	''' </summary>
	Public Sub KillAllOpenList()
		Dim i As Integer
		For i = 1 To mMaxControls
			CyrazoControlsData(i).OpenListRectX = Nothing
			CyrazoControlsData(i).OpenListRectY = Nothing
			If CyrazoControlsData(i).OpenListRegion Then
				DeleteObject(CyrazoControlsData(i).OpenListRegion)
				CyrazoControlsData(i).OpenListRegion = NULL_
			End If
			CyrazoControlsData(i).bListIsOpen = False
		Next i
	End Sub
	''' <summary>
	''' Repaints what lay behind a closed drop-down list by rebuilding the whole view off-screen:
	''' the current zoom bitmap, then the grid, then the controls, and finally one BitBlt onto the
	''' screen bitmap's DC. It returns True when bMyList is False or when the memory DC and bitmap
	''' were created. Callers free the list data only on True.
	''' </summary>
	Public Function RedrawBackofftheOpenList() As Boolean
		Dim ReturnValue As Boolean
		'
		Dim mhDC As Integer
		Dim CyrazoBitmap As Integer
		Dim hDC As Integer
		Dim Width As Integer
		Dim Heigth As Integer
		Dim hBmpPrevious As Integer
		'
		If bMyList = False Then
			RedrawBackofftheOpenList = True
		Else
			hDC = prgGlobals.oBmpScreen(avIndex).hDC
			Width = prgGlobals.oBmpScreen(avIndex).ScaleWidth
			Heigth = prgGlobals.oBmpScreen(avIndex).ScaleHeight
			mhDC = CreateCompatibleDC(hDC)
			If mhDC Then
				' The bitmap is one pixel larger each way than the scale size; only Width x Heigth
				' is copied back.
				CyrazoBitmap = CreateDIBSectionBitmap(mhDC, Width + 1, Heigth + 1)
			End If
			If CyrazoBitmap Then
				hBmpPrevious = SelectObject(mhDC, CyrazoBitmap)
			End If
			'
			If (mhDC <> 0 And CyrazoBitmap <> 0) Then
				If prgGlobals.oBmpScreen(avIndex).RedrawCurrentZoomBitmapTohDC(mhDC) Then
					Call prgGlobals.oModSxd(avIndex).RefreshGrid()
					Me.RefreshControls(mhDC)
					Call BitBlt(hDC, 0, 0, Width, Heigth, mhDC, 0, 0, SRCCOPY)
				Else
					' If the zoom bitmap cannot be replayed, a full redraw is requested instead,
					' and True is still returned.
					prgGlobals.oCyrazo(avIndex).Command = CyrazoCommand.Redraw_c
				End If
				'
				ReturnValue = True
				'
				SelectObject(mhDC, hBmpPrevious)
				DeleteObject(CyrazoBitmap)
				DeleteDC(mhDC)
			End If
		End If
		RedrawBackofftheOpenList = ReturnValue
	End Function
	''' <summary>
	''' Rebuilds the list region for one slot from scratch. The old region is always deleted, and a
	''' new one is made only when the stored corners have an upper bound of exactly 4. Hit tests
	''' call it for every slot on every pointer check.
	''' </summary>
	Public Sub CreateOpenListRegion(ByRef lRegCnt As Integer)
		Dim i As Integer
		Dim Upper As Integer
		Dim x As Integer
		Dim y As Integer
		If (lRegCnt > 0) And (lRegCnt <= mMaxControls) Then
			Upper = LibGen.UboundSngX(CyrazoControlsData(lRegCnt).OpenListRectX)
			If CyrazoControlsData(lRegCnt).OpenListRegion Then
				DeleteObject(CyrazoControlsData(lRegCnt).OpenListRegion)
				CyrazoControlsData(lRegCnt).OpenListRegion = NULL_
			End If
			'
			If Upper = 4 Then
				Dim ZoomBit As Boolean
				' m_ZoomBitmap is switched off around the point conversions and restored
				' afterwards, the same way CalcControlRegion does.
				ZoomBit = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap
				prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False
				'
				Dim Points(3) As modUpgradeFunctions.POINTAPI
				For i = 1 To Upper
					Call prgGlobals.oModSxd(avIndex).SxdLngPoint(CyrazoControlsData(lRegCnt).OpenListRectX(i), CyrazoControlsData(lRegCnt).OpenListRectY(i), x, y)
					' Shifts from the 1-based corners to the 0-based POINTAPI array: corner 1 goes
					' to Points(0) and corner 4 to Points(3).
					Points(i - 1).x = x
					Points(i - 1).y = y
				Next i
				'
				prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = ZoomBit
				' Fill mode 2 is the Win32 WINDING mode. The region is owned by the slot and freed
				' by KillOpenList, KillAllOpenList or KillControls.
				CyrazoControlsData(lRegCnt).OpenListRegion = CreatePolygonRgn(Points(0), 4, 2)
			End If
		End If
	End Sub
	Public Property MouseOnControlCnt() As Integer
		Get
			MouseOnControlCnt = m_MouseOnControlCnt
		End Get
		Set(ByVal Value As Integer)
			m_MouseOnControlCnt = Value
		End Set
	End Property
	Public Property avIndex() As Integer
		Set(ByVal Value As Integer)
			m_Index = Value
		End Set
		Get
			If m_Index = 0 Then
				m_Index = prgGlobals.o_index 'default
			End If
			avIndex = m_Index
		End Get
	End Property
	''' <summary>
	''' Paints all existing controls onto hDC if one is given, otherwise onto m_hDC; m_hDC is
	''' restored afterwards. Nothing is drawn while GetAvxHandles is nonzero, during printing, when
	''' AutoRedraw is off, when the view has zero size or when no control is recorded. In those
	''' cases it returns False. Otherwise it returns DrawControls' result, or False when a cached
	''' controls bitmap was used instead.
	''' </summary>
	Public Function RefreshControls(Optional ByRef hDC As Integer = 0) As Boolean
		Dim ReturnValue As Boolean
		'
		Dim theDC As Integer
		Dim mhDC As Integer
		Dim CyrazoBitmap As Integer
		Dim hdcControl As Integer
		Dim Width As Integer
		Dim Heigth As Integer
		Dim hOldBmp As Integer
		'
		If prgGlobals.oDim(avIndex).GetAvxHandles <> 0 Then
			Exit Function
		End If
		'
		Width = prgGlobals.oBmpScreen(avIndex).ScaleWidth
		Heigth = prgGlobals.oBmpScreen(avIndex).ScaleHeight
		If (Width = 0 Or Heigth = 0) Then
			Exit Function
		End If
		'
		If prgGlobals.oProp(avIndex).AutoRedraw = False Then
			Exit Function
		End If
		'
		If (prgGlobals.oDim(avIndex).IsPrinting <> 0 Or prgGlobals.oCyrazo(avIndex).PrintDevice) Then
			Exit Function
		End If
		If mMaxControls = 0 Then
			Exit Function
		End If

		' Zoomed-in path with a controls back bitmap. If fDrawControls is set, the controls are
		' drawn directly. Otherwise the cached controls zoom bitmap is copied onto the DC, and
		' drawing happens only if that copy fails.
		If (prgGlobals.oBmpScreen(avIndex).CurrentZoomIsSmall() = False) And prgGlobals.oBmpScreen(avIndex).oZoomBitmap.HasControlsBackBitmap() Then
			If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fDrawControls Then
				theDC = m_hDC
				If hDC Then
					m_hDC = hDC
				End If
				RefreshControls = DrawControls()
				m_hDC = theDC
			Else
				theDC = m_hDC
				If hDC Then
					m_hDC = hDC
				End If
				If (prgGlobals.oBmpScreen(avIndex).oZoomBitmap.GetControlsZoomBitmap(m_hDC) = False) Then
					RefreshControls = DrawControls()
				End If
				m_hDC = theDC
			End If
		Else
			' Normal path: the target is double-buffered, so it receives the finished controls in
			' one blit.
			theDC = m_hDC
			If hDC Then
				m_hDC = hDC
			End If
			'
			hdcControl = m_hDC
			mhDC = CreateCompatibleDC(m_hDC)
			If mhDC Then
				CyrazoBitmap = CreateDIBSectionBitmap(mhDC, Width + 1, Heigth + 1)
			End If
			If CyrazoBitmap Then
				hOldBmp = SelectObject(mhDC, CyrazoBitmap)
			End If
			'
			If (mhDC <> 0 And CyrazoBitmap <> 0) Then
				m_hDC = mhDC
				' The current target content is copied into the memory bitmap first, so the
				' controls are drawn over the existing picture rather than over a blank bitmap.
				Call BitBlt(m_hDC, 0, 0, Width + 1, Heigth + 1, hdcControl, 0, 0, SRCCOPY)
				RefreshControls = DrawControls()
				Call BitBlt(hdcControl, 0, 0, Width + 1, Heigth + 1, m_hDC, 0, 0, SRCCOPY)
				'
				SelectObject(mhDC, hOldBmp)
				DeleteObject(CyrazoBitmap)
				DeleteDC(mhDC)
			Else
				' If no memory bitmap could be made, any memory DC is freed and the controls are
				' drawn straight onto the target.
				If mhDC Then
					DeleteDC(mhDC)
				End If
				RefreshControls = DrawControls()
			End If
			'
			m_hDC = theDC
			' Only this path ends an adding pass, so later AddCyrazoControl calls append instead
			' of wiping the registry.
			fBeginAdding = False
		End If
	End Function
	''' <summary>
	''' Linear search that returns the first slot whose parent handle and index both match, erased
	''' slots included. It returns 0 when none matches, and 0 is never a control slot.
	''' </summary>
	Public Function ControlCntByHandle(ByRef ParentHandle As Integer, ByRef Index As Integer) As Integer
		Dim i As Integer
		For i = 1 To mMaxControls
			If (ParentHandle = CyrazoControlsData(i).ParentHandle) And (Index = CyrazoControlsData(i).Index) Then
				ControlCntByHandle = i
				Exit Function
			End If
		Next i
	End Function
	''' <summary>
	''' Frees every slot's control region and list region, then shrinks both arrays to the single
	''' unused slot 0. The next add grows them by CBound again.
	''' </summary>
	Public Sub KillControls()
		Dim lCnt As Integer
		'
		If mMaxControls Then
			For lCnt = 1 To mMaxControls
				If mhRegion(lCnt) Then
					DeleteObject(mhRegion(lCnt))
					mhRegion(lCnt) = NULL_
				End If
				If CyrazoControlsData(lCnt).OpenListRegion Then
					DeleteObject(CyrazoControlsData(lCnt).OpenListRegion)
					CyrazoControlsData(lCnt).OpenListRegion = NULL_
				End If
			Next lCnt
		End If
		mMaxControls = 0
		ReDim CyrazoControlsData(mMaxControls)
		ReDim mhRegion(mMaxControls)
		MouseOnControlCnt = 0
		fBeginAdding = False
	End Sub
	''' <summary>
	''' Starts a recording pass. Existing (parent, index) matches are then updated in place, and the
	''' first unmatched add clears the whole registry; KillControls also clears fBeginAdding, so
	''' later adds append.
	''' </summary>
	Public Sub InitCyrazoControls(ByVal hDC As Integer, ByRef lBackColor As Integer)
		m_hDC = hDC
		mBackColor = lBackColor
		'
		prgGlobals.oDim(avIndex).ControlRecorderOn = True
		fBeginAdding = True
	End Sub
	''' <summary>
	''' Hides every control of the parent without freeing its slot, so
	''' UnEraseChildCyrazoControl can bring it back. Raises one Erased event per call, only
	''' when something changed.
	''' </summary>
	Public Sub EraseChildCyrazoControl(ByRef CyrazoHandle As Integer)
		' Set once any slot actually changes, so the Erased event is raised at most once per call.
		Dim bRaiseEvent As Boolean
		Dim i As Integer
		'
		If CyrazoHandle Then
			For i = 1 To mMaxControls
				If CyrazoControlsData(i).bExist Then
					If CyrazoControlsData(i).ParentHandle = CyrazoHandle Then
						CyrazoControlsData(i).bExist = False
						bRaiseEvent = True
					End If
				End If
			Next i
			If bRaiseEvent Then
				prgGlobals.oModEvents(avIndex).RaiseEventCyrazoControlErased(CyrazoHandle)
			End If
		End If
	End Sub
	''' <summary>
	''' Mirror of EraseChildCyrazoControl: it re-shows every erased slot of the parent and raises
	''' one UnErased event only if at least one slot changed.
	''' </summary>
	Public Sub UnEraseChildCyrazoControl(ByRef CyrazoHandle As Integer)
		Dim bRaiseEvent As Boolean
		Dim i As Integer
		'
		If CyrazoHandle Then
			For i = 1 To mMaxControls
				If CyrazoControlsData(i).bExist = False Then
					If CyrazoControlsData(i).ParentHandle = CyrazoHandle Then
						CyrazoControlsData(i).bExist = True
						bRaiseEvent = True
					End If
				End If
			Next i
			If bRaiseEvent Then
				prgGlobals.oModEvents(avIndex).RaiseEventCyrazoControlUnErased(CyrazoHandle)
			End If
		End If
	End Sub
	''' <summary>
	''' Hides the first existing slot matching the parent (lFlags) and index (lHatchIndex) of a
	''' control fill type, and raises Erased for that parent. A zero parent or a non-control fill
	''' type does nothing.
	''' </summary>
	Public Sub EraseCyrazoControl(ByRef mFillType As CyrazoFill_t)
		Dim lCnt As Integer
		Dim hParent As Integer
		Dim hIndex As Integer
		'
		If mFillType.iType = iCyrazoControl Then
			hParent = mFillType.lFlags
			hIndex = mFillType.lHatchIndex
			If (hParent) Then
				For lCnt = 1 To mMaxControls
					If CyrazoControlsData(lCnt).bExist Then
						If (CyrazoControlsData(lCnt).ParentHandle = hParent) And (CyrazoControlsData(lCnt).Index = hIndex) Then
							CyrazoControlsData(lCnt).bExist = False
							prgGlobals.oModEvents(avIndex).RaiseEventCyrazoControlErased(hParent)
							Exit Sub
						End If
					End If
				Next lCnt
			End If
		End If
	End Sub
	''' <summary>
	''' Mirror of EraseCyrazoControl; only the first erased match is restored and reported.
	''' </summary>
	Public Sub UnEraseCyrazoControl(ByRef mFillType As CyrazoFill_t)
		Dim lCnt As Integer
		Dim hParent As Integer
		Dim hIndex As Integer
		'
		If mFillType.iType = iCyrazoControl Then
			hParent = mFillType.lFlags
			hIndex = mFillType.lHatchIndex
			If (hParent) Then
				For lCnt = 1 To mMaxControls
					If CyrazoControlsData(lCnt).bExist = False Then
						If (CyrazoControlsData(lCnt).ParentHandle = hParent) And (CyrazoControlsData(lCnt).Index = hIndex) Then
							CyrazoControlsData(lCnt).bExist = True
							prgGlobals.oModEvents(avIndex).RaiseEventCyrazoControlUnErased(hParent)
							Exit Sub
						End If
					End If
				Next lCnt
			End If
		End If
	End Sub
	''' <summary>
	''' Records or updates one control from its shape data. Nothing is recorded while drawing into
	''' the zoom bitmap, while the recorder is off, for a zero parent handle or when fToDel is set.
	''' Geometry arrays are copied, the fill type's pattern string is parsed into the slot's fields,
	''' and the device region is rebuilt. Errors inside are skipped by On Error Resume Next.
	''' </summary>
	Public Sub AddCyrazoControl(ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef nCount As Integer,
	 ByRef mFillType As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer,
	 ByRef shBrdStyle As Short, ByRef fToDel As Boolean, ByRef TextX1 As Single, ByRef TextY1 As Single, ByRef TextX2 As Single, ByRef TextY2 As Single)
		Dim lCnt As Integer
		Dim hParent As Integer
		Dim hIndex As Integer
		'
		On Error Resume Next
		If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap Then
			Exit Sub
		End If
		If prgGlobals.oDim(avIndex).ControlRecorderOn = False Then
			Exit Sub
		End If
		hParent = mFillType.lFlags
		hIndex = mFillType.lHatchIndex
		If (hParent = NULL_) Then
			Exit Sub
		End If
		If (fToDel) Then
			Exit Sub
		End If
		'
		For lCnt = 1 To mMaxControls
			' The match includes erased slots, so re-adding an erased control updates it and sets
			' bExist back to True.
			If (CyrazoControlsData(lCnt).ParentHandle = hParent) And (CyrazoControlsData(lCnt).Index = hIndex) Then
				GoTo UpdateControl
			End If
		Next lCnt
		'
		If fBeginAdding Then
			Me.KillControls()
		End If
		mMaxControls = mMaxControls + 1
		' Example starting from empty arrays: the first add makes mMaxControls 1, which is above
		' the bound of 0, so CyrazoControlsData grows to 0..2000. mhRegion is sized from that new
		' bound, to 0..4000, so it is never smaller.
		If (mMaxControls > UBound(CyrazoControlsData)) Then
			ReDim Preserve CyrazoControlsData(UBound(CyrazoControlsData) + CBound)
			ReDim Preserve mhRegion(UBound(CyrazoControlsData) + CBound)
		End If
		lCnt = mMaxControls
UpdateControl:
		With CyrazoControlsData(lCnt)
			.bExist = True
			.ParentHandle = hParent
			.Index = hIndex
			.lBrdWidth = lBrdWidth
			.lpPointX = VB6.CopyArray(lpPointX) 'point, x data
			.lpPointY = VB6.CopyArray(lpPointY) 'point, y data
			.nCount = nCount
			.mFillType = mFillType
			.ShapeType = ShapeType
			.shBrdClr = shBrdClr
			.lBrdWidth = lBrdWidth
			.shBrdStyle = shBrdStyle
			Call modControls.ParseControlPattern(.mFillType.sPattern, .eType, .nWidth, .nHeight, .sName, .sTag, .lStartBackColor, .lEndBackColor, .lHighlightColor, .lTextFillColor, .lTextPathColor, .iStyle, .sCaption, .sFontName, .nFontScale, .bFontBold, .bFontItalic, .bFontUnderline, .bFontStrikeOut,
			.lFontCharset, .nOpacity, .bEnable, .bPrintable, .iBorder, .sTooltipText, .bVisible, .bLocked, .iMousePointer, .sMouseIcon, .sPicture, .sDisablePicture,
			.sDownPicture, .sHighlightedPicture, .iMaxLength, .iMutliLines, .sText, .iScrollBars, .iValue, .sList, .lItemData, .bSorted, .iAlignment, .iDecimals, .iLayoutStyle, .bUseCustomColors, .sIcon, .iDropDownHeight, True, avIndex)

			.TextX1 = TextX1
			.TextY1 = TextY1
			.TextX2 = TextX2
			.TextY2 = TextY2
			' we calculate region here if we want the mouse pointer to change while it is inside the control
			Call CalcControlRegion(lCnt)
		End With
	End Sub
	''' <summary>
	''' Copies points 1..nCount into fresh arrays whose element 0 stays zero, and asks
	''' VerticesBorder for the bounding box. It returns False and leaves the bounds untouched when
	''' the slot is out of range.
	''' </summary>
	Private Function GetControlBorder(ByRef lRegCnt As Integer, ByRef Minx1 As Single, ByRef Miny1 As Single, ByRef Maxx1 As Single, ByRef Maxy1 As Single) As Boolean
		Dim i As Integer
		If (mMaxControls = 0) Then
			Exit Function
		End If
		If lRegCnt <= 0 Or lRegCnt > mMaxControls Then
			Exit Function
		End If
		'
		Dim lpPointx((CyrazoControlsData(lRegCnt).nCount)) As Single
		Dim lpPointy((CyrazoControlsData(lRegCnt).nCount)) As Single
		'
		For i = 1 To CyrazoControlsData(lRegCnt).nCount
			lpPointx(i) = CyrazoControlsData(lRegCnt).lpPointX(i)
			lpPointy(i) = CyrazoControlsData(lRegCnt).lpPointY(i)
		Next i
		'
		Call prgGlobals.oMath(avIndex).VerticesBorder(lpPointx, lpPointy, Minx1, Miny1, Maxx1, Maxy1)
		'
		GetControlBorder = True
	End Function
	''' <summary>
	''' Returns the pattern string of a control fill type. If the control is registered, the pattern
	''' is rebuilt from the slot's current fields; if not, the fill type's own sPattern is returned.
	''' A non-control fill type gives an empty string.
	''' </summary>
	Public Function GetPattern(ByVal mFillType As CyrazoFill_t) As String
		Dim lCnt As Integer
		Dim sPattern As String
		Dim hParent As Integer
		Dim hIndex As Integer
		'
		If (mFillType.iType <> iCyrazoControl) Then
			Exit Function
		End If
		sPattern = mFillType.sPattern
		hParent = mFillType.lFlags
		hIndex = mFillType.lHatchIndex
		'
		For lCnt = 1 To mMaxControls
			If (CyrazoControlsData(lCnt).ParentHandle = hParent) And (CyrazoControlsData(lCnt).Index = hIndex) Then
				sPattern = Me.CyrazoControlGetData(hParent, hIndex)
				Exit For
			End If
		Next lCnt
		GetPattern = sPattern
	End Function
	''' <summary>
	''' The loop does not stop at the first match, so dx and dy come from the last matching slot. It
	''' returns False when no slot matches or no control is recorded.
	''' </summary>
	Public Function GetDxDy(ByRef mFillType As CyrazoFill_t, ByRef dx As Single, ByRef dy As Single) As Boolean
		Dim lCnt As Integer
		Dim hParent As Integer
		Dim hIndex As Integer
		'
		If (mMaxControls <> 0) Then
			If (mFillType.iType = iCyrazoControl) Then
				hParent = mFillType.lFlags
				hIndex = mFillType.lHatchIndex
				For lCnt = 1 To mMaxControls
					If (CyrazoControlsData(lCnt).ParentHandle = hParent) And (CyrazoControlsData(lCnt).Index = hIndex) Then
						GetDxDy = True
						dx = CyrazoControlsData(lCnt).dx
						dy = CyrazoControlsData(lCnt).dy
					End If
				Next lCnt
			End If
		End If
	End Function
	''' <summary>
	''' Recomputes every offset and region. With the shrink-invisible option on, each hidden
	''' existing control adds its height to dy of every other slot whose minimum y is below its own,
	''' erased slots included. Example: a hidden control spanning y 100..130 adds 30 to a control
	''' with minimum y 50 and leaves one with minimum y 200 alone. Several hidden controls add up.
	''' It returns True if any control exists.
	''' </summary>
	Public Function ReCalcControls() As Boolean
		Dim lCnt As Integer
		Dim lCnt2 As Integer
		Dim Minx1 As Single
		Dim Miny1 As Single
		Dim Maxx1 As Single
		Dim Maxy1 As Single
		Dim Minx2 As Single
		Dim Miny2 As Single
		Dim Maxx2 As Single
		Dim Maxy2 As Single
		Dim OrigHeight As Single
		'
		For lCnt = 1 To mMaxControls
			CyrazoControlsData(lCnt).dx = 0
			CyrazoControlsData(lCnt).dy = 0
		Next lCnt
		'
		' Shrink Invisible On
		If (prgGlobals.oProp(avIndex).CyrazoControlShrinkInvisibleOn) Then
			For lCnt = 1 To mMaxControls
				If CyrazoControlsData(lCnt).bExist Then
					If (CyrazoControlsData(lCnt).bVisible = False) Then
						Call GetControlBorder(lCnt, Minx1, Miny1, Maxx1, Maxy1)
						' The bounds are filled by GetControlBorder; the height is the absolute y
						' extent of the hidden control.
						OrigHeight = System.Math.Abs(Maxy1 - Miny1)
						For lCnt2 = 1 To mMaxControls
							If (lCnt2 <> lCnt) Then
								Call GetControlBorder(lCnt2, Minx2, Miny2, Maxx2, Maxy2)
								If (Miny2 < Miny1) Then
									CyrazoControlsData(lCnt2).dy = CyrazoControlsData(lCnt2).dy + OrigHeight
								End If
							End If
						Next lCnt2
					End If
				End If
			Next lCnt
		End If
		'
		For lCnt = 1 To mMaxControls
			If CyrazoControlsData(lCnt).bExist Then
				Call CalcControlRegion(lCnt)
				ReCalcControls = True
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Paints every existing control onto m_hDC in z-order, each as Normal. PaintControl stores
	''' that status, so a full redraw drops any highlight. It returns True if at least one control
	''' was painted.
	''' </summary>
	Private Function DrawControls() As Boolean
		Dim cnt As Integer
		Dim i As Integer
		Dim Status As CyrazoControlStatus
		'
		Dim ZOrder(2, mMaxControls) As Integer
		Dim pos As Integer
		'
		If (m_hDC = 0) Then
			Exit Function
		End If
		If (mMaxControls = 0) Then
			Exit Function
		End If
		'
		If (prgGlobals.oProp(avIndex).AutoRedraw = False) Then
			Exit Function
		End If
		'
		If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.fClearScreen Then
			Exit Function
		End If
		On Error Resume Next
		Status = CyrazoControlStatus.Normal
		'
		' pl z order
		For i = 1 To mMaxControls
			ZOrder(1, i) = i
			If (CyrazoControlsData(i).eType = CyrazoControlType.Form) Then
				' Form controls get 100000 subtracted from their key (zOrder 5 becomes -99995),
				' which sets them apart from other controls in the sorted order.
				ZOrder(2, i) = CyrazoControlsData(i).mFillType.zOrder - 100000
			Else
				ZOrder(2, i) = CyrazoControlsData(i).mFillType.zOrder
			End If
		Next i
		pos = 1
		Call LibMath.vbQuickSortLong2(ZOrder, pos, mMaxControls)
		'
		For cnt = 1 To mMaxControls
			i = ZOrder(1, cnt)
			If CyrazoControlsData(i).bExist Then
				' The region is rebuilt before each paint, so hit-testing matches what was just
				' drawn.
				Call CalcControlRegion(i)
				Call PaintControl(i, Status)
				DrawControls = True
			End If
		Next cnt
	End Function
	Private Sub Class_Initialize_Renamed()
		avIndex = prgGlobals.o_index
		bMyList = False
	End Sub
	Private Sub Class_Terminate_Renamed()
		' KillControls resets mMaxControls to 0, so the KillAllOpenList call at the end loops over
		' no slots.
		KillControls()
		If ControlSelectClipRegion Then
			DeleteObject(ControlSelectClipRegion)
			ControlSelectClipRegion = NULL_
		End If
		mhRegion = Nothing
		CyrazoControlsData = Nothing
		m_hDC = NULL_
		mBackColor = NULL_
		Call KillAllOpenList()
	End Sub

	''' <summary>
	''' Draws one control onto m_hDC through modControls.ControlLayout, with its stored geometry,
	''' its offsets and the given status, then stores that status. Painting is skipped for an
	''' invalid slot, a zero parent, an erased control, PaperPlan draw mode, loading, or a
	''' non-printable control while printing. It is also skipped while another action runs, unless
	''' pan or dynamic zoom is on. A skipped paint leaves the stored status unchanged.
	''' </summary>
	Private Overloads Sub PaintControl(ByRef lRegCnt As Integer, ByRef lStatus As CyrazoControlStatus)
		If m_hDC = NULL_ Then
			Exit Sub
		End If
		If lRegCnt = NO_CURSOL_CONTROL Then
			Exit Sub
		End If
		If (lRegCnt <= 0) Or (lRegCnt > mMaxControls) Then
			Exit Sub
		End If
		'
		If (prgGlobals.oDim(avIndex).PanOn = False And prgGlobals.oDim(avIndex).ZoomDynamicOn = False) Then
			If prgGlobals.oModSxd(avIndex).fActionInProgress() Then
				Exit Sub
			End If
		End If
		'
		If (prgGlobals.oCyrazo(avIndex).DrawMode = enumDrawModes.PaperPlan_c) Then
			Exit Sub
		End If
		'
		If (CyrazoControlsData(lRegCnt).ParentHandle = 0) Then
			Exit Sub
		End If
		If prgGlobals.oDim(avIndex).Loading Then
			Exit Sub
		End If
		If CyrazoControlsData(lRegCnt).bExist = False Then
			Exit Sub
		End If
		If (CyrazoControlsData(lRegCnt).bPrintable = False And prgGlobals.oDim(avIndex).IsPrinting) Then
			Exit Sub
		End If
		'
		With CyrazoControlsData(lRegCnt)
			Call modControls.ControlLayout(m_hDC, .lpPointX, .lpPointY, .XYRegion, .nCount, .eType, .mFillType.sPattern, mBackColor, lStatus, .ParentHandle, .Index, .bListIsOpen, .ListFirstLine, .ListCurrentLine, .nWidth, .nHeight, .sName, .sTag, .lStartBackColor, .lEndBackColor, .lHighlightColor, .lTextFillColor, .lTextPathColor, .iStyle, .sCaption, .sFontName, .nFontScale, .bFontBold, .bFontItalic, .bFontUnderline, .bFontStrikeOut,
			.lFontCharset, .nOpacity, .bEnable, .bLocked, .bPrintable, .iBorder, .bVisible, .iMousePointer, .sMouseIcon, .sPicture, .sDisablePicture, .sDownPicture, .sHighlightedPicture, .iMaxLength, .iMutliLines, .sText, .iScrollBars, .iValue, .sList, .lItemData, .bSorted, .iAlignment, .TextX1, .TextY1, .TextX2, .TextY2, .iDecimals, avIndex, .iLayoutStyle, .bUseCustomColors, .sIcon, .iDropDownHeight, .dx, .dy)
		End With
		CyrazoControlsData(lRegCnt).Status = lStatus
		' Painting switches the control recorder off, so from here AddCyrazoControl returns
		' early until InitCyrazoControls sets it again.
		prgGlobals.oDim(avIndex).ControlRecorderOn = False 'Avoid recorder reaction
	End Sub
	''' <summary>
	''' Repaints a slot with the status it last recorded; out-of-range slots and -1 are ignored.
	''' </summary>
	Public Sub RepaintControl(ByRef lRegCnt As Integer)
		Dim Status As CyrazoControlStatus
		If (lRegCnt = NO_CURSOL_CONTROL) Or (lRegCnt > mMaxControls) Or (lRegCnt <= 0) Then
			Exit Sub
		Else
			Status = CType(CyrazoControlsData(lRegCnt).Status, CyrazoControlStatus)
			Call PaintControl(lRegCnt, Status)
		End If
	End Sub
	''' <summary>
	''' Converts the outline, shifted by dx/dy, to device pixels in XYRegion and builds a new
	''' polygon region in mhRegion; the old region is always deleted. Example: point (10, 20) with
	''' dy 30 is converted as (10, 50). With nCount 0, the slot is left with no region.
	''' </summary>
	Private Sub CalcControlRegion(ByRef lRegCnt As Integer)
		Dim i As Integer
		Dim x As Single
		Dim y As Single
		Dim xx As Integer
		Dim yy As Integer
		Dim ZoomBit As Boolean
		'
		ZoomBit = prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap
		' m_ZoomBitmap is saved, switched off for the conversions and restored at the end on every
		' path.
		prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = False
		'
		If lRegCnt <= mMaxControls And lRegCnt > 0 Then
			If mhRegion(lRegCnt) Then
				DeleteObject(mhRegion(lRegCnt))
				mhRegion(lRegCnt) = NULL_
			End If
			'
			If (CyrazoControlsData(lRegCnt).nCount > 0) Then
				ReDim CyrazoControlsData(lRegCnt).XYRegion(CyrazoControlsData(lRegCnt).nCount - 1)
				For i = 1 To CyrazoControlsData(lRegCnt).nCount
					x = CyrazoControlsData(lRegCnt).lpPointX(i) + CyrazoControlsData(lRegCnt).dx
					y = CyrazoControlsData(lRegCnt).lpPointY(i) + CyrazoControlsData(lRegCnt).dy
					Call prgGlobals.oModSxd(avIndex).SxdLngPoint(x, y, xx, yy)
					CyrazoControlsData(lRegCnt).XYRegion(i - 1).x = xx
					CyrazoControlsData(lRegCnt).XYRegion(i - 1).y = yy
				Next i
				mhRegion(lRegCnt) = CreatePolygonRgn(CyrazoControlsData(lRegCnt).XYRegion(0), CyrazoControlsData(lRegCnt).nCount, 2)
			End If
		End If
		'
		prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap = ZoomBit
	End Sub
	''' <summary>
	''' Saves m_hDC's state and clips it using the control's polygon from XYRegion and the view
	''' rectangle, so CalcControlRegion must have run for the slot. It must be paired with
	''' EndControlSelectClipRegion, which restores the saved state. It returns False when no clip
	''' was selected.
	''' </summary>
	Public Function BeginControlSelectClipRegion(ByRef lRegCnt As Integer) As Boolean
		Dim lhRegion As Integer
		Dim DrawRegion As Integer
		Dim ResCombine As Integer
		Dim PointOut As Integer
		'
		If ControlSelectClipRegion Then
			DeleteObject(ControlSelectClipRegion)
			ControlSelectClipRegion = NULL_
		End If
		If (m_hDC = NULL_ Or mMaxControls = NULL_) Then
			Exit Function
		End If
		If (lRegCnt = NO_CURSOL_CONTROL) Or (lRegCnt > mMaxControls) Or (lRegCnt <= 0) Then
			Exit Function
		End If
		mHdcSaved = SaveDC(m_hDC)
		' Mode 3 is the Win32 RGN_XOR: the clip covers the view rectangle minus the control, plus
		' any part of the control outside the rectangle.
		ResCombine = 3
		lhRegion = CreatePolygonRgn(CyrazoControlsData(lRegCnt).XYRegion(0), CyrazoControlsData(lRegCnt).nCount, 2)
		ControlSelectClipRegion = CreateRectRgn(0, 0, 0, 0)
		DrawRegion = CreateRectRgn(prgGlobals.oBmpScreen(avIndex).Left, prgGlobals.oBmpScreen(avIndex).Top, prgGlobals.oBmpScreen(avIndex).ScaleWidth, prgGlobals.oBmpScreen(avIndex).ScaleHeight)
		PointOut = CombineRgn(ControlSelectClipRegion, lhRegion, DrawRegion, ResCombine)
		' CombineRgn returns 0 on error; any other result means the combined region can be
		' selected.
		If PointOut <> NULL_ And ControlSelectClipRegion <> NULL_ Then
			Call SelectClipRgn(m_hDC, ControlSelectClipRegion)
			BeginControlSelectClipRegion = True
		End If
		' The two source regions are freed here; only the combined region is kept, until
		' EndControlSelectClipRegion.
		Call DeleteObject(lhRegion)
		Call DeleteObject(DrawRegion)
	End Function
	''' <summary>
	''' Deletes the clip region and restores the DC state saved by BeginControlSelectClipRegion. It
	''' returns True only if a clip region existed.
	''' </summary>
	Public Function EndControlSelectClipRegion() As Boolean
		If ControlSelectClipRegion Then
			DeleteObject(ControlSelectClipRegion)
			ControlSelectClipRegion = NULL_
			EndControlSelectClipRegion = True
		End If
		If mHdcSaved Then
			Call RestoreDC(m_hDC, mHdcSaved)
			mHdcSaved = NULL_
		End If
	End Function
	''' <summary>
	''' Hit test without repainting. It stores the point in ClientX/ClientY. An open list of an
	''' existing control under the point wins at once; otherwise the last existing control whose
	''' region holds the point is returned, so the higher slot wins where controls overlap. It
	''' returns -1 when nothing is hit or nothing is recorded.
	''' </summary>
	Public Function PointInControl(ByRef X As Integer, ByRef Y As Integer) As Integer
		Dim lCnt As Integer
		Dim lRegCnt As Integer
		'
		ClientX = X
		ClientY = Y
		'
		If (m_hDC = NULL_ Or mMaxControls = NULL_) Then
			PointInControl = NO_CURSOL_CONTROL
			Exit Function
		End If
		For lCnt = 1 To mMaxControls
			' List regions are rebuilt for every slot on each call, so a list opened since the
			' last check is found.
			Call Me.CreateOpenListRegion(lCnt)
			If (CyrazoControlsData(lCnt).OpenListRegion) Then
				If (PtInRegion(CyrazoControlsData(lCnt).OpenListRegion, X, Y)) Then
					If (CyrazoControlsData(lCnt).bListIsOpen) Then
						If (CyrazoControlsData(lCnt).bExist) Then
							lRegCnt = lCnt
							GoTo exit_sub
						End If
					End If
				End If
			End If
		Next lCnt
		'
		For lCnt = 1 To mMaxControls
			If (CyrazoControlsData(lCnt).bExist) Then
				If (PtInRegion(mhRegion(lCnt), X, Y)) Then
					lRegCnt = lCnt
				End If
			End If
		Next lCnt
exit_sub:
		If (lRegCnt <> 0) Then
			PointInControl = lRegCnt
		Else
			PointInControl = NO_CURSOL_CONTROL
		End If
	End Function
	''' <summary>
	''' Returns the control's bounding box in device pixels, plus its line count, which is at least
	''' 1. lTop is taken from the point converted from the maximum-y corner. Example: corners
	''' converting to (100, 400) and (150, 300) give left 100, top 300, width 50 and height 100.
	''' </summary>
	Public Function GetControlSize(ByRef lRegCnt As Integer, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef lWidth As Integer, ByRef lHeigth As Integer, ByRef iMutliLines As Integer) As Boolean
		Dim Minx1 As Single
		Dim Miny1 As Single
		Dim Maxx1 As Single
		Dim Maxy1 As Single
		Dim xLeft As Integer
		Dim yTop As Integer
		Dim xRight As Integer
		Dim yBottom As Integer
		'
		If lRegCnt > mMaxControls Or lRegCnt <= 0 Then
			Exit Function
		End If
		If (CyrazoControlsData(lRegCnt).nCount <= 0) Then
			Exit Function
		End If
		'
		Dim lpPointx() As Single
		Dim lpPointy() As Single
		lpPointx = VB6.CopyArray(CyrazoControlsData(lRegCnt).lpPointX)
		lpPointy = VB6.CopyArray(CyrazoControlsData(lRegCnt).lpPointY)
		Call prgGlobals.oMath(avIndex).VerticesBorder(lpPointx, lpPointy, Minx1, Miny1, Maxx1, Maxy1)
		Call prgGlobals.oModSxd(avIndex).SxdLngPoint(Minx1, Miny1, xLeft, yTop)
		Call prgGlobals.oModSxd(avIndex).SxdLngPoint(Maxx1, Maxy1, xRight, yBottom)
		'
		lLeft = xLeft
		lTop = yBottom
		lWidth = System.Math.Abs(xRight - xLeft)
		lHeigth = System.Math.Abs(yBottom - yTop)
		iMutliLines = CyrazoControlsData(lRegCnt).iMutliLines
		If (iMutliLines <= 0) Then
			iMutliLines = 1
		End If
		'
		GetControlSize = True
	End Function
	''' <summary>
	''' Turns the stored "[P]" or "[p]" markers back into line breaks; SetControlToolTip stores line
	''' breaks as "[P]". An out-of-range slot gives an empty string.
	''' </summary>
	Public Function ControlToolTip(ByRef lRegCnt As Integer) As String
		Dim ToolTipText As String
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			ToolTipText = CyrazoControlsData(lRegCnt).sTooltipText
			LibGen.Replacement(ToolTipText, "[P]", vbCrLf)
			LibGen.Replacement(ToolTipText, "[p]", vbCrLf)
			ControlToolTip = ToolTipText
		End If
	End Function
	Public Sub SetControlToolTip(ByRef lRegCnt As Integer, ByVal sTip As String)
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			LibGen.Replacement(sTip, vbCrLf, "[P]")
			CyrazoControlsData(lRegCnt).sTooltipText = sTip
		End If
	End Sub
	Public Function ControlDecimals(ByVal lRegCnt As Integer) As Short
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			ControlDecimals = CyrazoControlsData(lRegCnt).iDecimals
		End If
	End Function
	Public Function ControlDropDownHeight(ByVal lRegCnt As Integer) As Short
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			ControlDropDownHeight = CyrazoControlsData(lRegCnt).iDropDownHeight
		End If
	End Function

	''' <summary>
	''' Copies the identity and last status of a slot, erased or not; returns False for an
	''' out-of-range slot.
	''' </summary>
	Public Function GetControl(ByRef lRegCnt As Integer, ByRef eType As CyrazoControlType,
	 ByRef ParentHandle As Integer, ByRef lIndex As Integer, ByRef sName As String,
	 ByRef sTag As String, ByRef lStatus As CyrazoControlStatus) As Boolean
		'
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			eType = CyrazoControlsData(lRegCnt).eType
			ParentHandle = CyrazoControlsData(lRegCnt).ParentHandle
			lIndex = CyrazoControlsData(lRegCnt).Index
			sName = CyrazoControlsData(lRegCnt).sName
			sTag = CyrazoControlsData(lRegCnt).sTag
			lStatus = CyrazoControlsData(lRegCnt).Status
			GetControl = True
		End If
	End Function
	''' <summary>
	''' Pointer hit test that also repaints. It clears MouseOnControlCnt first and returns -1 when
	''' nothing is recorded, another action runs or another window has focus. Highlighted non-Form
	''' controls no longer under the pointer are painted Normal. The hit control, with the last slot
	''' winning, is stored in MouseOnControlCnt and painted Highlighted.
	''' </summary>
	Public Function MouseInControl(ByRef X As Integer, ByRef Y As Integer) As Integer
		Dim lCnt As Integer
		Dim lRegCnt As Integer
		Dim Status As CyrazoControlStatus
		Dim Repaint As Boolean
		'
		MouseOnControlCnt = 0
		ClientX = X
		ClientY = Y
		If (m_hDC = NULL_ Or mMaxControls = NULL_ Or prgGlobals.oCyrazo(avIndex).ActionInProgress() Or prgGlobals.oCyrazo(avIndex).OtherHasFocus()) Then
			MouseInControl = NO_CURSOL_CONTROL
			Exit Function
		End If
		'
		For lCnt = 1 To mMaxControls
			Call CreateOpenListRegion(lCnt)
			If (CyrazoControlsData(lCnt).OpenListRegion) Then
				If (PtInRegion(CyrazoControlsData(lCnt).OpenListRegion, X, Y)) Then
					If (CyrazoControlsData(lCnt).bListIsOpen) Then
						If (CyrazoControlsData(lCnt).bExist) Then
							lRegCnt = lCnt
							' A hit on an open list always forces a repaint, so the list redraws
							' even when the control is already highlighted.
							Repaint = True
							GoTo exit_sub
						End If
					End If
				End If
			End If
		Next lCnt
		'
		For lCnt = 1 To mMaxControls
			If (CyrazoControlsData(lCnt).bExist) Then
				If (PtInRegion(mhRegion(lCnt), X, Y)) Then
					lRegCnt = lCnt
				Else
					If (CyrazoControlsData(lCnt).Status = CyrazoControlStatus.Highlighted) Then
						If (CyrazoControlsData(lCnt).eType <> CyrazoControlType.Form) Then
							Status = CyrazoControlStatus.Normal
							Call PaintControl(lCnt, Status)
						End If
					End If
				End If
			End If
		Next lCnt
exit_sub:
		If (lRegCnt <> 0) Then
			MouseOnControlCnt = lRegCnt
			MouseInControl = lRegCnt
			Status = CyrazoControlStatus.Highlighted
			' Otherwise the control is repainted only when its status changes, so repeated pointer
			' moves inside it do not repaint.
			If ((CyrazoControlsData(lRegCnt).Status = Status) = False Or Repaint) Then
				CyrazoControlsData(lRegCnt).Status = Status
				Call PaintControl(lRegCnt, Status)
			End If
		Else
			MouseInControl = NO_CURSOL_CONTROL
		End If
	End Function
	''' <summary>
	''' Paints every slot with an open list as Normal, then redraws the background once. List data
	''' is freed only if that redraw reports success. It returns True if any list was open.
	''' </summary>
	Public Function CloseAllListControls() As Boolean
		Dim lCnt As Integer
		Dim Status As Integer
		Dim fFound As Boolean
		'
		For lCnt = 1 To mMaxControls
			If CyrazoControlsData(lCnt).bListIsOpen Then
				Status = CyrazoControlStatus.Normal
				CyrazoControlsData(lCnt).Status = Status
				Call PaintControl(lCnt, Status)
				fFound = True
			End If
		Next lCnt
		If fFound Then
			If RedrawBackofftheOpenList() Then
				Call KillAllOpenList()
			End If
			CloseAllListControls = True
		End If
	End Function
	''' <summary>
	''' Same as CloseAllListControls but skips lControlCnt, and it redraws the background and frees
	''' list data separately for each closed control.
	''' </summary>
	Public Function CloseOtherlListControls(ByRef lControlCnt As Integer) As Boolean
		Dim lCnt As Integer
		Dim Status As Integer
		For lCnt = 1 To mMaxControls
			If (CyrazoControlsData(lCnt).bListIsOpen) And (lCnt <> lControlCnt) Then
				Status = CyrazoControlStatus.Normal
				CyrazoControlsData(lCnt).Status = Status
				Call PaintControl(lCnt, Status)
				If RedrawBackofftheOpenList() Then
					Call KillOpenList(CyrazoControlsData(lCnt).ParentHandle, CyrazoControlsData(lCnt).Index)
				End If
				CloseOtherlListControls = True
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Handles a click at the stored mouse position. It returns the clicked control's parent handle
	''' and fills its index, type, name and tag; 0 is returned when nothing is hit or an action
	''' runs. Other open lists are closed first. A ComboBox with an open list and a chosen line
	''' returns that line in ListIndex, and the choice is reset to -1.
	''' </summary>
	Public Function ParentHandleControlClick(ByRef eType As CyrazoControlType, ByRef lIndex As Integer, ByRef ListIndex As Integer, ByRef sName As String, ByRef sTag As String) As Integer
		Dim Cnt As Integer
		Dim Status As CyrazoControlStatus
		'
		If prgGlobals.oCyrazo(avIndex).ActionInProgress() Then
			Exit Function
		End If
		'
		ListIndex = 0
		ClientX = prgGlobals.oMouse(avIndex).ClientX
		ClientY = prgGlobals.oMouse(avIndex).ClientY
		' MouseInControl also paints the hit control highlighted before the click is processed.
		Cnt = Me.MouseInControl(ClientX, ClientY)
		If Cnt = NO_CURSOL_CONTROL Then
			Exit Function
		End If
		'
		ParentHandleControlClick = CyrazoControlsData(Cnt).ParentHandle
		lIndex = CyrazoControlsData(Cnt).Index
		eType = CyrazoControlsData(Cnt).eType
		sName = CyrazoControlsData(Cnt).sName
		sTag = CyrazoControlsData(Cnt).sTag
		Call CloseOtherlListControls(Cnt)
		If ((CyrazoControlsData(Cnt).ListCurrentLine <> -1) And (CyrazoControlsData(Cnt).eType = CyrazoControlType.ComboBox) And (CyrazoControlsData(Cnt).bListIsOpen)) Then
			ListIndex = CyrazoControlsData(Cnt).ListCurrentLine
			CyrazoControlsData(Cnt).ListCurrentLine = -1
		End If
		' No list choice: the control flashes Pressed then Normal, so its stored status ends as
		' Normal. Form controls are not repainted Normal and keep Pressed.
		If ListIndex = NULL_ Then
			Status = CyrazoControlStatus.Pressed
			Call PaintControl(Cnt, Status)
			Status = CyrazoControlStatus.Normal
			If (CyrazoControlsData(Cnt).eType <> CyrazoControlType.Form) Then
				Call PaintControl(Cnt, Status)
			End If
		Else
			' A list choice was made: the control is painted Pressed, its list is closed, and the
			' area behind the list is redrawn.
			Status = CyrazoControlStatus.Pressed
			CyrazoControlsData(Cnt).Status = Status
			Call PaintControl(Cnt, Status)
			CyrazoControlsData(Cnt).bListIsOpen = False
			If RedrawBackofftheOpenList() Then
				Call KillAllOpenList()
			End If
		End If
	End Function
	Public Function ControlMousePointer(ByRef lRegCnt As Integer) As Integer
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			ControlMousePointer = CyrazoControlsData(lRegCnt).iMousePointer
		End If
	End Function
	''' <summary>
	''' Updates the caption of the first existing match when the caller's type is CheckBox,
	''' CheckOption, Label or Button. It does not repaint; CyrazoControlRefresh or RefreshControls
	''' shows the change.
	''' </summary>
	Public Function RefreshCaption(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef lIndex As Integer, ByRef sCaption As String) As Boolean
		Dim lCnt As Integer
		'
		For lCnt = 1 To mMaxControls
			If (ParentHandle = CyrazoControlsData(lCnt).ParentHandle And lIndex = CyrazoControlsData(lCnt).Index) Then
				If CyrazoControlsData(lCnt).bExist Then
					If (eType = CyrazoControlType.CheckBox) Or (eType = CyrazoControlType.CheckOption) Or (eType = CyrazoControlType.Label) Or (eType = CyrazoControlType.Button) Then
						CyrazoControlsData(lCnt).sCaption = sCaption
						RefreshCaption = True
						Exit Function
					End If
				End If
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Updates the text of the first existing match only for a TextBox type given by the caller;
	''' nothing is repainted.
	''' </summary>
	Public Function RefreshText(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef lIndex As Integer, ByRef sText As String) As Boolean
		Dim lCnt As Integer
		'
		For lCnt = 1 To mMaxControls
			If (ParentHandle = CyrazoControlsData(lCnt).ParentHandle And lIndex = CyrazoControlsData(lCnt).Index) Then
				If CyrazoControlsData(lCnt).bExist Then
					If (eType = CyrazoControlType.TextBox) Then
						CyrazoControlsData(lCnt).sText = sText
						RefreshText = True
						Exit Function
					End If
				End If
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Updates visibility, enabled and locked flags on the first existing match of any type. It
	''' then calls ReCalcControls, because visibility feeds the shrink offsets and regions.
	''' </summary>
	Public Function RefreshBehavior(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef lIndex As Integer, ByRef bVisible As Boolean, ByRef bEnable As Boolean, ByRef bLocked As Boolean) As Boolean
		Dim lCnt As Integer
		'
		For lCnt = 1 To mMaxControls
			If (ParentHandle = CyrazoControlsData(lCnt).ParentHandle And lIndex = CyrazoControlsData(lCnt).Index) Then
				If CyrazoControlsData(lCnt).bExist Then
					CyrazoControlsData(lCnt).bVisible = bVisible
					CyrazoControlsData(lCnt).bEnable = bEnable
					CyrazoControlsData(lCnt).bLocked = bLocked
					RefreshBehavior = True
					Call ReCalcControls()
					Exit Function
				End If
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Copies the list only for a ComboBox type, but returns True for any existing match.
	''' </summary>
	Public Function RefreshsList(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef lIndex As Integer, ByRef sList() As String) As Boolean
		Dim lCnt As Integer
		'
		For lCnt = 1 To mMaxControls
			If (ParentHandle = CyrazoControlsData(lCnt).ParentHandle And lIndex = CyrazoControlsData(lCnt).Index) Then
				If CyrazoControlsData(lCnt).bExist Then
					If (eType = CyrazoControlType.ComboBox) Then
						CyrazoControlsData(lCnt).sList = VB6.CopyArray(sList)
					End If
					RefreshsList = True
					Exit Function
				End If
			End If
		Next lCnt
	End Function
	Public Function RefreshValue(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef lIndex As Integer, ByRef dValue As Double) As Boolean
		Dim lCnt As Integer
		'
		For lCnt = 1 To mMaxControls
			If (ParentHandle = CyrazoControlsData(lCnt).ParentHandle And lIndex = CyrazoControlsData(lCnt).Index) Then
				If CyrazoControlsData(lCnt).bExist Then
					If (eType = CyrazoControlType.CheckBox) Or (eType = CyrazoControlType.CheckOption) Then
						' Any nonzero value counts as checked: 0.5 gives 1, and 0 gives 0. Other
						' types are left unchanged but still return True.
						If (dValue) Then
							CyrazoControlsData(lCnt).iValue = 1
						Else
							CyrazoControlsData(lCnt).iValue = 0
						End If
					End If
					RefreshValue = True
					Exit Function
				End If
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Returns the font of an existing control. A stored scale of 0 becomes 0.6666667, and the
	''' scale is multiplied by TwipsPerPixelY / 15. At 15 twips per pixel the factor is 1; at 12 it
	''' is 0.8, so 0.6666667 becomes about 0.5333.
	''' </summary>
	Public Function GetControlFont(ByRef lRegCnt As Integer, ByRef sFontName As String, ByRef nFontScale As Single, ByRef bFontBold As Boolean, ByRef bFontItalic As Boolean, ByRef bFontUnderline As Boolean, ByRef bFontStrikeOut As Boolean, ByRef lFontCharset As Integer) As Boolean
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			If CyrazoControlsData(lRegCnt).bExist Then
				sFontName = CyrazoControlsData(lRegCnt).sFontName
				nFontScale = CyrazoControlsData(lRegCnt).nFontScale
				If (nFontScale = 0) Then
					nFontScale = 0.6666667!
				End If
				nFontScale = nFontScale * (VB6.TwipsPerPixelY() / 15)
				bFontBold = CyrazoControlsData(lRegCnt).bFontBold
				bFontItalic = CyrazoControlsData(lRegCnt).bFontItalic
				bFontUnderline = CyrazoControlsData(lRegCnt).bFontUnderline
				bFontStrikeOut = CyrazoControlsData(lRegCnt).bFontStrikeOut
				lFontCharset = CyrazoControlsData(lRegCnt).lFontCharset
				GetControlFont = True
				Exit Function
			End If
		End If
	End Function
	Public Function GetControlText(ByRef lRegCnt As Integer) As String
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			GetControlText = CyrazoControlsData(lRegCnt).sText
		End If
	End Function
	Public Sub SetControlText(ByRef lRegCnt As Integer, ByRef sText As String)
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			CyrazoControlsData(lRegCnt).sText = sText
		End If
	End Sub
	Public Sub SetControlTag(ByRef lRegCnt As Integer, ByRef sTag As String)
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			CyrazoControlsData(lRegCnt).sTag = sTag
		End If
	End Sub
	Public Function GetControlValue(ByRef lRegCnt As Integer) As Short
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			GetControlValue = CyrazoControlsData(lRegCnt).iValue
		End If
	End Function
	Public Sub SetControlValue(ByRef lRegCnt As Integer, ByRef iValue As Short)
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			CyrazoControlsData(lRegCnt).iValue = iValue
		End If
	End Sub
	Public Function GetComboData(ByRef lRegCnt As Integer, ByRef bSorted As Boolean, ByRef iStyle As Short) As Boolean
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			If CyrazoControlsData(lRegCnt).bExist Then
				If (CyrazoControlsData(lRegCnt).eType = CyrazoControlType.ComboBox) Then
					bSorted = CyrazoControlsData(lRegCnt).bSorted
					iStyle = CyrazoControlsData(lRegCnt).iStyle
					GetComboData = True
					Exit Function
				End If
			End If
		End If
	End Function
	Public Function GetControlColors(ByRef lRegCnt As Integer, ByRef lStartBackColor As Integer, ByRef lEndBackColor As Integer, ByRef lHighlightColor As Integer, ByRef lTextFillColor As Integer, ByRef lTextPathColor As Integer) As Boolean
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			If CyrazoControlsData(lRegCnt).bExist Then
				lStartBackColor = CyrazoControlsData(lRegCnt).lStartBackColor
				lEndBackColor = CyrazoControlsData(lRegCnt).lEndBackColor
				lHighlightColor = CyrazoControlsData(lRegCnt).lHighlightColor
				lTextFillColor = CyrazoControlsData(lRegCnt).lTextFillColor
				lTextPathColor = CyrazoControlsData(lRegCnt).lTextPathColor
				GetControlColors = True
				Exit Function
			End If
		End If
	End Function
	Public Function GetControlBehavior(ByRef lRegCnt As Integer, ByRef bVisible As Boolean, ByRef bLocked As Boolean, ByRef bEnable As Boolean) As Boolean
		If (lRegCnt <= mMaxControls And lRegCnt > 0) Then
			If CyrazoControlsData(lRegCnt).bExist Then
				bVisible = CyrazoControlsData(lRegCnt).bVisible
				bLocked = CyrazoControlsData(lRegCnt).bLocked
				bEnable = CyrazoControlsData(lRegCnt).bEnable
				GetControlBehavior = True
				Exit Function
			End If
		End If
	End Function
	''' <summary>
	''' Counts only slots with bExist set; MaxControls also counts erased slots.
	''' </summary>
	Public Function ExistingControls() As Integer
		Dim lCnt As Integer
		Dim fExists As Integer
		'
		For lCnt = 1 To mMaxControls
			If CyrazoControlsData(lCnt).bExist Then
				fExists = fExists + 1
			End If
		Next lCnt
		ExistingControls = fExists
	End Function
	''' <summary>
	''' Repaints one control with its stored status. For a PictureBox, the picture for that status
	''' is offered to PictureFile event handlers. A name that is not an existing file becomes empty,
	''' and a changed name is stored back for that status. For an existing file, a work-directory
	''' temporary file named from the path, with a "~" prefix and a ".TMP" suffix, is deleted. The
	''' region is rebuilt before painting.
	''' </summary>
	Public Function CyrazoControlRefresh(ByRef ParentHandle As Integer, ByRef Index As Integer) As Boolean
		Dim cnt As Integer
		Dim sPic As String
		Dim sTmpPic As String
		Dim sFileName As String
		Dim sTemp As String
		Dim Status As CyrazoControlStatus
		'
		cnt = Me.ControlCntByHandle(ParentHandle, Index)
		If cnt <= 0 Then
			Exit Function
		End If
		If cnt > mMaxControls Then
			Exit Function
		End If
		Status = CyrazoControlsData(cnt).Status
		'
		If CyrazoControlsData(cnt).eType = CyrazoControlType.PictureBox Then
			If (Status = CyrazoControlStatus.Normal) Then
				sPic = CyrazoControlsData(cnt).sPicture
			ElseIf (Status = CyrazoControlStatus.Pressed) Then
				sPic = CyrazoControlsData(cnt).sDownPicture
			ElseIf (Status = CyrazoControlStatus.Highlighted) Then
				sPic = CyrazoControlsData(cnt).sHighlightedPicture
			ElseIf (Status = CyrazoControlStatus.Disabled) Then
				sPic = CyrazoControlsData(cnt).sDisablePicture
			End If
			sTmpPic = sPic
			Call prgGlobals.oModEvents(avIndex).RaiseEventCyrazoControlPictureFile(CyrazoControlsData(cnt).eType, ParentHandle, Index, CyrazoControlsData(cnt).sName, CyrazoControlsData(cnt).sTag, Status, sPic)
			If (IsFile(sPic) = False) Then
				sPic = vbNullString
			End If
			If (sPic <> sTmpPic) Then
				If (Status = CyrazoControlStatus.Normal) Then
					CyrazoControlsData(cnt).sPicture = sPic
				ElseIf (Status = CyrazoControlStatus.Pressed) Then
					CyrazoControlsData(cnt).sDownPicture = sPic
				ElseIf (Status = CyrazoControlStatus.Highlighted) Then
					CyrazoControlsData(cnt).sHighlightedPicture = sPic
				ElseIf (Status = CyrazoControlStatus.Disabled) Then
					CyrazoControlsData(cnt).sDisablePicture = sPic
				End If
			End If
			If IsFile(sPic) Then
				sFileName = sPic
				Call LibGen.AllagiCha(sFileName, ".", "_")
				Call LibGen.AllagiCha(sFileName, ":", "_")
				Call LibGen.AllagiCha(sFileName, "\", "_")
				sTemp = prgGlobals.oDim(avIndex).sWorkDir & "~" & sFileName & ".TMP"
				Call DeleteFile(sTemp)
			End If
		End If
		'
		Call CalcControlRegion(cnt)
		Call PaintControl(cnt, Status)
		CyrazoControlsData(cnt).Status = Status
		CyrazoControlRefresh = True
	End Function
	''' <summary>
	''' Refreshes every PictureBox slot, then repaints all controls and returns RefreshControls'
	''' result.
	''' </summary>
	Public Function CyrazoControlRefreshAll() As Boolean
		Dim lCnt As Integer
		'
		For lCnt = 1 To mMaxControls
			If (CyrazoControlsData(lCnt).eType = CyrazoControlType.PictureBox) Then
				Call CyrazoControlRefresh(CyrazoControlsData(lCnt).ParentHandle, CyrazoControlsData(lCnt).Index)
			End If
		Next lCnt
		CyrazoControlRefreshAll = RefreshControls()
	End Function
	''' <summary>
	''' True only for an existing, visible TextBox or ComboBox matched by (ParentHandle, Index).
	''' </summary>
	Public Function CanFocus(ByRef ParentHandle As Integer, ByRef Index As Integer) As Boolean
		Dim cnt As Integer
		'
		cnt = Me.ControlCntByHandle(ParentHandle, Index)
		If cnt <= 0 Then
			Exit Function
		End If
		If cnt > mMaxControls Then
			Exit Function
		End If
		If CyrazoControlsData(cnt).bExist Then
			If CyrazoControlsData(cnt).bVisible Then
				If CyrazoControlsData(cnt).eType = CyrazoControlType.TextBox Or CyrazoControlsData(cnt).eType = CyrazoControlType.ComboBox Then
					CanFocus = True
				End If
			End If
		End If
	End Function
	''' <summary>
	''' Returns copies of the outline arrays and their upper bound, or 0 with the arrays untouched
	''' when no slot matches.
	''' </summary>
	Public Function CyrazoControlGetShape(ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef ShapeX() As Single, ByRef ShapeY() As Single) As Integer
		Dim cnt As Integer
		'
		cnt = Me.ControlCntByHandle(ParentHandle, Index)
		If cnt <= 0 Then
			Exit Function
		End If
		If cnt > mMaxControls Then
			Exit Function
		End If
		ShapeX = VB6.CopyArray(CyrazoControlsData(cnt).lpPointX)
		ShapeY = VB6.CopyArray(CyrazoControlsData(cnt).lpPointY)
		CyrazoControlGetShape = LibGen.UboundSngX(ShapeX)
	End Function
	''' <summary>
	''' Rebuilds the pattern string from the fields of the first slot matching (ParentHandle,
	''' Index); it returns an empty string when none matches.
	''' </summary>
	Public Function CyrazoControlGetData(ByRef ParentHandle As Integer, ByRef Index As Integer) As String
		Dim lCnt As Integer
		Dim cnt As Integer
		'
		cnt = Me.ControlCntByHandle(ParentHandle, Index)
		If cnt <= 0 Then
			Exit Function
		End If
		If cnt > mMaxControls Then
			Exit Function
		End If
		For lCnt = 1 To mMaxControls
			If ParentHandle = CyrazoControlsData(lCnt).ParentHandle Then
				If Index = CyrazoControlsData(lCnt).Index Then
					With CyrazoControlsData(lCnt)
						CyrazoControlGetData = modControls.GetControlPattern(.eType, .nWidth, .nHeight, .sName, .sTag, .sCaption, .lStartBackColor, .lEndBackColor, .lHighlightColor, .lTextFillColor, .lTextPathColor, .iStyle, .sFontName, .nFontScale, .bFontBold, .bFontItalic, .bFontUnderline, .bFontStrikeOut,
						.lFontCharset, .nOpacity, .bEnable, .bPrintable, .iBorder, .sTooltipText, .bVisible, .bLocked, .iMousePointer, .sMouseIcon, .sPicture, .sDisablePicture,
						.sDownPicture, .sHighlightedPicture, .iMaxLength, .iMutliLines, .sText, .iScrollBars, .iValue, .bSorted, .iAlignment, .iDecimals, .iLayoutStyle, .bUseCustomColors, .sIcon, avIndex)
					End With
					Exit Function
				End If
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Parses sData into the matched slot's fields. It then stores the regenerated pattern in
	''' mFillType.sPattern, so GetPattern and later reads agree with the parsed fields. Region and
	''' painting are not updated here.
	''' </summary>
	Public Function CyrazoControlSetData(ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sData As String) As Boolean
		Dim lCnt As Integer
		Dim cnt As Integer
		'
		cnt = Me.ControlCntByHandle(ParentHandle, Index)
		If cnt <= 0 Then
			Exit Function
		End If
		If cnt > mMaxControls Then
			Exit Function
		End If
		For lCnt = 1 To mMaxControls
			If ParentHandle = CyrazoControlsData(lCnt).ParentHandle Then
				If Index = CyrazoControlsData(lCnt).Index Then
					With CyrazoControlsData(lCnt)
						Call modControls.ParseControlPattern(sData, .eType, .nWidth, .nHeight, .sName, .sTag, .lStartBackColor, .lEndBackColor, .lHighlightColor, .lTextFillColor, .lTextPathColor, .iStyle, .sCaption, .sFontName, .nFontScale, .bFontBold, .bFontItalic, .bFontUnderline, .bFontStrikeOut, .lFontCharset, .nOpacity, .bEnable, .bPrintable, .iBorder, .sTooltipText, .bVisible, .bLocked, .iMousePointer, .sMouseIcon, .sPicture, .sDisablePicture, .sDownPicture, .sHighlightedPicture, .iMaxLength, .iMutliLines, .sText, .iScrollBars, .iValue, .sList, .lItemData, .bSorted, .iAlignment, .iDecimals, .iLayoutStyle, .bUseCustomColors, .sIcon, .iDropDownHeight, False, avIndex)
						' The pattern is regenerated from the just-parsed fields rather than
						' copied from sData.
						.mFillType.sPattern = Me.CyrazoControlGetData(ParentHandle, Index)
					End With
					CyrazoControlSetData = True
					Exit Function
				End If
			End If
		Next lCnt
	End Function
	''' <summary>
	''' Fills 0-based arrays sized to mMaxControls, with element 0 left empty, from every slot
	''' including erased ones. It returns the slot count.
	''' </summary>
	Public Function CyrazoControlGetAllControls(ByRef ParentHandle() As Integer, ByRef Index() As Integer, ByRef sName() As String, ByRef sTag() As String, ByRef sData() As String) As Integer
		Dim lCnt As Long
		'
		ReDim ParentHandle(mMaxControls)
		ReDim Index(mMaxControls)
		ReDim sName(mMaxControls)
		ReDim sTag(mMaxControls)
		ReDim sData(mMaxControls)
		For lCnt = 1 To mMaxControls
			With CyrazoControlsData(lCnt)
				ParentHandle(lCnt) = .ParentHandle
				Index(lCnt) = .Index
				sName(lCnt) = .sName
				sTag(lCnt) = .sTag
				sData(lCnt) = Me.CyrazoControlGetData(.ParentHandle, .Index)
			End With
		Next lCnt
		CyrazoControlGetAllControls = mMaxControls
	End Function
	Public Function MaxControls() As Integer
		MaxControls = mMaxControls
	End Function
	''' <summary>
	''' True as soon as an existing control's parent handle is found in h; erased controls are
	''' ignored.
	''' </summary>
	Public Function CheckActionHandles(ByRef h() As Integer) As Boolean
		Dim lCnt As Integer
		Dim p As Integer
		'
		For lCnt = 1 To mMaxControls
			If (CyrazoControlsData(lCnt).bExist) Then
				If FindLongInLongArr(CyrazoControlsData(lCnt).ParentHandle, h, p, 0) Then
					CheckActionHandles = True
					Exit For
				End If
			End If
		Next lCnt
	End Function
End Class

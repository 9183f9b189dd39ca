' Editing commands of the main form, all driven through the cCyrazo1 drawing control: importing
' files at a point, a file-backed copy, cut and paste, aligning and matching properties against a
' reference item, and creating or reshaping shapes. Most selection-based commands read the handles
' from GetSelectedHandlesArr as an array used from index 1. They treat m_LastSelectedHandle as the
' reference item that the other selected items are changed to follow. Edits that replace an item
' delete it and add a new one, so its handle changes and callers carry the returned handle
' forward. Multi-step edits are wrapped in UndoRecorderOn, with ContinueUndo raised between steps
' and both lowered at the end.
Imports Microsoft.Win32
Imports Cyrazo.VBAIface
Imports Cyrazo.avExceptions
Imports Cyrazo.avMath
Imports Cyrazo.CADObjects
Imports Cyrazo

Partial Friend Class frmCyrazo
	Inherits Form

	''' <summary>
	''' Redraw is suspended and a wait cursor shown while the file is added at (X, y), and both are
	''' restored afterwards whether or not the add worked. Returns False when the file does not
	''' exist or Add_DXF fails. Every Import…AtPoint function below repeats this pattern.
	''' </summary>
	Public Function ImportDXFAtPoint(ByRef sDXFFile As String, ByRef X As Single, ByRef y As Single) As Boolean
		If (IsFile(sDXFFile) = True) Then
			cCyrazo1.AutoRedraw = False
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			Dim aTrash() As String
			If cCyrazo1.Add_DXF(sDXFFile, "", X, y, 0, aTrash, False, False, False, Nothing) = True Then
				ImportDXFAtPoint = True
				CyrazoCommand(Cyrazo.CyrazoCommand.avito)
			End If
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			cCyrazo1.AutoRedraw = True
		End If
	End Function

	''' <summary>
	''' Unlike the other importers, this returns the new item's handle rather than a flag, and 0
	''' when the file is missing or nothing was added. The new item is also selected before the
	''' commands are sent.
	''' </summary>
	Public Function ImportAVXAtPoint(ByRef sAVXFile As String, ByRef X As Single, ByRef y As Single) As Integer
		If (IsFile(sAVXFile) = True) Then
			cCyrazo1.AutoRedraw = False
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			Dim aTrash() As String
			' h is used from index 1 as a one-item handle array, so SelectItems can take the new
			' handle.
			Dim h(1) As Integer
			h(1) = cCyrazo1.Add_AVX(sAVXFile, X, y, 0, aTrash, 0, 0)
			If h(1) <> 0 Then
				Call cCyrazo1.SelectItems(h)
				ImportAVXAtPoint = h(1)
				cCyrazo1.Command = Cyrazo.CyrazoCommand.aviat
				CyrazoCommand(Cyrazo.CyrazoCommand.avito)
			End If

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			cCyrazo1.AutoRedraw = True
		End If

	End Function

	Public Function ImportSVGAtPoint(ByRef sSVGFile As String, ByRef X As Single, ByRef y As Single) As Boolean

		If (IsFile(sSVGFile) = True) Then
			cCyrazo1.AutoRedraw = False
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			Dim aBorder() As String
			If (cCyrazo1.Add_SVG(sSVGFile, X, y, 0, aBorder, Nothing) = True) Then
				ImportSVGAtPoint = True
				CyrazoCommand(Cyrazo.CyrazoCommand.avito)
			End If
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			cCyrazo1.AutoRedraw = True
		End If

	End Function

	Public Function ImportPLTAtPoint(ByRef sPLTFile As String, ByRef X As Single, ByRef y As Single) As Boolean


		If (IsFile(sPLTFile) = True) Then
			cCyrazo1.AutoRedraw = False
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			Dim bAddSlp As Boolean

			' Add_PLT reports success as a Boolean, which becomes the function's result.
			bAddSlp = cCyrazo1.Add_PLT(sPLTFile, X, y, 0)

			If (bAddSlp = True) Then
				ImportPLTAtPoint = True
				CyrazoCommand(Cyrazo.CyrazoCommand.avito)
			End If
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			cCyrazo1.AutoRedraw = True
		End If

	End Function

	Public Function ImportPCXAtPoint(ByRef sPCXFile As String, ByRef X As Single, ByRef y As Single) As Boolean


		If (IsFile(sPCXFile) = True) Then
			cCyrazo1.AutoRedraw = False
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			Dim hImage As Integer

			hImage = cCyrazo1.Add_PCX(sPCXFile, X, y)

			' Add_PCX returns the new picture's handle, 0 when nothing was added.
			If (hImage <> 0) Then
				ImportPCXAtPoint = True
				CyrazoCommand(Cyrazo.CyrazoCommand.avito)
			End If
			Cursor.Current = System.Windows.Forms.Cursors.Default
			cCyrazo1.AutoRedraw = True
		End If

	End Function

	Public Function ImportAVIAtPoint(ByRef sAVIFile As String, ByRef X As Single, ByRef y As Single) As Boolean


		If (IsFile(sAVIFile) = True) Then
			cCyrazo1.AutoRedraw = False
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			Dim aBorder() As String
			' The initial extent is 10 units from the drop point. It returns the new item's handle.
			If (cCyrazo1.Add_AVI(sAVIFile, X, y, X + 10, y + 10, 0, aBorder, 0) <> 0) Then
				ImportAVIAtPoint = True
				CyrazoCommand(Cyrazo.CyrazoCommand.avito)
			End If
			Cursor.Current = System.Windows.Forms.Cursors.Default
			cCyrazo1.AutoRedraw = True
		End If

	End Function


	Public Sub CloseForm()
		Me.Close()
	End Sub


	''' <summary>
	''' Serializes the selected items with Copy_Cyrazo and writes the bytes to a fixed file in the
	''' temp directory, which acts as this form's clipboard; pPasteCYRAZO reads the same path.
	''' Returns False without touching the file when nothing is selected.
	''' </summary>
	Public Function pCopyCYRAZO() As Boolean
		Dim nH As Integer
		Dim bytaFile() As Byte
		Dim sFile As String
		Dim hSourceH() As Integer


		nH = cCyrazo1.GetSelectedHandlesArr(hSourceH)
		If (nH = 0) Then Exit Function

		sFile = GetTempDir() + "~CyrazoClipboard.tmp"

		bytaFile = cCyrazo1.Copy_Cyrazo(hSourceH, 0, 0)


		' FreeFile supplies an unused file number, and Binary mode writes the byte array as raw
		' bytes.
		Dim iFile As Short
		iFile = FreeFile()
		FileOpen(iFile, sFile, OpenMode.Binary)
		FilePut(iFile, bytaFile)
		FileClose(iFile)

		pCopyCYRAZO = True


	End Function

	''' <summary>
	''' The selection is deleted only after the copy has been written, so a cut never removes items
	''' without a saved copy. The result is DeleteItems' result, and False when nothing is selected.
	''' </summary>
	Public Function pCutCYRAZO() As Boolean
		Dim nH As Integer
		Dim hSourceH() As Integer


		nH = cCyrazo1.GetSelectedHandlesArr(hSourceH)
		If (nH = 0) Then Exit Function

		If (pCopyCYRAZO() = True) Then
			pCutCYRAZO = cCyrazo1.DeleteItems(hSourceH)
		End If

	End Function


	''' <summary>
	''' Reads the temp clipboard file written by pCopyCYRAZO, pastes its contents and selects the
	''' pasted items. Returns False when the file is missing or holds fewer than two bytes.
	''' </summary>
	Public Function pPasteCYRAZO() As Boolean
		Dim sFile As String
		Dim nH As Integer
		Dim hH() As Integer
		Dim hNew() As Integer
		Dim bytaFile() As Byte
		Dim iFile As Short

		sFile = GetTempDir() + "~CyrazoClipboard.tmp"

		If (IsFile(sFile) = False) Then Exit Function

		' The current selection is captured before pasting, so that it can be removed once the
		' paste succeeds.
		nH = cCyrazo1.GetSelectedHandlesArr(hH)


		iFile = FreeFile()
		FileOpen(iFile, sFile, OpenMode.Binary)

		' LOF is the file length, and the buffer's upper bound is LOF - 1. A 100-byte file
		' therefore gives indices 0 to 99, and FileGet fills all 100 bytes. A file of 0 or 1 bytes
		' is skipped.
		If (LOF(iFile) - 1) > 0 Then

			ReDim bytaFile(LOF(iFile) - 1)
			FileGet(iFile, bytaFile)

			' The paste is done before the old selection is deleted, so the pasted items replace
			' whatever was selected; a paste that fails leaves the selection.
			pPasteCYRAZO = cCyrazo1.Paste_Cyrazo(0, 0, bytaFile, hNew)

			If (nH <> 0) And pPasteCYRAZO Then
				Call cCyrazo1.DeleteItems(hH)
			End If

			cCyrazo1.Command = Cyrazo.CyrazoCommand.avito


			Call cCyrazo1.SelectItems(hNew)
		End If
		' The file is closed on both branches, since it was opened before the length check.
		FileClose(iFile)


	End Function

	''' <summary>
	''' Aligns every selected item except the reference m_LastSelectedHandle against the reference's
	''' border box, at the position named by sAlign. Returns False when fewer than two items are
	''' selected, there is no reference, or the name is not one of the nine listed.
	''' </summary>
	Public Function align(ByRef sAlign As String) As Boolean
		Dim nH As Integer
		Dim hSelectH() As Integer

		Dim hh As Integer
		Dim i As Integer
		Dim enuAlign As CyrazoAlignConstants
		Dim xMin As Single
		Dim yMin As Single
		Dim zMin As Single
		Dim xMax As Single
		Dim yMax As Single
		Dim zMax As Single

		nH = cCyrazo1.GetSelectedHandlesArr(hSelectH)

		If ((nH <= 1) Or (m_LastSelectedHandle = 0) Or (sAlign = "")) Then Exit Function

		Select Case sAlign
			Case "Top_middle"
				enuAlign = CyrazoAlignConstants.avTop_Middle
			Case "Top_right"
				enuAlign = CyrazoAlignConstants.avTop_Right
			Case "Right_middle"
				enuAlign = CyrazoAlignConstants.avRight_Middle
			Case "Bottom_right"
				enuAlign = CyrazoAlignConstants.avBottom_Right
			Case "Bottom_middle"
				enuAlign = CyrazoAlignConstants.avBottom_Middle
			Case "Bottom_left"
				enuAlign = CyrazoAlignConstants.avBottom_Left
			Case "Left_middle"
				enuAlign = CyrazoAlignConstants.avLeft_Middle
			Case "Top_left"
				enuAlign = CyrazoAlignConstants.avTop_Left
			Case "Center"
				enuAlign = CyrazoAlignConstants.avCenter
			Case Else
				Exit Function
		End Select

		' handleS holds only the reference, from index 1, so GetBorder measures just that item.
		Dim [handleS](1) As Integer
		[handleS](1) = m_LastSelectedHandle
		' Removes the reference from hSelectH by swapping it step by step to the end, then
		' shrinking the array by one. For handles (7, 3, 9) with reference 3, i = 2 matches, the
		' swaps give (7, 9, 3), and the ReDim leaves (7, 9). If the reference is already last, the
		' loop finds nothing because it stops at nH - 1, and the ReDim drops it just the same.
		For i = 1 To nH - 1
			If (hSelectH(i) = m_LastSelectedHandle) Then
				For hh = i + 1 To nH
					Call Swap(hSelectH(hh), hSelectH(hh - 1))
				Next hh
				Exit For
			End If
		Next i
		nH = nH - 1
		ReDim Preserve hSelectH(nH)
		If (cCyrazo1.GetBorder([handleS], xMin, yMin, zMin, xMax, yMax, zMax) = True) Then
			' A border with no width and no height gives nothing to align against, so the function
			' returns False without changing anything.
			If (xMin = xMax And yMin = yMax) Then Exit Function
			' This undo bracket is the one used throughout this file: the recorder is turned on
			' before the first change, ContinueUndo is raised after each change, and both are
			' lowered at the end.
			cCyrazo1.UndoRecorderOn = True '//Make Registering behaivor
			For i = 1 To nH
				cCyrazo1.AlignItem(xMin, yMin, xMax, yMax, hSelectH(i), enuAlign)
				cCyrazo1.ContinueUndo = True
			Next i
			cCyrazo1.ContinueUndo = False
			cCyrazo1.UndoRecorderOn = False
		End If

		align = True
	End Function

	''' <summary>
	''' Copies the reference item's attributes onto the other selected items. Style, text font and
	''' height, and shape fill are copied only when every target has a compatible type. Colour,
	''' width, layer, and 3D elevation and height are applied to all targets. Errors are passed over
	''' by On Error Resume Next, and the result is True once at least two items and a reference
	''' exist.
	''' </summary>
	Function pMatchProperties() As Boolean

		Dim nH As Integer
		Dim hH() As Integer
		Dim [handleS]() As Integer
		Dim AllItemT() As Cyrazo.CyrazoItemType
		Dim i As Integer
		Dim j As Integer
		Dim itemT() As Cyrazo.CyrazoItemType
		Dim ColorS() As Short
		Dim WidthS() As Short
		Dim StyleS() As Short
		Dim LayerS() As Short
		Dim Elev3DS() As Single
		Dim Heigth3DS() As Single
		Dim AllColorS() As Short
		Dim AllWidthS() As Short
		Dim AllStyleS() As Short
		Dim AllLayerS() As Short
		Dim AllElev3DS() As Single
		Dim AllHeigth3DS() As Single
		Dim textpX As Single
		Dim textpY As Single
		Dim textAngle As Single
		Dim textHeigth As Single
		Dim nTextAlignD As Integer
		Dim nFontNum As Short
		Dim nItemD As Integer


		On Error Resume Next
		nH = cCyrazo1.GetSelectedHandlesArr(hH)


		If ((nH <= 1) Or (m_LastSelectedHandle = 0)) Then
			pMatchProperties = False
			Exit Function
		End If

		' The reference is put into its own one-item array and removed from hH by the same
		' swap-to-end step used in align.
		ReDim [handleS](1)
		[handleS](1) = m_LastSelectedHandle

		'//Delete the reference object out of array
		For i = 1 To nH - 1
			If (hH(i) = m_LastSelectedHandle) Then
				For j = i + 1 To nH
					Call Swap(hH(j), hH(j - 1))
				Next j
				Exit For
			End If
		Next i
		nH = nH - 1
		ReDim Preserve hH(nH)


		' The All… arrays describe the targets, indexed like hH, while the single-element arrays
		' below describe the reference.
		Call cCyrazo1.GetAttributes(hH, AllItemT, AllColorS, AllWidthS, AllStyleS, AllLayerS, AllElev3DS, AllHeigth3DS)

		If (cCyrazo1.GetAttributes([handleS], itemT, ColorS, WidthS, StyleS, LayerS, Elev3DS, Heigth3DS) = True) Then

			cCyrazo1.UndoRecorderOn = True

			' Line style is copied only when the reference and all targets are lines, polylines,
			' ellipses or shapes. A single target of another type jumps past the change to the
			' label.
			If ((itemT(1) = CyrazoItemType.avline) Or (itemT(1) = CyrazoItemType.avpolyline) Or (itemT(1) = CyrazoItemType.avellipse) Or (itemT(1) = CyrazoItemType.avShape)) Then
				For i = 1 To nH
					If (AllItemT(i) <> CyrazoItemType.avline) And (AllItemT(i) <> CyrazoItemType.avpolyline) And (AllItemT(i) <> CyrazoItemType.avellipse) And (AllItemT(i) <> CyrazoItemType.avShape) Then
						GoTo exitline
					End If
				Next i
				cCyrazo1.ChangeLineStyle(hH, StyleS(1))
				cCyrazo1.ContinueUndo = True
exitline:
			End If

			' Point style is copied only when the reference and every target are points.
			If (itemT(1) = CyrazoItemType.avpoint) Then
				For i = 1 To nH
					If (AllItemT(i) <> itemT(1)) Then
						GoTo exitpoint
					End If
				Next i
				cCyrazo1.ChangePointStyle(hH, StyleS(1))
				cCyrazo1.ContinueUndo = True
exitpoint:
			End If

			' For text, only the first target hH(1) is rebuilt, with the reference's font number
			' and height. Each rebuild deletes and re-adds the item, so the returned handle
			' replaces hH(1) before the next step and before the shared changes below.
			If (itemT(1) = CyrazoItemType.avtext) Then
				For i = 1 To nH
					If (AllItemT(i) <> itemT(1)) Then
						GoTo exittext
					End If
				Next i

				'Change TEXT font number
				nFontNum = cCyrazo1.GetTextFontNumber([handleS](1))
				cCyrazo1.GetTextGeometry([handleS](1), textpX, textpY, 0, textHeigth, textAngle, nTextAlignD)
				nItemD = ChangeTextFontNumber(hH(1), nFontNum)
				hH(1) = nItemD

				cCyrazo1.ContinueUndo = True

				'Change Text Heigth
				nItemD = ChangeTextHeight(hH(1), textHeigth / cCyrazo1.GetCyrazoProperty(Cyrazo.CyrazoProp.avAutoCadFontHScale))
				hH(1) = nItemD

				cCyrazo1.ContinueUndo = True
exittext:
			End If

			' A shape reference rebuilds the first target as a shape with the reference's fill,
			' but only when every target is a shape, ellipse or polyline. The new handle again
			' replaces hH(1).
			If (itemT(1) = CyrazoItemType.avShape) Then
				For i = 1 To nH
					If (AllItemT(i) <> CyrazoItemType.avShape) And (AllItemT(i) <> CyrazoItemType.avellipse) And (AllItemT(i) <> CyrazoItemType.avpolyline) Then
						GoTo exitellipse
					End If
				Next i
				nItemD = pMatchShapes([handleS](1), hH(1))
				hH(1) = nItemD

exitellipse:
			End If


			'Change COLOR
			cCyrazo1.ChangeColor(hH, ColorS(1))
			cCyrazo1.ContinueUndo = True

			'Change LINE WIDTH
			cCyrazo1.ChangeWidth(hH, WidthS(1))
			cCyrazo1.ContinueUndo = True

			'Change LAYER
			cCyrazo1.ChangeLayer(hH, LayerS(1))
			cCyrazo1.ContinueUndo = True

			'Change 3D ELEVATION
			cCyrazo1.ChangeElevation3D(hH, Elev3DS(1))
			cCyrazo1.ContinueUndo = True

			'Change 3D HEIGHT
			cCyrazo1.ChangeHeight3D(hH, Heigth3DS(1))
			cCyrazo1.ContinueUndo = True


			cCyrazo1.ContinueUndo = False

			cCyrazo1.UndoRecorderOn = False
		End If
		pMatchProperties = True

	End Function

	''' <summary>
	''' Opens FrmChangeShape in insert mode. On OK, it keeps the dialog's vertex arrays, angle and
	''' scale in the form-level fields xV, yV, zV, m_Angle and m_Scale instead of applying them
	''' here. It then asks the control for one point with the prompt "Insert shape".
	''' </summary>
	Sub pShape()
		Dim fChangeShape As FrmChangeShape
		Dim retOBJ() As Object
		Dim nH As Integer
		Dim i As Integer
		Dim hSelectH() As Integer
		Dim xPts() As Single
		Dim yPts() As Single
		Dim zPts() As Single


		nH = cCyrazo1.GetSelectedHandlesArr(hSelectH)


		fChangeShape = New FrmChangeShape
		fChangeShape.fToChange = False
		BeforeLoadForm()
		fChangeShape.ShowDialog()
		AfterLoadForm()



		If (fChangeShape.m_fOk = True) Then
			ReDim retOBJ(3)
			' RetXYZ holds the x, y and z vertex arrays at indices 1 to 3.
			retOBJ = fChangeShape.RetXYZ
			xV = retOBJ(1)
			yV = retOBJ(2)
			zV = retOBJ(3)


			m_Angle = fChangeShape.m_Angle
			m_Scale = fChangeShape.m_Scale

			cCyrazo1.SelectPoints("Insert shape", 1, xPts, yPts, zPts)
		End If

		' The dialog is disposed whether or not it was confirmed.
		fChangeShape.Dispose()


	End Sub

	''' <summary>
	''' Replaces the first selected shape, polyline or ellipse with a new shape drawn in
	''' FrmChangeShape. The new shape is fitted to the old item's border box and given its fill,
	''' extended data, colour, width, style, layer and 3D values. Exits without change when no such
	''' item is selected or the dialog is cancelled.
	''' </summary>
	Sub pChangeShape()
		Dim fChangeShape As FrmChangeShape
		Dim retOBJ() As Object
		Dim nH As Integer
		Dim i As Integer
		Dim hSelectH() As Integer

		Dim hShape As Integer
		Dim aItemT() As Cyrazo.CyrazoItemType
		Dim aExtData() As Object
		Dim aStyle() As Object
		Dim ix As Integer
		Dim hs() As Integer

		nH = cCyrazo1.GetSelectedHandlesArr(hSelectH)

		If (nH = 0) Then Exit Sub

		If (cCyrazo1.GetProperties(hSelectH, aItemT, aExtData, aStyle) = False) Then Exit Sub


		For i = 1 To nH
			If (aItemT(i) = CyrazoItemType.avShape) Or (aItemT(i) = CyrazoItemType.avpolyline) Or (aItemT(i) = CyrazoItemType.avellipse) Then
				ix = i
				hShape = hSelectH(i)
				ReDim hs(1)
				hs(1) = hShape
				Exit For
			End If
		Next i

		If (hShape = 0) Then Exit Sub

		Dim handl(1) As Integer
		handl(1) = hShape
		Dim xL As Single
		Dim yb As Single
		Dim zB As Single
		Dim xR As Single
		Dim yt As Single
		Dim zT As Single

		' xL, yb and xR, yt are the old item's lower-left and upper-right corners, and the new
		' shape is later stretched to exactly this box.
		Call cCyrazo1.GetBorder(handl, xL, yb, zB, xR, yt, zT)

		Dim sExtData() As String
		Dim nFillStyle As Byte
		Dim nFillColor As Integer
		Dim nColor1 As Short
		Dim nColor2 As Short
		Dim sFillPattern As String
		Dim nPatternColor As Integer
		Dim nPatternFlags As Integer
		' Only a shape has fill settings to keep. Other types get pattern flags from
		' CreatePatternFlags and default fill values.
		If aItemT(ix) = CyrazoItemType.avShape Then
			Call cCyrazo1.GetShapeFill(handl(1), nFillStyle, nFillColor, nColor1, nColor2, sFillPattern, nPatternColor, nPatternFlags)
		Else
			nPatternFlags = cCyrazo1.CreatePatternFlags(False, False, False, False, True)
		End If


		sExtData = aExtData(ix)

		Dim nColor() As Short
		Dim nWidth() As Short
		Dim nStyle() As Short
		Dim nLayer() As Short
		Dim nElevation3D() As Single
		Dim n3DHeigth() As Single
		Dim nPolyType As Cyrazo.CyrazoPolylineType

		' GetAttributes is called on the single handle, so aItemT becomes a one-item array and the
		' (1) elements below hold the old item's values.
		Call cCyrazo1.GetAttributes(handl, aItemT, nColor, nWidth, nStyle, nLayer, nElevation3D, n3DHeigth)

		fChangeShape = New FrmChangeShape
		fChangeShape.fToChange = True
		BeforeLoadForm()
		fChangeShape.ShowDialog()
		AfterLoadForm()


		If (fChangeShape.m_fOk = True) Then
			ReDim retOBJ(3)
			retOBJ = fChangeShape.RetXYZ
			xV = retOBJ(1)
			yV = retOBJ(2)
			zV = retOBJ(3)

			m_Angle = fChangeShape.m_Angle
			m_Scale = fChangeShape.m_Scale

			' pTransformShape moves the vertices so their lower-left corner is at the origin, then
			' rotates and scales them. Adding xL and yb moves that corner to the old item's
			' lower-left.
			pTransformShape(xV, yV, zV, m_Angle, m_Scale)

			For i = 1 To UBound(xV)
				xV(i) = xV(i) + xL
				yV(i) = yV(i) + yb
			Next i

			'Change Graphic
			cCyrazo1.UndoRecorderOn = True '//Make Registering behaivor
			cCyrazo1.DeleteItems(hs)
			cCyrazo1.ContinueUndo = True
			Dim hh(1) As Integer
			Dim nPenElevation As Single
			Dim nPenHeight As Single
			' The pen's 3D elevation and height are set to the old item's values only for
			' Add_Shape and then restored, so later drawing keeps the previous pen settings.
			nPenElevation = cCyrazo1.Pen3DElevetion
			nPenHeight = cCyrazo1.Pen3DHeight
			cCyrazo1.Pen3DElevetion = nElevation3D(1)
			cCyrazo1.Pen3DHeight = n3DHeigth(1)
			hh(1) = cCyrazo1.Add_Shape(xV, yV, zV, sExtData, nFillStyle, nFillColor, nColor1, nColor2, sFillPattern, nPatternColor, nPatternFlags, nColor(1), nWidth(1), nStyle(1), nLayer(1), nPolyType, True)
			cCyrazo1.Pen3DElevetion = nPenElevation
			cCyrazo1.Pen3DHeight = nPenHeight
			cCyrazo1.ContinueUndo = True

			'Call borders

			Dim xminN As Single
			Dim yminN As Single
			Dim zminN As Single
			Dim xmaxN As Single
			Dim ymaxN As Single
			Dim zmaxN As Single

			' StretchItems maps the new shape's own border onto the old border. For an old box
			' (10, 20)-(30, 50) and unrotated vertices spanning (0, 0)-(8, 4), the offset gives
			' (10, 20)-(18, 24), which is then stretched to (10, 20)-(30, 50).
			Call cCyrazo1.GetBorder(hh, xminN, yminN, zminN, xmaxN, ymaxN, zmaxN)

			Call cCyrazo1.StretchItems(hh, xminN, yminN, xmaxN, ymaxN, xL, yb, xR, yt)

			cCyrazo1.ContinueUndo = False
			cCyrazo1.UndoRecorderOn = False
		End If
		fChangeShape.Dispose()

	End Sub


	''' <summary>
	''' Rebuilds hDest as a shape that keeps its outline and extended data but takes hSource's fill,
	''' and returns the new handle. Returns 0 and leaves hDest in place when properties cannot be
	''' read, or hSource is not a shape, or hDest is not a shape, polyline or ellipse, or no
	''' vertices can be produced.
	''' </summary>
	Function pMatchShapes(ByRef hSource As Integer, ByRef hDest As Integer) As Integer
		On Error Resume Next
		Dim sText() As String
		Dim ItemT() As Cyrazo.CyrazoItemType
		Dim ExtData() As Object
		Dim Style() As Object
		Dim hDestH(1) As Integer
		Dim hBakShape(2) As Integer

		' GetProperties reads both items in one call: index 1 is the destination and index 2 the
		' source.
		hBakShape(1) = hDest
		hBakShape(2) = hSource

		hDestH(1) = hDest

		If (cCyrazo1.GetProperties(hBakShape, ItemT, ExtData, Style) = False) Then Exit Function
		If (ItemT(2) <> CyrazoItemType.avShape) Then Exit Function
		If ((ItemT(1) <> CyrazoItemType.avShape) And (ItemT(1) <> CyrazoItemType.avpolyline) And (ItemT(1) <> CyrazoItemType.avellipse)) Then Exit Function

		Dim mMath As New cCyrazoMath
		Dim bVertices As Boolean

		Dim hB(1) As Integer
		hB(1) = hDest

		Dim fillC As Single
		Dim p1x As Single, p1y As Single, x1 As Single, y1 As Single
		Dim fillCol As Integer, colo As Short
		Dim csA() As Single
		Dim fillSt As Byte, nCol As Short
		Dim sPat As String
		Dim nPatColor As Integer, nPatFlags As Integer

		Call cCyrazo1.GetShapeFill(hSource, fillSt, fillCol, nCol, colo, sPat, nPatColor, nPatFlags)
		' Style(1) is the destination's style array, from which its vertices are read.
		csA = Style(1)

		Dim CyrazoP As Cyrazo.CyrazoPolylineType

		If ItemT(1) = Cyrazo.CyrazoItemType.avShape Then
			bVertices = mMath.GetCyrazoShapeVertices(csA, xV, yV, zV, True)
		ElseIf ItemT(1) = Cyrazo.CyrazoItemType.avpolyline Then
			bVertices = GetCyrazoPolyLineVertices(csA, xV, yV, zV)
			' A polyline whose vertices cross each other is not converted.
			If mMath.CrossVertices(xV, yV) = True Then bVertices = False

		ElseIf ItemT(1) = Cyrazo.CyrazoItemType.avellipse Then
			bVertices = cCyrazo1.GetEllipseGeometry(hDest, p1x, p1y, x1, y1, fillC)
			If (bVertices = True) Then
				' An ellipse is approximated with 60 vertices. When x1 equals y1, the circle
				' routine is used instead, with x1 alone.
				If (x1 <> y1) Then
					bVertices = mMath.GetEllipseVertices(p1x, p1y, x1, y1, 60, xV, yV, zV)
				Else
					bVertices = mMath.GetCircleVertices(p1x, p1y, x1, 60, xV, yV, zV)
				End If
			End If
		End If

		If (bVertices = True) Then
			sText = ExtData(1)
			cCyrazo1.DeleteItems(hDestH)
			cCyrazo1.ContinueUndo = True
			' Colour, width, style and layer are passed as 0 here.
			pMatchShapes = cCyrazo1.Add_Shape(xV, yV, zV, sText, fillSt, fillCol, nCol, colo, sPat, nPatColor, nPatFlags, 0, 0, 0, 0, CyrazoP, True)
			cCyrazo1.ContinueUndo = True
		End If

		mMath = Nothing
		Exit Function

	End Function


	''' <summary>
	''' Moves the vertices so their minimum x and y sit at the origin, then rotates them about the
	''' origin by pAngle and scales them uniformly by pScale, changing the caller's arrays in place.
	''' A scale of 0 is treated as 1, and because pScale is ByRef, the caller's variable becomes 1
	''' too. For x from 5 to 15 and y from 2 to 8, the move gives 0 to 10 and 0 to 6, and a scale of
	''' 2 then gives 0 to 20 and 0 to 12.
	''' </summary>
	Private Sub pTransformShape(ByRef xV1() As Single, ByRef yV1() As Single, ByRef zV1() As Single, ByRef pAngle As Single, ByRef pScale As Single)

		Dim YBorder As Single, xMin As Single, xmax As Single, yMax As Single
		Dim M(3, 3) As Single

		If (pScale = 0) Then pScale = 1

		Dim nAxis As Short

		Dim mCyrazoMath As New cCyrazoMath
		mCyrazoMath.VerticesBorder(xV1, yV1, xMin, YBorder, xmax, yMax)
		' M is reset to identity before each transform, so each step applies only its own matrix.
		' Rotation is skipped at angle 0 and scaling at scale 1.
		mCyrazoMath.MATidn(M)
		mCyrazoMath.Move2dMat(-xMin, -YBorder, nAxis, M)
		mCyrazoMath.TransformVertices(M, xV1, yV1)

		If (pAngle <> 0) Then
			mCyrazoMath.MATidn(M)
			mCyrazoMath.Rot2dMat(pAngle, CSng(0), CSng(0), nAxis, M)
			mCyrazoMath.TransformVertices(M, xV1, yV1)
		End If

		If (pScale <> 1) Then
			mCyrazoMath.MATidn(M)
			mCyrazoMath.Scale2dMat(pScale, pScale, 0, 0, nAxis, M)
			mCyrazoMath.TransformVertices(M, xV1, yV1)
		End If

		mCyrazoMath = Nothing


	End Sub


	''' <summary>
	''' Recreates a text item with the same string, position, font, attributes and extended data but
	''' with height Newheight, and returns the new handle; the old handle is no longer valid
	''' afterwards. Returns 0 when Handle_Renamed is 0.
	''' </summary>
	Function ChangeTextHeight(ByVal Handle_Renamed As Integer, ByVal Newheight As Single) As Integer

		Dim pmyX As Single
		Dim pmyY As Single
		Dim pmyWidth As Single
		Dim pmyAlignD As Integer

		Dim textVal As String

		Dim sFontS As String
		Dim FontName As String
		Dim ItemS() As Integer
		Dim ItemT() As CyrazoItemType
		Dim ColorS() As Short
		Dim WidthS() As Short
		Dim layerS() As Short
		Dim BB3DHeigth() As Short
		Dim x3DElevationS() As Single
		Dim x3DHeigthS() As Single
		Dim extdatS() As Object
		Dim StyleS() As Object
		Dim sExtData() As String

		Dim myFontH As Single
		Dim myscW As Single

		Dim bUnderlLine As Boolean
		Dim bFlipHoriz As Boolean
		Dim bFlipVert As Boolean
		Dim bTrueType As Boolean

		Dim nFontNum As Integer
		Dim bUndoWasOn As Boolean


		If (Handle_Renamed <> 0) Then

			ReDim ItemS(1)
			ReDim ItemT(1)
			ReDim ColorS(1)
			ReDim WidthS(1)
			ReDim layerS(1)
			ReDim BB3DHeigth(1)
			ReDim x3DElevationS(1)
			ReDim x3DHeigthS(1)

			ItemS(1) = Handle_Renamed

			Call cCyrazo1.GetProperties(ItemS, ItemT, extdatS, StyleS)

			sExtData = extdatS(1)

			Call cCyrazo1.GetAttributes(ItemS, ItemT, ColorS, WidthS, layerS, BB3DHeigth, x3DElevationS, x3DHeigthS)

			'Get FONT XScale, YScale Font Name
			sFontS = cCyrazo1.GetTextAttributes(Handle_Renamed, FontName, bUnderlLine, bFlipHoriz, bFlipVert, bTrueType, nFontNum)

			Call cCyrazo1.GetTextGeometry(Handle_Renamed, pmyX, pmyY, pmyWidth, myFontH, myscW, pmyAlignD)
			' For an alignment value above 1, carriage returns in the text are replaced with
			' vbCrLf by Replacement before the text is re-added.
			If pmyAlignD > 1 Then
				textVal = Chr(13)
				Call Replacement(sFontS, textVal, vbCrLf)
			End If

			myFontH = myFontH / 1.6666135

			' When the caller already has the undo recorder on, as pMatchProperties does, it is
			' left on so this delete and add join the caller's bracket. Otherwise this function
			' opens and closes its own bracket.
			bUndoWasOn = cCyrazo1.UndoRecorderOn
			If (bUndoWasOn = False) Then cCyrazo1.UndoRecorderOn = True
			cCyrazo1.DeleteItems(ItemS)

			cCyrazo1.ContinueUndo = True
			ChangeTextHeight = cCyrazo1.Add_Text(sFontS, pmyX, pmyY, StyleS(1)(15), sExtData, Newheight, FindFontNumber(FontName, nFontNum), myscW, ColorS(1), WidthS(1), layerS(1), BB3DHeigth(1), bUnderlLine, bFlipHoriz, bFlipVert, bTrueType, nFontNum)

			If (bUndoWasOn = False) Then
				cCyrazo1.ContinueUndo = False
				cCyrazo1.UndoRecorderOn = False
			End If

		End If

	End Function

End Class

Partial Friend Class cCyrazoNav

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   FUNCTION NAME:  DragRgn()
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public Function DragRgn(ByVal DragPoint As Short, ByRef DragX As Integer, ByRef DragY As Integer, ByRef fNewMousePos As Boolean) As Boolean

		' DragPoint selects the handle being dragged. DragX and DragY are scaled offsets from the
		' mouse-down point. Returns False with nothing changed or redrawn when there is no mark
		' region or the handle is unknown.
		Dim dx, dy As Single
		Dim rgw, rgh As Single
		Dim xn, yn As Single
		Dim lNewMouseX, lNewMouseY As Integer
		Dim fBumpedBorder1, fInMinRegion, fInMaxRegion As Boolean
		Dim xMid, yMid As Single

		' The out flag is cleared first, so callers never see a stale True when the function
		' returns early.
		fNewMousePos = False
		If prgGlobals.oMarkRegion(avIndex) Is Nothing Then
			Exit Function
		End If
		'=== GET CURRENT REGION WIDTH AND HEIGHT
		rgw = prgGlobals.oDim(avIndex).xMaxSel - prgGlobals.oDim(avIndex).xMinSel
		' Width and height are read before anything changes, because the whole-region move later
		' rebuilds the min corner from them.
		rgh = prgGlobals.oDim(avIndex).yMaxSel - prgGlobals.oDim(avIndex).yMinSel

		'=== CONVERT THE DRAGX & DRAGY INTO REAL DISTANCES
		'    REMEMBER: DRAGX & DRAGY ARE SCALED COORDINATES
		'              AND ARE THE DISTANCES FROM THE CURRENT
		'              MOUSE POSITION TO THE MOUSEDOWN POSITION.
		dx = prgGlobals.oModSxd(avIndex).DrawUnitsX(DragX)
		' Scaled mouse offsets are converted to drawing units before being added to the selection
		' coordinates.
		dy = prgGlobals.oModSxd(avIndex).DrawUnitsY(DragY)

		'=== IF ORGIN IS AT TOP LEFT, RECALULATE DRAG POINT
		'    SO CORNERS AND SIDES ARE CORRECTLY ASSIGNED TO
		'    NEW POSITIONS.
		If prgGlobals.oProp(avIndex).OriginTopLeft Then
			' With the origin at top left, the top and bottom handles swap, and left and right
			' stay the same. The midpoint and the left and right middle handles are never
			' remapped.
			If DragPoint = eSelect.BottomMiddle Then
				DragPoint = eSelect.TopMiddle
			ElseIf DragPoint = eSelect.TopMiddle Then
				DragPoint = eSelect.BottomMiddle
			ElseIf DragPoint = eSelect.TopRight Then
				DragPoint = eSelect.BottomRight
			ElseIf DragPoint = eSelect.BottomRight Then
				DragPoint = eSelect.TopRight
			ElseIf DragPoint = eSelect.BottomLeft Then
				DragPoint = eSelect.TopLeft
			ElseIf DragPoint = eSelect.TopLeft Then
				DragPoint = eSelect.BottomLeft
			End If
		End If

		'=== CHECK TO FIND OUT WHICH CORNER WAS SELECTED,
		Select Case DragPoint
			Case (eSelect.Midpoint) '=== MOVE THE WHOLE REGION
				'=== CALC THE NEXT MOUSE POS THEN CONVERT TO SINGLE SCALED UNIT
				xn = prgGlobals.oDim(avIndex).xMinSel + dx
				yn = prgGlobals.oDim(avIndex).yMinSel + dy

				'=== CHECK IF THE MINSEL PT IS BEYOND ANY OF THE BORDER CONSTRAINTS
				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					fInMinRegion = LibMath.SngInRange(xn, yn, (prgGlobals.oDim(avIndex).xMinSelB), (prgGlobals.oDim(avIndex).yMinSelB), (prgGlobals.oDim(avIndex).xMaxSelB), (prgGlobals.oDim(avIndex).yMaxSelB))

					'=== IF THE MINSEL PT WAS BEYOND A BORDER THEN ADJUST THE MOVEMENT.
					If fInMinRegion Then
						' dx and dy are recomputed from xn and yn so that the max corner below
						' moves by the same amount as the min corner.
						dx = xn - prgGlobals.oDim(avIndex).xMinSel
						dy = yn - prgGlobals.oDim(avIndex).yMinSel
					End If
				End If
				'=== UPDATE THE MINSEL COORDINATES
				prgGlobals.oDim(avIndex).xMinSel = xn
				prgGlobals.oDim(avIndex).yMinSel = yn

				'=== CALC THE NEXT MOUSE POS THEN CONVERT TO SINGLE SCALED UNIT
				'    THEN CHECK IF THE MAXSEL PT IS BEYOND ANY OF THE BORDER CONSTRAINTS
				xn = prgGlobals.oDim(avIndex).xMaxSel + dx
				yn = prgGlobals.oDim(avIndex).yMaxSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					fInMaxRegion = LibMath.SngInRange(xn, yn, (prgGlobals.oDim(avIndex).xMinSelB), (prgGlobals.oDim(avIndex).yMinSelB), (prgGlobals.oDim(avIndex).xMaxSelB), (prgGlobals.oDim(avIndex).yMaxSelB))

					If fInMaxRegion Then
						'=== THE MAXSEL PT IS BEYOND ONE OF THE BORDER LIMITS,
						'    SO KEEP THE REGION SIZE FROM THE MAXSEL PT.
						prgGlobals.oDim(avIndex).xMinSel = xn - rgw
						prgGlobals.oDim(avIndex).yMinSel = yn - rgh
					End If
				End If
				'=== UPDATE THE MAXSEL COORDINATES
				prgGlobals.oDim(avIndex).xMaxSel = xn
				prgGlobals.oDim(avIndex).yMaxSel = yn

				'=== CHECK IF MINSEL OR MAXSEL WAS BEYOND A BORDER
				'    LIMIT.  IF SO, THEN SET THE NEW MOUSE CURSOR POSITION.
				If prgGlobals.oDim(avIndex).RegionHasBorders And (fInMinRegion Or fInMaxRegion) Then
					' The cursor goes to the centre point between the new min and max corners, so
					' it stays on the region being moved.
					prgGlobals.oMath(avIndex).LineCenter((prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMinSel), (prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMaxSel), xMid, yMid)
					SingleToLong(xMid, yMid, lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.BottomLeft) '=== BOTTOM LEFT CORNER
				xn = prgGlobals.oDim(avIndex).xMinSel + dx
				yn = prgGlobals.oDim(avIndex).yMaxSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					fInMinRegion = LibMath.SngInRange(xn, yn, (prgGlobals.oDim(avIndex).xMinSelB), (prgGlobals.oDim(avIndex).yMinSelB), (prgGlobals.oDim(avIndex).xMaxSelB), (prgGlobals.oDim(avIndex).yMaxSelB))
				End If
				prgGlobals.oDim(avIndex).xMinSel = xn
				prgGlobals.oDim(avIndex).yMaxSel = yn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fInMinRegion) Then
					' For a corner drag, the cursor is put back on the dragged corner itself.
					SingleToLong((prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMaxSel), lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.MiddleLeft) '=== CENTER LEFT
				xn = prgGlobals.oDim(avIndex).xMinSel + dx

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					' Side drags clamp the single moved coordinate to the border range. For
					' example, with xMinSelB = 0, a computed xn of -4 becomes 0, and the cursor is
					' then moved back.
					If xn < prgGlobals.oDim(avIndex).xMinSelB Then
						xn = prgGlobals.oDim(avIndex).xMinSelB
						fBumpedBorder1 = True
					End If
					If xn > prgGlobals.oDim(avIndex).xMaxSelB Then
						xn = prgGlobals.oDim(avIndex).xMaxSelB
						fBumpedBorder1 = True
					End If
				End If
				prgGlobals.oDim(avIndex).xMinSel = xn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fBumpedBorder1) Then
					' For a side drag, the cursor goes to the centre of the moved edge.
					prgGlobals.oMath(avIndex).LineCenter((prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMinSel), (prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMaxSel), xMid, yMid)
					SingleToLong(xMid, yMid, lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.TopLeft) '=== TOP LEFT CORNER
				xn = prgGlobals.oDim(avIndex).xMinSel + dx
				yn = prgGlobals.oDim(avIndex).yMinSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					fInMinRegion = LibMath.SngInRange(xn, yn, (prgGlobals.oDim(avIndex).xMinSelB), (prgGlobals.oDim(avIndex).yMinSelB), (prgGlobals.oDim(avIndex).xMaxSelB), (prgGlobals.oDim(avIndex).yMaxSelB))
				End If
				prgGlobals.oDim(avIndex).xMinSel = xn
				prgGlobals.oDim(avIndex).yMinSel = yn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fInMinRegion) Then
					SingleToLong((prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMinSel), lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.TopRight) '=== TOP RIGHT
				xn = prgGlobals.oDim(avIndex).xMaxSel + dx
				yn = prgGlobals.oDim(avIndex).yMinSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					fInMaxRegion = LibMath.SngInRange(xn, yn, (prgGlobals.oDim(avIndex).xMinSelB), (prgGlobals.oDim(avIndex).yMinSelB), (prgGlobals.oDim(avIndex).xMaxSelB), (prgGlobals.oDim(avIndex).yMaxSelB))
				End If
				prgGlobals.oDim(avIndex).xMaxSel = xn
				prgGlobals.oDim(avIndex).yMinSel = yn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fInMaxRegion) Then
					SingleToLong((prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMinSel), lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.MiddleRight) '=== CENTER RIGHT
				xn = prgGlobals.oDim(avIndex).xMaxSel + dx

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					If xn < prgGlobals.oDim(avIndex).xMinSelB Then
						xn = prgGlobals.oDim(avIndex).xMinSelB
						fBumpedBorder1 = True
					End If
					If xn > prgGlobals.oDim(avIndex).xMaxSelB Then
						xn = prgGlobals.oDim(avIndex).xMaxSelB
						fBumpedBorder1 = True
					End If
				End If
				prgGlobals.oDim(avIndex).xMaxSel = xn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fBumpedBorder1) Then
					prgGlobals.oMath(avIndex).LineCenter((prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMaxSel), (prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMinSel), xMid, yMid)
					SingleToLong(xMid, yMid, lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.BottomRight) '=== BOTTOM RIGHT CORNER
				xn = prgGlobals.oDim(avIndex).xMaxSel + dx
				yn = prgGlobals.oDim(avIndex).yMaxSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					fInMaxRegion = LibMath.SngInRange(xn, yn, (prgGlobals.oDim(avIndex).xMinSelB), (prgGlobals.oDim(avIndex).yMinSelB), (prgGlobals.oDim(avIndex).xMaxSelB), (prgGlobals.oDim(avIndex).yMaxSelB))
				End If
				prgGlobals.oDim(avIndex).xMaxSel = xn
				prgGlobals.oDim(avIndex).yMaxSel = yn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fInMaxRegion) Then
					SingleToLong((prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMaxSel), lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.BottomMiddle) '=== CENTER BOTTOM
				yn = prgGlobals.oDim(avIndex).yMaxSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					If yn < prgGlobals.oDim(avIndex).yMinSelB Then
						yn = prgGlobals.oDim(avIndex).yMinSelB
						fBumpedBorder1 = True
					End If
					If yn > prgGlobals.oDim(avIndex).yMaxSelB Then
						yn = prgGlobals.oDim(avIndex).yMaxSelB
						fBumpedBorder1 = True
					End If
				End If
				prgGlobals.oDim(avIndex).yMaxSel = yn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fBumpedBorder1) Then
					prgGlobals.oMath(avIndex).LineCenter((prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMaxSel), (prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMaxSel), xMid, yMid)
					SingleToLong(xMid, yMid, lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case (eSelect.TopMiddle) '==== CENTER TOP
				yn = prgGlobals.oDim(avIndex).yMinSel + dy

				If prgGlobals.oDim(avIndex).RegionHasBorders Then
					If yn < prgGlobals.oDim(avIndex).yMinSelB Then
						yn = prgGlobals.oDim(avIndex).yMinSelB
						fBumpedBorder1 = True
					End If
					If yn > prgGlobals.oDim(avIndex).yMaxSelB Then
						yn = prgGlobals.oDim(avIndex).yMaxSelB
						fBumpedBorder1 = True
					End If
				End If
				prgGlobals.oDim(avIndex).yMinSel = yn

				If prgGlobals.oDim(avIndex).RegionHasBorders And (fBumpedBorder1) Then
					prgGlobals.oMath(avIndex).LineCenter((prgGlobals.oDim(avIndex).xMinSel), (prgGlobals.oDim(avIndex).yMinSel), (prgGlobals.oDim(avIndex).xMaxSel), (prgGlobals.oDim(avIndex).yMinSel), xMid, yMid)
					SingleToLong(xMid, yMid, lNewMouseX, lNewMouseY)
					fNewMousePos = True
				End If

			Case Else
				' An unrecognised handle returns False without a redraw.
				Exit Function
		End Select

		'=== IF THE ABOVE DRAG MOVEMENTS SPECIFIED A NEW MOUSE CURSOR POSITION
		'    BECAUSE THEY WERE INSIDE A BOUNDING POINT, WE WILL STOP THE THREAD
		'    WHILE WE PUT THE CURSOR BACK INTO THE BOX.
		If fNewMousePos = True Then
			'=== THIS IS NOT YET REFERENCED IN THE MOUSEMOVE EVENT OF THE IMAGE616
			'    SO IT IS A PRECAUTIONARY MEASURE.
			prgGlobals.oDim(avIndex).PauseMouseMove = True 'Or else the mousemove thread won't execute

			'=== PUT MOUSE CURSOR BACK INSIDE THE BOX
			prgGlobals.oMouse(avIndex).Parent = hwnd
			' lNewMouseX and lNewMouseY are only set in the branches that also set fNewMousePos.
			prgGlobals.oMouse(avIndex).mouseput(lNewMouseX, lNewMouseY)

			'=== THIS IS NOT YET REFERENCED IN THE MOUSEMOVE EVENT OF THE IMAGE616
			'    SO IT IS A PRECAUTIONARY MEASURE.
			prgGlobals.oDim(avIndex).PauseMouseMove = False
		End If
		'=== DRAW THE NEW BOX IMAGE816 SELECT REGION PARAMETERS
		RefreshSelectRegion(False)

		' True is returned for every handled drag, whether or not a border was hit. Callers check
		' fNewMousePos to learn whether the cursor moved.
		Return True

	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   SUB NAME:  FileSaveAs()
	'      DESCRIPTION:  Saves/Replaces an existing file or saves to a
	'                     different name.
	'
	'      INPUTS:  sDir = path in which to save the file
	'               sNewFile = file name to save, excluding extension
	'''''''''''''''''''''''''
	Public Function FileSaveAs(ByVal sDir As String, ByVal sNewFile As String) As Boolean

		Dim sNewPathSpec As String

		' Trailing spaces are removed so that a padded name or path does not count as non-blank.
		sDir = RTrim(sDir)

		'=== MAKE SURE THE NEW FILE DOES NOT HAVE AN EXTENSION
		sNewFile = RTrim(prgSxd4.TrimCyrazoExt(RTrim(sNewFile)))

		'=== SAVE FUNCTIONS CANNOT SAVE TO A BLANK FILE NAME.
		If Len(sNewFile) = 0 Then
			' A blank name returns False before any state is changed.
			Exit Function
		End If

		'=== SAVE FUNCTIONS CANNOT SAVE TO AN INVALID DIRECTORY.
		If LibFileIO.isDirectory(sDir) = False And Len(sDir) <> 0 Then
			' An empty directory is let through. Only a non-empty path that is not a directory is
			' refused.
			Exit Function
		End If

		' The save-as directory and name are stored before the Save_As command is set below.
		prgGlobals.oDirect(avIndex).Set_SaveAsFile(sDir, sNewFile)

		'=== SET NEW PATHSPEC
		sNewPathSpec = LibFileIO.NormalizePath(sDir) & sNewFile & ".AVX"

		'=== KEEP A COPY OF AN EXISTING FILE SO IT CAN BE PUT BACK IF THE SAVE FAILS
		Dim sBackup As String = ""
		If LibFileIO.IsFile(sNewPathSpec) Then
			sBackup = System.IO.Path.GetTempFileName()
			System.IO.File.Copy(sNewPathSpec, sBackup, True)
		End If

		'=== DELETE FILE IF IT EXISTS SO IT DOESN'T WIND UP WITH 2 AVX EXTENSIONS
		LibFileIO.DeleteFile(sNewPathSpec)

		'=== SAVE DIRECTLY TO CURRENT FOLDER WITH NEW AVX FILENAME
		Command = CyrazoCommand.Save_As_c
		' The stored save-as name is erased whether or not the file was written.
		prgGlobals.oDirect(avIndex).Erase_SaveAsFile()
		' The file written, which the drawing takes as its name without being loaded again when the
		' host names it so next (filename).
		If LibFileIO.IsFile(sNewPathSpec) Then m_SavedAs = prgSxd4.TrimCyrazoExt(sNewPathSpec)

		' The old file is deleted first, so success is judged only by a file written by this save.
		' A file left over from an earlier save cannot make this return True.
		Dim fSaved As Boolean = LibFileIO.IsFile(sNewPathSpec)

		'=== PUT THE PREVIOUS FILE BACK IF NO NEW FILE WAS WRITTEN
		If Len(sBackup) <> 0 Then
			If Not fSaved Then
				System.IO.File.Copy(sBackup, sNewPathSpec, True)
			End If
			System.IO.File.Delete(sBackup)
		End If

		Return fSaved

	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   SUB NAME:  GetSelectedPoints()
	'      DESCRIPTION:  Gets the points from the markregion() grid
	'                    dynamic array.
	'      PARAMETERS:  Array storage for X, Y and ABE points of a contour line
	'                   or layer line.
	'      RETURNS:  Number of points that were returned.
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public Function GetSelectedPoints(ByRef X() As Single, ByRef Y() As Single, ByRef z() As Single) As Integer
		' Returns the point count that GetVertexSelectPoints gives. The arrays are passed ByRef so
		' they can be filled.
		Return prgGlobals.oModSxd(avIndex).GetVertexSelectPoints(X, Y, z)
	End Function

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   SUB NAME:  SetSelectedPoints()
	'      DESCRIPTION:  Sets the points to the markregion() grid
	'                    dynamic array.
	'      PARAMETERS:  Array values of X, Y and ABE points of a contour line
	'                   to save.
	'      RETURNS:  TRUE if only 1 line was saved.
	'''''''''''''''''''''''''
	Public Function SetSelectedPoints(ByRef X() As Single, ByRef Y() As Single, ByRef z() As Single) As Boolean
		' Returns whatever SetVertexSelectPoints returns.
		Return prgGlobals.oModSxd(avIndex).SetVertexSelectPoints(X, Y, z)
	End Function

End Class

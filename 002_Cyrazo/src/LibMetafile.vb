Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Module LibMetafile
	Const META_ANIMATEPALETTE As Short = &H436S
	Const META_ARC As Short = &H817S
	Const META_BITBLT As Short = &H922S
	Const META_CREATEBRUSHINDIRECT As Short = &H2FCS
	Const META_CREATEFONTINDIRECT As Short = &H2FBS
	Const META_CREATEPALETTE As Short = &HF7S
	Const META_CREATEPATTERNBRUSH As Short = &H1F9S
	Const META_CREATEPENINDIRECT As Short = &H2FAS
	Const META_CREATEREGION As Short = &H6FFS
	Const META_CHORD As Short = &H830S
	Const META_DELETEOBJECT As Short = &H1F0S
	Const META_DIBBITBLT As Short = &H940S
	Const META_DIBCREATEPATTERNBRUSH As Short = &H142S
	Const META_DIBSTRETCHBLT As Short = &HB41S
	Const META_ELLIPSE As Short = &H418S
	Const META_ESCAPE As Short = &H626S
	Const META_EXCLUDECLIPRECT As Short = &H415S
	Const META_EXTFLOODFILL As Short = &H548S
	Const META_EXTTEXTOUT As Short = &HA32S
	Const META_FILLREGION As Short = &H228S
	Const META_FLOODFILL As Short = &H419S
	Const META_FRAMEREGION As Short = &H429S
	Const META_INTERSECTCLIPRECT As Short = &H416S
	Const META_INVERTREGION As Short = &H12AS
	Const META_LINETO As Short = &H213S
	Const META_MOVETO As Short = &H214S
	Const META_OFFSETCLIPRGN As Short = &H220S
	Const META_OFFSETVIEWPORTORG As Short = &H211S
	Const META_OFFSETWINDOWORG As Short = &H20FS
	Const META_PAINTREGION As Short = &H12BS
	Const META_PATBLT As Short = &H61DS
	Const META_PIE As Short = &H81AS
	Const META_POLYGON As Short = &H324S
	Const META_POLYLINE As Short = &H325S
	Const META_POLYPOLYGON As Short = &H538S
	Const META_REALIZEPALETTE As Short = &H35S
	Const META_RECTANGLE As Short = &H41BS
	Const META_RESIZEPALETTE As Short = &H139S
	Const META_RESTOREDC As Short = &H127S
	Const META_ROUNDRECT As Short = &H61CS
	Const META_SAVEDC As Short = &H1ES
	Const META_SCALEVIEWPORTEXT As Short = &H412S
	Const META_SCALEWINDOWEXT As Short = &H410S
	Const META_SELECTCLIPREGION As Short = &H12CS
	Const META_SELECTOBJECT As Short = &H12DS
	Const META_SELECTPALETTE As Short = &H234S
	Const META_SETBKCOLOR As Short = &H201S
	Const META_SETBKMODE As Short = &H102S
	Const META_SETDIBTODEV As Short = &HD33S
	Const META_SETMAPMODE As Short = &H103S
	Const META_SETMAPPERFLAGS As Short = &H231S
	Const META_SETPALENTRIES As Short = &H37S
	Const META_SETPIXEL As Short = &H41FS
	Const META_SETPOLYFILLMODE As Short = &H106S
	Const META_SETRELABS As Short = &H105S
	Const META_SETROP2 As Short = &H104S
	Const META_SETSTRETCHBLTMODE As Short = &H107S
	Const META_SETTEXTALIGN As Short = &H12ES
	Const META_SETTEXTCOLOR As Short = &H209S
	Const META_SETTEXTCHAREXTRA As Short = &H108S
	Const META_SETTEXTJUSTIFICATION As Short = &H20AS
	Const META_SETVIEWPORTEXT As Short = &H20ES
	Const META_SETVIEWPORTORG As Short = &H20DS
	Const META_SETWINDOWEXT As Short = &H20CS
	Const META_SETWINDOWORG As Short = &H20BS
	Const META_STRETCHBLT As Short = &HB23S
	Const META_STRETCHDIB As Short = &HF43S
	Const META_TEXTOUT As Short = &H521S
	Const LF_FACESIZE As Short = 32

	Dim Angle As Single

	Private Declare Function GlobalFree Lib "kernel32" (ByVal hMem As Integer) As Integer

	Private Structure POINT
		Dim x As Short
		Dim y As Short
	End Structure

	Private Structure cRGB
		Dim R As Byte
		Dim G As Byte
		Dim b As Byte
	End Structure

	Private Structure PCXHeader
		Dim ID As Short
		<VBFixedString(6), MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> Dim p1() As Char
		Dim Width As Short
		Dim Height As Short
		<VBFixedString(4), MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)> Dim p2() As Char
		<VBFixedArray(15)> Dim RGBColor() As cRGB
		Public Sub Initialize()
			ReDim RGBColor(15)
		End Sub
	End Structure

	Public Structure HANDLETABLE
		<VBFixedArray(1)> Dim objectHandle() As Integer
		Public Sub Initialize()
			ReDim objectHandle(1)
		End Sub
	End Structure

	Private Structure PCXInfo
		Dim ID As Short
		Dim BCode As Byte
		Dim NumBytes As Integer
		Dim Counter As Integer
		Dim PCXFile As Integer
		Dim x As Integer
		Dim y As Integer
		Dim theSize As Short
	End Structure

	Private Sub SetMetaFileRotationAngle(ByVal dAngle As Single)
		' Angle is module-wide and EnumMetaRecord reads it for every record, so it must be set
		' before the enumeration starts.
		Angle = dAngle
	End Sub

	Public Function ExplodeWMF( _
	   ByRef sWMFFile As String, _
	   Optional ByRef sScale As Single = 1, _
	   Optional ByRef sAngle As Single = 0 _
	   ) As Boolean

	End Function

	Public Function RotateWMF(ByRef hSourceMeta As Integer) As Integer


	End Function

	Private Function RotPnt(ByRef p As POINT, Angle As Double) As POINT

		Dim Rad As Double

		' Degrees are turned into radians, then the point is rotated about the origin. (10,0)
		' turned by 90 gives (0,10) once the results are rounded into the Short fields.
		Rad = Angle * Math.PI / 180
		RotPnt.x = p.x * Math.Cos(Rad) + p.y * -Math.Sin(Rad)
		RotPnt.y = p.x * Math.Sin(Rad) + p.y * Math.Cos(Rad)

	End Function

	' Rotate Metafile section

	Public Function EnumMetaRecord( _
	   ByVal dc As Integer, _
	   ByRef lphTable As HANDLETABLE, _
	   ByRef lpMFR As METARECORD, _
	   ByVal nObj As Short, _
	   ByVal lPARAM As Integer) As Short

		Dim Result As Short
		Dim SA As Integer
		Dim Num As Short
		Dim i As Short
		Dim nPoints As Short
		Dim P() As POINT
		Dim Ptr As Integer
		Dim hx, hy As Short
		Dim bytes() As Byte
		Dim RecBytes As Long
		Dim Total As Long

		ReDim P(3)

		' Only an lPARAM of 1 rotates records. Any other value passes each record through
		' unchanged.
		Select Case lPARAM
			Case 1
				' Record size in bytes (rdSize counts words)
				Ptr = VarPtr(lpMFR)
				CopyMemory(VarPtr(SA), Ptr, 4)
				' rdSize in the first four bytes counts 16-bit words, so a record with rdSize 7
				' spans 14 bytes. Every case below checks its reads against this length before it
				' touches memory.
				RecBytes = CLng(SA) * 2

				Select Case lpMFR.rdFunction
					Case META_LINETO, META_MOVETO

						P(0).x = lpMFR.rdParm(0)
						P(0).y = lpMFR.rdParm(1)
						P(0) = RotPnt(P(0), Angle)
						lpMFR.rdParm(0) = P(0).x
						lpMFR.rdParm(1) = P(0).y

					Case META_CREATEFONTINDIRECT

						Ptr = VarPtr(lpMFR)
						If RecBytes >= 14 Then
							CopyMemory(VarPtr(Num), Ptr + 10, 2)
							' Escapement is in tenths of a degree, so Angle is scaled by 10. A
							' single subtraction wraps it: 3500 plus 45 degrees gives 3950, which
							' is stored as 350. Values below zero are not wrapped.
							SA = Num + (Angle * 10)
							If SA >= 3600 Then SA = SA - 3600
							CopyMemory(Ptr + 10, VarPtr(SA), 2)
						End If

					Case META_TEXTOUT

						Ptr = VarPtr(lpMFR)
						Num = lpMFR.rdParm(0)
						' The start point follows the string padded to an even length. With Num = 5
						' the record must hold at least 18 bytes, and a zero or negative count skips
						' the record.
						If Num > 0 AndAlso 12 + ((CLng(Num) + 1) \ 2) * 2 <= RecBytes Then
							Dim Ofs As Integer = 8 + ((CInt(Num) + 1) \ 2) * 2
							ReDim bytes(Num - 1)
							CopyMemory(VarPtr(bytes, 0), Ptr + 8, CInt(Num))
							StrConv(bytes, Vb6StrConv.vbUnicode)

							' Get start point
							CopyMemory(VarPtr(P(0).x), Ptr + Ofs, 2)
							CopyMemory(VarPtr(P(0).y), Ptr + Ofs + 2, 2)
							P(0) = RotPnt(P(0), Angle)
							CopyMemory(Ptr + Ofs, VarPtr(P(0).x), 2)
							CopyMemory(Ptr + Ofs + 2, VarPtr(P(0).y), 2)
						End If

					Case META_SETPIXEL

						Ptr = VarPtr(lpMFR)
						' Fourteen bytes cover the colour at offset 6 and the two coordinate words
						' at offsets 10 and 12. y is read before x and is written back in the same
						' order.
						If RecBytes >= 14 Then
							CopyMemory(VarPtr(P(0).y), Ptr + 10, 2)
							CopyMemory(VarPtr(P(0).x), Ptr + 12, 2)
							P(0) = RotPnt(P(0), Angle)
							CopyMemory(Ptr + 10, VarPtr(P(0).y), 2)
							CopyMemory(Ptr + 12, VarPtr(P(0).x), 2)
						End If

					Case META_POLYGON, META_POLYLINE

						Ptr = VarPtr(lpMFR)
						' Each point takes four bytes after offset 8, so a count of 3 needs 20
						' bytes. A negative count skips the loop.
						If lpMFR.rdParm(0) >= 0 AndAlso 8 + CLng(lpMFR.rdParm(0)) * 4 <= RecBytes Then
							For Result = 0 To lpMFR.rdParm(0) - 1
								CopyMemory(VarPtr(P(0).y), Ptr + 8 + (Result * 4), 2)
								CopyMemory(VarPtr(P(0).x), Ptr + 10 + (Result * 4), 2)
								P(0) = RotPnt(P(0), Angle)
								CopyMemory(Ptr + 8 + (Result * 4), VarPtr(P(0).y), 2)
								CopyMemory(Ptr + 10 + (Result * 4), VarPtr(P(0).x), 2)
							Next Result
						End If

					Case META_POLYPOLYGON

						Ptr = VarPtr(lpMFR)
						Num = lpMFR.rdParm(0)
						nPoints = 0
						' The polygon counts sit as Num words ahead of the points. With Num = 2
						' and counts 3 and 4, Total is 7 and the record must hold 8 + 4 + 28 = 40
						' bytes.
						If Num >= 0 AndAlso 8 + CLng(Num) * 2 <= RecBytes Then
							Total = 0
							For i = 0 To Num - 1
								CopyMemory(VarPtr(Result), Ptr + 8 + (i * 2), 2)
								' One negative count makes the whole record unusable. Total = -1
								' then fails the test below and nPoints stays 0.
								If Result < 0 Then
									Total = -1
									Exit For
								End If
								Total = Total + Result
							Next i
							' Total must fit nPoints, which is a Short. If any check fails,
							' nPoints is 0 and the loop below does nothing.
							If Total >= 0 AndAlso Total <= Short.MaxValue AndAlso _
							   8 + CLng(Num) * 2 + Total * 4 <= RecBytes Then
								nPoints = CShort(Total)
							End If
						End If
						For Result = 0 To nPoints - 1
							CopyMemory(VarPtr(P(0).y), Ptr + 8 + (Num * 2) + (Result * 4), 2)
							CopyMemory(VarPtr(P(0).x), Ptr + 10 + (Num * 2) + (Result * 4), 2)
							P(0) = RotPnt(P(0), Angle)
							CopyMemory(Ptr + 8 + (Num * 2) + (Result * 4), VarPtr(P(0).y), 2)
							CopyMemory(Ptr + 10 + (Num * 2) + (Result * 4), VarPtr(P(0).x), 2)
						Next Result

					Case META_ELLIPSE, META_RECTANGLE

						Ptr = VarPtr(lpMFR)
						' Exit Select leaves only this inner Select, so the function still returns
						' 1.
						If RecBytes < 14 Then Exit Select
						For Result = 0 To 1
							CopyMemory(VarPtr(P(Result).y), Ptr + 6 + (Result * 4), 2)
							CopyMemory(VarPtr(P(Result).x), Ptr + 8 + (Result * 4), 2)
						Next Result

						' Ellipses and rectangles stay axis-aligned: only the centre moves, and
						' width and height are kept. For corners (0,0) and (10,4), hx and hy
						' become -5 and -2 and the centre lands at (5,2).
						hx = Math.Abs((P(1).x - P(0).x) / 2)
						hy = Math.Abs((P(1).y - P(0).y) / 2)
						If P(1).x > P(0).x Then hx = hx * -1
						If P(1).y > P(0).y Then hy = hy * -1

						P(2).x = P(1).x + hx
						P(2).y = P(1).y + hy

						' The centre turns by -Angle, the opposite sign from the points in the
						' other cases.
						P(2) = RotPnt(P(2), -Angle)

						P(0).x = P(2).x - hx
						P(0).y = P(2).y - hy
						P(1).x = P(2).x + hx
						P(1).y = P(2).y + hy

						For Result = 0 To 1
							CopyMemory(Ptr + 6 + (Result * 4), VarPtr(P(Result).y), 2)
							CopyMemory(Ptr + 8 + (Result * 4), VarPtr(P(Result).x), 2)
						Next Result

				End Select

			Case 2

		End Select

		' A nonzero return keeps the enumeration going, so every record is visited even when its
		' case stopped on a size check.
		EnumMetaRecord = 1

	End Function

	Public Function LoadBMPFile(ByRef sBmpFile As String) As Integer

		LoadBMPFile = LoadImage( _
		   Nothing, _
		   sBmpFile, _
		   0, _
		   Nothing, _
		   Nothing, _
		   Nothing)

	End Function

	Public Function LoadTheMetafile(ByRef sFileName As String) As Integer

		Dim hFile As Integer
		Dim lngBytes As Integer
		Dim retVal As Integer
		Dim header As METAFILEHEADER
		Dim hMeta As Integer
		Dim pMeta As Integer

		hFile = lopen(sFileName, OF_READ)
		' lopen returns -1 on failure, and in that case the function returns 0.
		If hFile >= 0 Then
			'Let's read the header
			lread(hFile, header, Len(header))

			'All placeable metafiles begin with the
			'0x9AC6CDD7 key. This sometimes can be different.
			'For example, if the metafile has been
			'sitting in a buffer prior to being written
			'to disk and it's data has been moved, the
			'data will no longer start at 0.
			'The moral: Don't skip this step of looking
			'for the key. It could save you much grief.

			If header.Key <> &H9AC6CDD7 Then
				'Reset the pointer to 0
				llseek(hFile, 0, FILE_BEGIN)
			End If
			'Get the metafile size.
			Dim lOfs As Integer = llseek(hFile, 0, FILE_CURRENT)
			' If the key matched, the read left the position just past the placeable header, so
			' lOfs skips that header and only the plain metafile bits are counted. Otherwise lOfs
			' is 0 and the whole file is taken.
			lngBytes = llseek(hFile, 0, FILE_END) - lOfs

			'Allocate bufer for metafile, read
			'it and make the metafile from it
			hMeta = GlobalAlloc(GMEM_MOVEABLE, lngBytes)


			pMeta = GlobalLock(hMeta)

			' Measuring the size moved the position to the end of the file, so it goes back to
			' lOfs before reading.
			llseek(hFile, lOfs, FILE_BEGIN)
			hread(hFile, pMeta, lngBytes)

			'Get a handle to the metafile.
			retVal = SetMetaFileBitsBuffer(lngBytes, pMeta)

			'Unlock and free the memory and close the file
			GlobalUnlock(hMeta)
			GlobalFree(hMeta)
			lclose(hFile)
			'And return an HMF to the windows
			'metafile, just as you'd get out of
			'CopyMetaFile or SetMetaFileBitsEx
			LoadTheMetafile = retVal
		End If

	End Function

	Public Function SaveTheMetafile( _
	   ByRef sFileName As String, _
	   ByVal mfhnd As Integer, _
	   ByVal xExt As Integer, _
	   ByVal yExt As Integer, _
	   Optional ByRef nMapMode As Integer = MM_ANISOTROPIC _
	   ) As Boolean

		On Error GoTo errHandler

		Dim hDC As Integer
		Dim mhnd As Integer
		Dim retVal As Integer
		Dim lngBytes As Integer
		Dim bError As Boolean
		Dim MF As METAFILEHEADER
		Dim fileNum As Short
		Dim b() As Byte
		Dim Size As Win.Size


		' Not valid arguments or filename
		If 0 = mfhnd Then
			SaveTheMetafile = False
			Exit Function
		End If

		' Deletes previous temp file
		DeleteFile(sFileName)

		' The old file was deleted above because Binary mode does not truncate. A shorter new file
		' would otherwise keep stale bytes at its end.
		fileNum = FreeFile()
		FileOpen( _
		   fileNum, _
		   sFileName, _
		   (OpenMode.Binary), _
		   OpenAccess.Default, _
		   OpenShare.Default, _
		   -1 _
		)

		With MF
			'Key: Always 0x9AC6CDD7
			.Key = &H9AC6CDD7
			'hMF: Handle of metafile in memory. Always 0
			.hMF = 0
			'Bounding box.
			'Left & Top are 0, right = xExt and
			'Bottom = yExt
			.bbox.Left = 0
			.bbox.Top = 0
			' Extents above Short.MaxValue are clamped to it. Otherwise one unit is added to the
			' extent.
			If xExt > Short.MaxValue Then
				.bbox.Right = Short.MaxValue
			Else
				.bbox.Right = xExt + 1S
			End If
			If yExt > Short.MaxValue Then
				.bbox.Bottom = Short.MaxValue
			Else
				.bbox.Bottom = yExt + 1S
			End If
			'Inchmeta: Units per inch. Use 1440
			.inch = 1440
			' Reserved: as the name says...
			.Reserved = 0
			'Checksome: Some value that all the rest
			'of the fields XORed together yeild. It's
			'used as a check just to see that the
			'header is not corrupted.
			.checksum = &H5711S 'this will be for sure
			' The seed &H5711 equals &H9AC6 Xor &HCDD7, the two halves of the key. Left, Top, hMF
			' and Reserved are zero and drop out, so only Right, Bottom and inch are left to fold
			' in.
			.checksum = .checksum Xor .bbox.Right
			.checksum = .checksum Xor .bbox.Bottom
			.checksum = .checksum Xor .inch
			' The header is written first, and the metafile bits are appended straight after it by
			' the later FilePut.
			FilePut(fileNum, MF, -1)
		End With

		mhnd = CreateMetaFile(Nothing)
		SetMapMode(mhnd, nMapMode)
		' When either extent is zero, no window extent is recorded into the metafile.
		If xExt <> 0 And yExt <> 0 Then
			retVal = SetWindowExtEx(mhnd, xExt, yExt, Size)
		End If
		PlayMetaFile(mhnd, mfhnd)
		hDC = CloseMetaFile(mhnd)

		' The first call, with a zero size, only returns the byte count needed. The second call
		' fills the buffer and must report the same count.
		lngBytes = GetMetaFileBitsEx(hDC, 0, Nothing)
		If 0 = lngBytes Then
			bError = True
		Else
			ReDim b(lngBytes - 1)
			retVal = GetMetaFileBitsEx(hDC, lngBytes, VarPtr(b, 0))

			If lngBytes <> retVal Then
				bError = True
			Else
				FilePut(fileNum, b, -1, False, False)
			End If

		End If

		FileClose(fileNum)

		If False = bError Then
			SaveTheMetafile = IsFile(sFileName)
		Else
			DeleteFile(sFileName)
		End If

		' Only the replayed copy is deleted here; the handle passed in mfhnd stays with the
		' caller.
		DeleteMetaFile(hDC)

		Exit Function

errHandler:

		' Any runtime error only sets bError and carries on. The file is still closed and then
		' deleted, and the function returns False.
		bError = True
		Resume Next

	End Function


	Public Function SaveTheMetafile2( _
	   ByRef sFileName As String, _
	   ByVal bmp As Bitmap, _
	   ByVal avIndex As Integer, _
	   ByVal xExt As Integer, _
	   ByVal yExt As Integer, _
	   Optional ByRef nMapMode As Integer = MM_ANISOTROPIC _
	   ) As Boolean

		On Error GoTo errHandler

		Dim hDC As Integer
		Dim mhnd As Integer
		Dim retVal As Integer
		Dim lngBytes As Integer
		Dim bError As Boolean
		Dim MF As METAFILEHEADER
		Dim fileNum As Short
		Dim b() As Byte
		Dim Size As Win.Size

		Dim oImage As Object
		Dim hdlImage As Integer
		Dim hdcMemory As Integer
		Dim hbrBkgnd As Integer
		Dim hbrOld As Integer
		Dim r As Win.RECT
		Dim hdcOld As Integer


		' Deletes previous temp file
		DeleteFile(sFileName)

		fileNum = FreeFile()
		FileOpen( _
		   fileNum, _
		   sFileName, _
		   (OpenMode.Binary), _
		   OpenAccess.Default, _
		   OpenShare.Default, _
		   -1 _
		)

		With MF
			'Key: Always 0x9AC6CDD7
			.Key = &H9AC6CDD7
			'hMF: Handle of metafile in memory. Always 0
			.hMF = 0
			'Bounding box.
			'Left & Top are 0, right = xExt and
			'Bottom = yExt
			.bbox.Left = 0
			.bbox.Top = 0
			If xExt > Short.MaxValue Then
				.bbox.Right = Short.MaxValue
			Else
				.bbox.Right = xExt + 1S
			End If
			If yExt > Short.MaxValue Then
				.bbox.Bottom = Short.MaxValue
			Else
				.bbox.Bottom = yExt + 1S
			End If
			'Inchmeta: Units per inch. Use 1440
			.inch = 1440
			' Reserved: as the name says...
			.Reserved = 0
			'Checksome: Some value that all the rest
			'of the fields XORed together yeild. It's
			'used as a check just to see that the
			'header is not corrupted.
			.checksum = &H5711S 'this will be for sure
			.checksum = .checksum Xor .bbox.Right
			.checksum = .checksum Xor .bbox.Bottom
			.checksum = .checksum Xor .inch
			FilePut(fileNum, MF, -1)
		End With


		mhnd = CreateMetaFile(Nothing)
		SetMapMode(mhnd, nMapMode)
		If xExt <> 0 And yExt <> 0 Then
			retVal = SetWindowExtEx(mhnd, xExt, yExt, Size)
		End If

		' Load the bitmap 
		oImage = VB6.ImageToIPictureDisp(bmp)
		' The picture's handle is a GDI bitmap that is selected into the memory DC below. avIndex
		' must index an existing oCyrazo entry, which supplies the hDC and BackColor.
		hdlImage = oImage.Handle

		' Make a compatible device context in memory for screen device context.
		hdcMemory = CreateCompatibleDC(prgGlobals.oCyrazo(avIndex).hDC)
		' Create a brush color of bitmap
		hbrBkgnd = CreateSolidBrush(ColorTranslator.ToOle(prgGlobals.oCyrazo(avIndex).BackColor))
		' Select brush into memory device context.
		hbrOld = CType(SelectObject(CType(hdcMemory, System.IntPtr), CType(hbrBkgnd, System.IntPtr)), Integer)

		r.Top = 0
		r.Left = 0
		r.Right = xExt
		r.Bottom = yExt
		FillRect(hdcMemory, r, hbrBkgnd)

		' Restore the previous brush and delete the background brush.
		SelectObject(CType(hdcMemory, System.IntPtr), CType(hbrOld, System.IntPtr))
		' The brush is deleted only after the old brush is selected back in, since a GDI object
		' should not be deleted while it is selected.
		DeleteObject(CType(hbrBkgnd, System.IntPtr))

		' Select in a bitmap object in the memory device context
		hdcOld = CType(SelectObject(CType(hdcMemory, System.IntPtr), CType(hdlImage, System.IntPtr)), Integer)

		' Put the result into the metafile device context.
		BitBlt( _
		   mhnd, _
		   0, _
		   0, _
		   xExt, _
		   yExt, _
		   hdcMemory, _
		   0, _
		   0, _
		   SRCCOPY _
		   )

		' Unselect the bitmap object from the memory device context
		DeleteObject(SelectObject(CType(hdcMemory, System.IntPtr), CType(hdcOld, System.IntPtr)))
		' Free the memory device context
		DeleteDC(hdcMemory)


		' Everything drawn into mhnd up to here becomes the metafile. Writing the header and
		' handling errors then follow SaveTheMetafile.
		hDC = CloseMetaFile(mhnd)

		lngBytes = GetMetaFileBitsEx(hDC, 0, Nothing)
		If 0 = lngBytes Then
			bError = True
		Else
			ReDim b(lngBytes - 1)
			retVal = GetMetaFileBitsEx(hDC, lngBytes, VarPtr(b, 0))

			If lngBytes <> retVal Then
				bError = True
			Else
				FilePut(fileNum, b, -1, False, False)
			End If

		End If

		FileClose(fileNum)

		If False = bError Then
			SaveTheMetafile2 = IsFile(sFileName)
		Else
			DeleteFile(sFileName)
		End If

		DeleteMetaFile(hDC)

		Exit Function

errHandler:

		bError = True
		Resume Next

	End Function

	Public Function IsAVIFile(ByRef sFile As String) As Boolean

		Dim aviHeader(3) As Byte
		Dim hFile As Short

		If IsFile(sFile) AndAlso FileLen(sFile) >= 4 Then
			hFile = FreeFile()
			FileOpen( _
			   hFile, _
			   sFile, _
			   (OpenMode.Binary), _
			   OpenAccess.Read, _
			   OpenShare.Shared, _
			   -1 _
			)
			FileGet(hFile, aviHeader)
			FileClose(hFile)
			IsAVIFile = IsAVIHeader(aviHeader)
		End If

	End Function


	Public Function IsAVIHeader(ByRef myByte() As Byte) As Boolean

		' Only the RIFF tag is compared. The form type after it is not read, so any RIFF file
		' passes.
		If UboundByteX(myByte) >= 3 AndAlso Chr(myByte(0)) & Chr(myByte(1)) & Chr(myByte(2)) & Chr(myByte(3)) = "RIFF" Then
			IsAVIHeader = True
		End If

	End Function


	Public Function IsPNGFile(ByRef sFileName As String) As Boolean

		If IsFile(sFileName) Then

			Dim nMagic(2) As Byte
			Dim nFile As Short
			Dim nFileLenght As Integer

			nFile = FreeFile()

			FileOpen( _
			   nFile, _
			   sFileName, _
			   (OpenMode.Binary), _
			   OpenAccess.Read, _
			   OpenShare.Shared, _
			   -1 _
			)


			nFileLenght = LOF(nFile)

			' Only the first three bytes are compared, and files of three bytes or fewer return
			' False.
			If nFileLenght > 3 Then
				FileGet(nFile, nMagic)

				If (nMagic(0) = &H89 And nMagic(1) = &H50 _
				   And nMagic(2) = &H4E) Then
					IsPNGFile = True
				End If
			End If

			FileClose(nFile)

		End If

	End Function

	Public Function IsWMFFile(ByRef sFile As String) As Boolean

		Dim Header As METAFILEHEADER
		Dim hFile As Short

		If IsFile(sFile) AndAlso FileLen(sFile) >= Len(Header) Then
			hFile = FreeFile()
			FileOpen( _
			   hFile, _
			   sFile, _
			   (OpenMode.Binary), _
			   OpenAccess.Read, _
			   OpenShare.Shared, _
			   -1 _
			)
			FileGet(hFile, Header)
			FileClose(hFile)

			' -1698247209 is &H9AC6CDD7 read as a signed 32-bit value, the same key
			' SaveTheMetafile writes. Metafiles without the placeable header return False.
			If Header.Key = -1698247209 Then
				IsWMFFile = True
			End If

		End If

	End Function

	Public Function MetafileCopy( _
	   ByRef mfhnd As Integer, _
	   ByRef xExt As Integer, _
	   ByRef yExt As Integer, _
	   Optional ByRef nMapMode As Integer = MM_ANISOTROPIC, _
	   Optional ByRef hwnd As Integer = Nothing _
	   ) As Boolean

		On Error GoTo errHandler
		Dim retVal As Integer
		Dim mhnd As Integer
		Dim hdata() As Integer
		Dim size As Win.Size
		Dim e As Boolean
		Dim hDC As Integer
		Dim hMem As Integer
		Dim pMem As Integer


		If 0 = mfhnd Then Exit Function

		' Step 1 - Creating the metafile
		mhnd = CreateMetaFile(Nothing)

		' Step 2 - Setting the map mode
		SetMapMode(mhnd, nMapMode)

		' Step 3 - Setting the window
		SetWindowExtEx(mhnd, xExt, yExt, size)

		' Step 4 - Playing with the metafile
		PlayMetaFile(mhnd, mfhnd)

		' Step 5 - Closing the handle
		' Notice that closing the metafile
		' handle returns a handle we can
		' paste into the clipboard as a valid
		' metafile
		hDC = CloseMetaFile(mhnd)

		'Step 6 - Set up the shared, global,
		'memory block:
		ReDim hdata(3)
		' The four values follow the METAFILEPICT order: mapping mode, x extent, y extent,
		' metafile handle.
		hdata(0) = nMapMode
		hdata(1) = xExt
		hdata(2) = yExt
		hdata(3) = hDC

		'Let's use the clipboard, then:
		OpenClipboard(hwnd)

		'Clear the current contents of the clipboard
		EmptyClipboard()

		hMem = GlobalAlloc(GMEM_MOVEABLE, 16)
		pMem = GlobalLock(hMem)
		CopyMemory(pMem, VarPtr(hdata(0)), 16)
		GlobalUnlock(hMem)

		SetClipboardData( _
		   CF_METAFILEPICT, _
		   CType(hMem, System.IntPtr) _
		   )


		'Close the clipboard
		CloseClipboard()

		If Not e Then MetafileCopy = True

		Exit Function

errHandler:
		' Errors only set e. The remaining clipboard calls still run, and the function returns
		' False.
		e = True
		Resume Next

	End Function

	Public Function SavePictureToWMF( _
	   ByRef sFileName As String, _
	   ByRef hSrcDC As Integer, _
	   ByVal x As Integer, ByVal y As Integer, _
	   ByVal nWidth As Integer, _
	   ByVal nHeight As Integer, _
	   ByVal XSrc As Integer, _
	   ByVal YSrc As Integer, _
	   ByVal nSrcWidth As Integer, _
	   ByVal nSrcHeight As Integer, _
	   Optional ByRef nMapMode As Integer = MM_ANISOTROPIC, _
	   Optional ByVal dwRop As Integer = SRCCOPY _
	   ) As Boolean
		' Copy a portion of the source device context into the destination metafile context

		Dim hMetaDC As Integer
		Dim hMeta As Integer

		' Errors are ignored here; the result comes only from SaveTheMetafile.
		On Error Resume Next

		hMetaDC = CreateMetaFile(Nothing)
		SetStretchBltMode(hMetaDC, COLORONCOLOR)
		StretchBlt(hMetaDC, x, y, nWidth, nHeight, hSrcDC, XSrc, YSrc, nSrcWidth, nSrcHeight, dwRop)
		' The StretchBlt is recorded into an in-memory metafile. SaveTheMetafile then replays it
		' into the file behind a placeable header, using nWidth and nHeight as extents, and the
		' temporary handle is deleted afterwards.
		hMeta = CloseMetaFile(hMetaDC)

		SavePictureToWMF = SaveTheMetafile(sFileName, hMeta, nWidth, nHeight, nMapMode)
		DeleteMetaFile(hMeta)

	End Function

	Public Function SavePictureToWMF2( _
	   ByRef sSourceFile As String, _
	   ByRef sFileName As String, _
	   ByRef bmp As Bitmap, _
	   ByVal x As Integer, ByVal y As Integer, _
	   ByVal nWidth As Integer, _
	   ByVal nHeight As Integer, _
	   ByVal XSrc As Integer, _
	   ByVal YSrc As Integer, _
	   ByVal nSrcWidth As Integer, _
	   ByVal nSrcHeight As Integer, _
	   ByVal avIndex As Integer, _
	   Optional ByRef nMapMode As Integer = MM_ANISOTROPIC, _
	   Optional ByVal dwRop As Integer = SRCCOPY _
	   ) As Boolean
		' Copy a portion of the source device context into the destination metafile context

		On Error GoTo L0

		Dim bConverted As Boolean

		SaveTheMetafile2(sFileName, bmp, avIndex, nWidth, nHeight, nMapMode)

		' The return value of SaveTheMetafile2 is not used. Success is judged by whether the file
		' now exists, and if it does not, the source image is written as an EMF under the same
		' name.
		bConverted = IsFile(sFileName)
		If Not bConverted Then
			bConverted = SaveToEMF(sSourceFile, sFileName)
		End If

		SavePictureToWMF2 = bConverted

L0:

	End Function

	Private Function SaveToEMF(ByVal sBmpFile As String, ByVal sEMFFile As String) As Boolean

		' Get the bitmap image
		Dim myImage As Image
		Dim hdcRef As IntPtr
		Dim rc As RectangleF
		Dim mt As Imaging.Metafile
		Dim x As Rectangle
		If IsFile(sBmpFile) Then
			DeleteFile(sEMFFile)
			myImage = Image.FromFile(sBmpFile)
			' create graphics object to get hDC 
			Dim helperBmp As New Bitmap(myImage.Width, myImage.Height)
			Dim gr As Graphics = Graphics.FromImage(helperBmp)
			' get hdc 
			hdcRef = gr.GetHdc()
			rc = New RectangleF(0, 0, myImage.Width, myImage.Height)
			' create metafile, pass hdc 
			mt = New Imaging.Metafile(sEMFFile, hdcRef, rc, Imaging.MetafileFrameUnit.Pixel, Imaging.EmfType.EmfOnly)
			' release hdc used for dummy Graphics object 
			gr.ReleaseHdc(hdcRef)
			' create graphics object to draw to the metafile 
			Dim gm As Graphics = Graphics.FromImage(mt)
			gm.PageUnit = GraphicsUnit.Pixel
			' draw to the metafile 
			x.X = 0
			x.Y = 0
			x.Width = myImage.Width
			x.Height = myImage.Height
			gm.DrawImage(myImage, x)
			' destroy graphics objects 
			gm.Dispose()
			mt.Dispose()
			gr.Dispose()
			helperBmp.Dispose()
			myImage.Dispose()
			SaveToEMF = IsFile(sEMFFile)

		End If

	End Function

	Public Function IshDCMetafile(ByRef myHdc As Integer) As Boolean

		' 2 = TECHNOLOGY, 5 = DT_METAFILE
		If 5 = GetDeviceCaps(myHdc, 2) Then
			IshDCMetafile = True
		End If

	End Function

	Public Function PlayInPictureDC( _
	   ByRef dc As Integer, _
	   ByRef xMin As Integer, _
	   ByRef yMin As Integer, _
	   ByRef xMax As Integer, _
	   ByRef yMax As Integer, _
	   ByRef hndMetaFile As Integer, _
	   ByRef nMapMode As Integer _
	   ) As Boolean

		Dim s As Win.Size
		Dim o As POINTAPI
		Dim dwWidth As Integer
		Dim dwHeight As Integer
		Dim retVal As Integer

		dwWidth = xMax - xMin

		dwHeight = yMax - yMin

		' SaveDC and RestoreDC wrap the mapping changes, so dc leaves with its previous map mode,
		' extents and origins.
		Dim state As Integer = SaveDC(dc)

		' Set and remember previous maps
		SetMapMode(dc, nMapMode)
		SetViewportExtEx(dc, dwWidth, dwHeight, s)
		SetViewportOrgEx(dc, 0, 0, o)
		SetWindowExtEx(dc, dwWidth, dwHeight, s)
		SetWindowOrgEx(dc, 0, 0, o)

		' Draw the metafile into the picture
		retVal = PlayMetaFile(dc, hndMetaFile)
		RestoreDC(dc, state)

		If 0 <> retVal Then
			PlayInPictureDC = True
		End If

	End Function

	Public Function OpenDefaultPrinter(Optional ByRef DeviceName As String = Nothing) As Integer

		Dim findPrinter As String
		Dim devicePort As String
		Dim hPrinter As Integer

		' This function gets all the printer info
		' and intializes all printer variables
		findPrinter = GetDefPrinter()

		' The DEVICE entry is comma-separated. The text before the first comma is used as the
		' printer name for OpenPrinter. With no entry, or when OpenPrinter fails, the function
		' returns 0.
		If Len(findPrinter) Then

			' Move to printer info the printer
			' driver name and the port.
			devicePort = GetDeviceName(findPrinter)
			GetDeviceOutput(findPrinter)

			' DeviceName is ByRef and is filled only when the caller passed something other than
			' Nothing. An empty string therefore comes back holding the default printer name.
			If Not IsNothing(DeviceName) Then
				DeviceName = devicePort
			End If

			If OpenPrinter(devicePort, hPrinter, Nothing) <> 0 Then
				OpenDefaultPrinter = hPrinter
			End If

		End If

	End Function

	Public Function GetPrinterDC(ByRef hwnd As Integer) As Integer

		' Retrieve a printer's device context from the
		' printer DLL.
		Dim Printer As PrintDlg

		Printer.lStructSize = Len(Printer)
		Printer.hWndOwner = hwnd

		' We shouldn't really send in zeros, but VB
		' doesn't pass structures very well in C API calls.
		Printer.hDevMode = 0
		Printer.hDevNames = 0
		Printer.nFromPage = 0
		Printer.nToPage = 0
		Printer.nMinPage = 0
		Printer.nMaxPage = 0
		Printer.nCopies = 0
		Printer.hInstance = VB6.GetHInstance().ToInt32()
		Printer.flags = &H100 ' PD_RETURNDC
		Printer.lpfnSetupHook = 0
		Printer.lpSetupTemplateName = CStr(0)
		Printer.lpfnPrintHook = 0
		Printer.lpPrintTemplateName = CStr(0)

		' With PD_RETURNDC the chosen printer's DC comes back in hDC. A cancelled dialog returns
		' 0.
		If PrintDialog(Printer) Then
			GetPrinterDC = Printer.hDC
		End If

	End Function

	Public Function OpenMyPrinter( _
	   ByRef sPrinterName As String, _
	   ByRef hPrinter As Integer _
	   ) As Boolean

		On Error GoTo L0
		Dim lRet As Integer

		hPrinter = 0

		If Len(sPrinterName) Then
			lRet = OpenPrinter(sPrinterName, hPrinter, Nothing)
			If 0 = lRet Then
				Exit Function
			End If
		Else
			' An empty name asks for the default printer, and an hPrinter of 0 from that path
			' gives False.
			hPrinter = OpenDefaultPrinter(sPrinterName)
		End If

		If 0 <> hPrinter Then
			OpenMyPrinter = True
		End If

L0:

	End Function

	Private Function GetDefPrinter() As String

		' Retrieve the [device] section from the WIN.INI
		Dim dummy As String
		Dim ret As Integer

		dummy = New String(Chr(0), 128)

		' Passing 127 leaves room for the terminating null in the 128-character buffer. ret counts
		' the characters copied, so Left drops the unused padding.
		ret = GetProfileString("WINDOWS", "DEVICE", vbNullString, dummy, 127)
		dummy = Left(dummy, ret)

		GetDefPrinter = dummy

	End Function

	Private Function GetDeviceDriver(ByRef dev As String) As String
		' Given the [device] section, end up with the printer driver

		Dim pos As Short
		Dim pos2 As Short

		pos = InStr(dev, ",")
		pos2 = InStr(pos + 1, dev, ",")

		' With dev = "P,D,port", pos is 2 and pos2 is 4, which gives "D".
		GetDeviceDriver = Mid(dev, pos + 1, (pos2 - pos) - 1)

	End Function

	Private Function GetDeviceName(ByRef dev As String) As String
		' Given the [device] section, end up with the printer name

		Dim pos As Short

		pos = InStr(dev, ",")
		GetDeviceName = Left(dev, pos - 1)

	End Function

	Private Function GetDeviceOutput(ByRef dev As String) As String
		' Given the [device] section, end up with the device output

		Dim pos As Short
		Dim pos2 As Short

		pos = InStr(dev, ",")
		pos2 = InStr(pos + 1, dev, ",")

		' Everything after the second comma, which is "port" for "P,D,port".
		GetDeviceOutput = Mid(dev, pos2 + 1)

	End Function


	Public Function LoadPCX(ByRef PcxFilename As String, ByRef PicBox As PictureBox) As Boolean

		On Error GoTo modError
		Dim i As Integer
		Dim theSize As Integer
		Dim Fnum As Short
		Dim pcx As PCXInfo
		Dim CurColor As Color
		Dim CurPos As Long
		Dim theBytes As Integer
		Dim hdr As PCXHeader
		Dim numBytes As Integer

		hdr.Initialize()

		If IsFile(PcxFilename) = False Then Exit Function

		Fnum = FreeFile()

		FileOpen( _
		   Fnum, _
		   PcxFilename, _
		   (OpenMode.Binary), _
		   OpenAccess.Default, _
		   OpenShare.Default, _
		   -1 _
		)

		'Read in header data
		FileGet(Fnum, hdr)

		If hdr.ID <> 1290 Then
			FileClose(Fnum)
			Exit Function
		End If

		'setup the dimensions
		Seek(Fnum, 129)

		' Seek counts from 1, so reading resumes at byte offset 128. The picture box and each row
		' are Width + 1 pixels wide.
		PicBox.Width = hdr.Width + 1
		PicBox.Height = hdr.Height + 1
		pcx.theSize = hdr.Width + 1
		pcx.Counter = 0
		pcx.x = 0
		pcx.y = 0

		'used to count bytes of the PCX file 
		theBytes = LOF(Fnum)
		Do While Not (EOF(Fnum))
			FileGet(Fnum, pcx.BCode)

			'if pcx.bCode is > than 191 then
			'it means the next byte is the
			'byte it is counting.

			If pcx.BCode > 191 Then

				'so subtract 192 to find out
				pcx.NumBytes = pcx.BCode - 192

				'get the next byte which is the color
				FileGet(Fnum, pcx.BCode)

				' track bytes
				pcx.Counter = pcx.Counter + pcx.NumBytes

				' see if at end of line
				If pcx.NumBytes <= pcx.theSize - pcx.x Then
					' Each byte is used directly as a grey level, with R = G = B. A run is drawn
					' only if it fits in what is left of the row, but x advances either way. A
					' code of 197 gives a run of 5 pixels, and 192 gives an empty run.
					CurColor = Color.FromArgb( _
					   CInt(pcx.BCode), _
					   CInt(pcx.BCode), _
					   CInt(pcx.BCode) _
					)
					PictureBox_DrawLine(PicBox, CurColor, 0, 1, pcx.x, pcx.y, pcx.x + pcx.NumBytes, pcx.y)

				End If
				pcx.x = pcx.x + pcx.NumBytes
				If pcx.x = pcx.theSize Then
					pcx.x = 0
					pcx.y = pcx.y + 1
				End If
			Else

				'get the pixel if code is < than 192
				CurColor = Color.FromArgb( _
				   CInt(pcx.BCode), _
				   CInt(pcx.BCode), _
				   CInt(pcx.BCode) _
				)

				'paint the picture box
				PictureBox_PSet(PicBox, CurColor, pcx.x, pcx.y)

				pcx.Counter = pcx.Counter + 1
				pcx.x = pcx.x + 1

				'increase the Y and reset the x
				If pcx.x = pcx.theSize Then
					pcx.x = 0
					pcx.y = pcx.y + 1
				End If
			End If
		Loop
		FileClose(Fnum)

		LoadPCX = True
		Exit Function

modError:
		' Any runtime error returns False.
		If Fnum <> 0 Then FileClose(Fnum)
		Exit Function
	End Function

	''' <summary>
	''' Draws from (x1,y1) to (x2,y2), both ends included, in colour C, and writes a pixel only when
	''' GetPixel reports a different colour. The coordinates are ByRef, so the swaps below change
	''' the caller's variables.
	''' </summary>
	Public Sub DrawBresenhamLine(ByRef hdc As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer, ByRef C As Integer)
		Dim Temp As Integer
		Dim Dy As Integer
		Dim DyC As Integer = 1
		Dim DxC As Integer = 1
		Dim I As Integer
		Dim Swapped As Integer
		Dim ChangeC As Integer
		Dim SaveX As Object
		Dim SaveY As Integer
		Dim Dx As Integer = x2 - x1
		' Vertical and horizontal lines are drawn directly. This also keeps Dx = 0 out of the
		' division below.
		If Dx = 0 Then
			If y1 > y2 Then
				For I = y2 To y1
					If GetPixel(hdc, x1, I) <> C Then SetPixelV(hdc, x1, I, C)
				Next
			Else
				For I = y1 To y2
					If GetPixel(hdc, x1, I) <> C Then SetPixelV(hdc, x1, I, C)
				Next
			End If
			Exit Sub
		End If
		Dy = y2 - y1
		If Dy = 0 Then
			If x1 > x2 Then
				For I = x2 To x1
					If GetPixel(hdc, I, y1) <> C Then SetPixelV(hdc, I, y1, C)
				Next
			Else
				For I = x1 To x2
					If GetPixel(hdc, I, y1) <> C Then SetPixelV(hdc, I, y1, C)
				Next
			End If
			Exit Sub
		End If
		Dim M As Double = Dy / Dx ' Divide Dy by Dx to get the Gradient (M)
		' Steep lines are walked with x and y exchanged, so the loop always steps along the longer
		' axis. Each plot swaps them back.
		If M > 1 Or M < -1 Then
			' If M is > 1 or < -1 then swap X and Y
			Temp = x1 : x1 = y1 : y1 = Temp
			Temp = x2 : x2 = y2 : y2 = Temp
			Dx = x2 - x1 : Dy = y2 - y1
			M = Dy / Dx
			Swapped = 1
		End If
		' After this step x1 <= x2, so the loop always runs left to right.
		If x1 > x2 Then
			' If X1 is > X2 then swap X1 with X2 and Y1 with Y2
			Temp = x1 : x1 = x2 : x2 = Temp
			Temp = y1 : y1 = y2 : y2 = Temp
			Dx = x2 - x1 : Dy = y2 - y1
			M = Dy / Dx
		End If
		' For a falling line, DyC makes the error terms use the size of Dy, and ChangeC makes y
		' step down.
		If M < 0 Then
			If Dy < 0 Then
				DyC = -1 : DxC = 1
			Else
				DyC = 1 : DxC = -1
			End If
			ChangeC = 1
		End If
		' For (0,0) to (4,2): D = 0, AI = 4 and BI = -4, which plots (0,0), (1,0), (2,1), (3,1),
		' (4,2).
		Dim D As Integer = 2 * (Dy * DyC) - Dx * DxC
		Dim AI As Integer = 2 * Dy * DyC
		Dim BI As Integer = 2 * (Dy * DyC - Dx * DxC)
		Dim _x As Integer = x1
		Dim _y As Integer = y1
		SaveX = _x : SaveY = _y
		If Swapped = 1 Then Temp = _x : _x = _y : _y = Temp
		If GetPixel(hdc, _x, _y) <> C Then SetPixelV(hdc, _x, _y, C)
		_x = SaveX : _y = SaveY
		Do While _x < x2
			If D <= 0 Then
				_x = _x + 1
				D = D + AI
			Else
				D = D + BI
				_x = _x + 1
				If ChangeC = 0 Then
					_y = _y + 1
				Else
					_y = _y - 1
				End If
			End If
			SaveX = _x : SaveY = _y
			If Swapped = 1 Then Temp = _x : _x = _y : _y = Temp
			If GetPixel(hdc, _x, _y) <> C Then SetPixelV(hdc, _x, _y, C)
			_x = SaveX : _y = SaveY
		Loop
	End Sub

End Module

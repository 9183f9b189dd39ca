Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Drawing
Partial Public Class cCyrazo
	Inherits System.Windows.Forms.UserControl
	
	'Raised when a file is dragged and dropped on the Cyrazo UserControl
	'Default events allow user to modify what happens on drop and drag operations instead of the defaults
	
	'flag:runtime starting finished
	
	Public Function ChangeShapeText(ByRef hTextShape As Integer, ByRef sNewText As String, ByRef sFontName As String, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef fForeColor As Short, ByRef fBackColor As Short, ByRef TxtHeight As Single, ByRef TxtWidth As Single) As Integer
		'=========================================================================
		' Methode		: ChangeShapeText
		' Description	: Change the text of a shape pattern text. Use function GetPatternType to determine
		'               : if a shape is a Shape_Pattern (must be of type Pattern Text(8))
		' Return		: item handle.
		'=========================================================================
		' Parameters
		'=========================================================================
		' hTextShape    - Long          I- Handle of the shape to be changed
		' sNewText      - String        I- New shape text
		' sFontName     - String        I- New shape text font name
		' fBold         - Boolean       I- Flag bold font
		' fItalic       - Boolean       I- Flag italic font
		' fUnderline    - Boolean       I- Flag underline font
		' fStrikeOut    - Boolean       I- Flag strikout font
		' lCharSet      - Long          I- Character set used
		' fForeColor    - Integer       I- Foreground Color
		' fBackColor    - Integer       I- Background Color
		' TxtHeight     - Single        I- Text Height
		' TxtWidth      - Single        I- Text Width
		'=========================================================================
		SetIndex()
		
		Dim sNewText2 As String
		
		Dim iPatternType As Byte
		Dim lPatternID As Integer
		Dim iForeColor As Short
		Dim iBackColor As Short
		Dim sPatternFileOrText As String
		Dim lUnit As Integer
		Dim lDirection As Integer
		Dim lTextWeight As Integer
		Dim sText As String
		
		Dim TxtWidthClr As Single
		Dim TxtHeightClr As Single
		
		Dim sStackTextClr As String
		Dim sStackTextSxdInp As String
		Dim lTextLenClr As Integer
		Dim lTextLenSxdInp As Integer
		
		' Every public method here does nothing and returns its type's default (0, False or
		' Nothing) until the runtime has started and the control is enabled.
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'write new text to the cyrazo file
				EraseZoomFiles()
				' Set here and never cleared here; the next drop that produces new items skips one
				' NewUserItems event and clears the flag instead.
				fPauseNewUserItemsEvent = True
				
				sNewText2 = sNewText
				' Line breaks in the new text are reduced to a single carriage return before the
				' text is measured and turned into a pattern string.
				LibGen.Replacement(sNewText2, vbCrLf, Chr(13))
				' Because sFontName is ByRef, the fallback to the current property font is also
				' written back to the caller's variable.
				If Len(sFontName) = 0 Then
					sFontName = oPropC.FontName
				End If
				
				If oCyrazoC.GetShapeFillData(hTextShape, iPatternType, lPatternID, iForeColor, iBackColor, sPatternFileOrText, lUnit, lDirection) Then
					' Only pattern type 8 is changed; any other fill type leaves the shape
					' untouched and the function returns 0.
					If iPatternType = 8 Then
						If fBold Then
							' Bold maps to weight 800 and normal to 600; no other weight can be
							' requested through this method.
							lTextWeight = 800
						Else
							lTextWeight = 600
						End If
						
						sText = GetShapeText(hTextShape)
						
						'Ckeck width of text
						prgSxd4.GetTextExt(sText, sStackTextClr, lTextLenClr)
						prgSxd4.GetTextExt(sNewText2, sStackTextSxdInp, lTextLenSxdInp)
						' This is the ratio of the new text's measured length to the old one's.
						' For example, old 10 and new 15 gives 1.5.
						If lTextLenClr = 0 Then
							TxtHeightClr = 1
						Else
							TxtHeightClr = CSng(lTextLenSxdInp) / CSng(lTextLenClr)
						End If
						' An empty stacked string for the old text falls back to a width ratio of
						' 1 rather than dividing by zero.
						If Len(sStackTextClr) = 0 Then
							TxtWidthClr = 1
						Else
							' This is the ratio of stacked string lengths, new over old. For
							' example, 12 characters against 8 gives 1.5.
							TxtWidthClr = Len(sStackTextSxdInp) / Len(sStackTextClr)
						End If
						
						' A colour of -1 keeps the colour already read from the shape.
						If fForeColor <> - 1 Then
							iForeColor = fForeColor
						End If
						If fBackColor <> - 1 Then
							iBackColor = fBackColor
						End If
						sPatternFileOrText = oModSxd2C.CreateTextPatternString(sNewText2, sFontName, lCharSet, lTextWeight, fItalic, fUnderline, fStrikeOut, TxtHeight, TxtWidth)
						ChangeShapeText = oCyrazoC.ChangeShapeFillData(hTextShape, iPatternType, lPatternID, iForeColor, iBackColor, sPatternFileOrText, lUnit, lDirection, TxtWidthClr, TxtHeightClr, True)
					End If
				End If
				
			End If
		End If
		
		
	End Function
	
	Public Function ChangeColor(ByRef h() As Integer, ByRef iColor As Short) As Boolean
		'=========================================================================
		' Methode		    : ChangeColor
		' Description	: Change the color of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h             - long        I- array of item handle(s)
		' iColor        - integer     I- color
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new color to file
				EraseZoomFiles()
				
				' The second argument of SetAttributes selects which attribute is written. This
				' control uses 1 colour, 2 width, 3 line style, 4 layer, 5 elevation, 6 height, 7
				' point style, 8 font number and 9 text.
				ChangeColor = oCyrazoC.SetAttributes(h, 1, iColor)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Public Function ChangeWidth(ByRef h() As Integer, ByRef iWidth As Short) As Boolean
		'=========================================================================
		' Methode		    : ChangeWidth
		' Description	: Change the width of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h             - long        I- array of item handle(s)
		' iWidth        - integer     I- line width
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new width to file
				EraseZoomFiles()
				
				ChangeWidth = oCyrazoC.SetAttributes(h, 2, iWidth)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Public Function ChangeLineStyle(ByRef h() As Integer, ByRef iLineStyle As Short) As Boolean
		'=========================================================================
		' Methode		    : ChangeLineStyle
		' Description	: Change the line style of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h             - long        I- array of item handle(s)
		' iLineStyle    - integer     I- line style indicator
		'=========================================================================
		
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new line style to file
				EraseZoomFiles()
				
				ChangeLineStyle = oCyrazoC.SetAttributes(h, 3, iLineStyle)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Public Function ChangePointStyle(ByRef h() As Integer, ByRef iPointStyle As Short) As Boolean
		'=========================================================================
		' Methode		    : ChangePointStyle
		' Description	: Change the point style of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h             - long        I- array of item handle(s)
		' iPointStyle   - integer     I- point style indicator
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new point style to file
				EraseZoomFiles()
				
				ChangePointStyle = oCyrazoC.SetAttributes(h, 7, iPointStyle)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Public Function ChangeLayer(ByRef h() As Integer, ByRef iLayer As Short) As Boolean
		'=========================================================================
		' Methode		    : ChangeLayer
		' Description	: Change the layer number of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h             - long        I- array of item handle(s)
		' iLayer        - integer     I- layer number
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new layer to file
				EraseZoomFiles()
				
				ChangeLayer = oCyrazoC.SetAttributes(h, 4, iLayer)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Function GetTextFontNumber(ByRef hTextItem As Integer) As Short
		'=========================================================================
		' Methode		    : GetTextFontNumber
		' Description	: Get the font number of a selected text.
		' Return		    : Font number.
		'=========================================================================
		' Parameters
		'=========================================================================
		' hTextItem   - integer       I- Text handle.
		'=========================================================================
		Dim h(1) As Integer
		' Handle and attribute arrays are used from index 1; index 0 stays unused.
		Dim A(1) As CyrazoAttributes_t
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If hTextItem <> 0 Then
					h(1) = hTextItem
					If oCyrazoC.GetAttributes(h, A) Then
						' Any item that is neither text nor document returns font number 0.
						If A(1).Type_a = CyrazoItemType.Text_i Or A(1).Type_a = CyrazoItemType.Document_i Then
							GetTextFontNumber = A(1).Text_a.FontNumber_t
						End If
					End If
					
					SetEvents()
					
				End If
			End If
		End If
		
	End Function
	
	Function GetDocumentClearText(ByRef avHandleDocument As Integer) As String
		'=========================================================================
		' Methode		    : GetDocumentClearText
		' Description	: Get the clear text of a selected document.
		' Return		    : Clear Text.
		'=========================================================================
		' Parameters
		'=========================================================================
		' avHandleDocument   - integer       I- Document handle.
		'=========================================================================
		Dim sDocument As String
		Dim cRichText As cRichText
		Dim sbFont As Single
		Dim dblDocumentRightSideOfPage As Single
		
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If avHandleDocument <> 0 Then
					
					sDocument = GetText(avHandleDocument)
					
					' An empty document returns Nothing, not an empty string.
					If Len(sDocument) Then
						
						cRichText = New cRichText
						cRichText.avIndex = avIndex
						cRichText.TheText = sDocument
						' The rich text object is run with drawing off and clear-text collection
						' on, so it only produces plain text. Trailing spaces are trimmed from the
						' result.
						cRichText.bDraw = False
						cRichText.ClearText = Nothing
						cRichText.bGetClearText = True
						
						sbFont = GetDocumentFontSize(avHandleDocument)
						dblDocumentRightSideOfPage = GetDocumentWidth(avHandleDocument)
						
						cRichText.DrawTheText(sbFont, dblDocumentRightSideOfPage)
						sDocument = RTrim(cRichText.ClearText)
						
						GetDocumentClearText = sDocument
					End If
					
				End If
			End If
		End If
		
	End Function
	
	Function GetText(ByRef hTextItem As Integer) As String
		'=========================================================================
		' Methode		    : GetText
		' Description	: Get the text of a selected item of type CyrazoItemType_Text.
		' Return		    : The item text.
		'=========================================================================
		' Parameters
		'=========================================================================
		' hTextItem     - integer       I- item handle.
		'=========================================================================
		Dim h(1) As Integer
		Dim A(1) As CyrazoAttributes_t
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If hTextItem <> 0 Then
					h(1) = hTextItem
					If oCyrazoC.GetAttributes(h, A) Then
						If A(1).Type_a = CyrazoItemType.Text_i Or A(1).Type_a = CyrazoItemType.Document_i Then
							GetText = A(1).Text_a.Text_t
						End If
					End If
					
					SetEvents()
					
				End If
			End If
		End If
		
	End Function
	
	Function ChangeFontNumber(ByRef hTextItem As Integer, ByRef iFontNumber As Short) As Integer
		'=========================================================================
		' Methode		    : ChangeFontNumber
		' Description	: Change the font number of a selected text.
		' Return		    : New text handle.
		'=========================================================================
		' Parameters
		'=========================================================================
		' hTextItem     - integer       I- Text handle.
		' iFontNumber   - integer       I- New font number.
		'=========================================================================
		SetIndex()
		
		Dim bOK As Boolean
		
		Dim sNewText As String
		Dim sFontName2 As String
		Dim lCharSet As Integer
		Dim fBold2 As Boolean
		Dim fItalic2 As Boolean
		Dim fUnderline2 As Boolean
		Dim fStrikeout As Boolean
		Dim vTypes As CyrazoItemType()
		Dim vValues() As Object
		Dim vPropertiesNames As Object()
		Dim sFonts() As String
		Dim fHeights() As Single
		Dim tHeight As Single
		Dim tWidth As Single
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new font to file
				EraseZoomFiles()
				
				If hTextItem <> 0 Then
					
					Dim h(1) As Integer
					Dim A(1) As CyrazoAttributes_t
					h(1) = hTextItem
					If oCyrazoC.GetAttributes(h, A) Then
						
						If A(1).Type_a = CyrazoItemType.Document_i Then
							
							'Document
							Call GetProperties(h, vTypes, vValues, vPropertiesNames)
							' GetProperties returns the font names in its third argument and the
							' numeric values in its fourth, whatever the local variable names
							' suggest.
							sFonts = vValues(1)
							fHeights = vPropertiesNames(1)
							fHeights(15) = iFontNumber
							vPropertiesNames(1) = fHeights
							bOK = ChangeProperties(hTextItem, sFonts, fHeights)
							
							ExecCommand(CyrazoCommand.Redraw_c)
							
						ElseIf A(1).Type_a = CyrazoItemType.Text_i Then
							
							'Text
							oDirectC.m_SelText = A(1).Text_a.Text_t
							Call oModSxdC.SetSelText(A(1).Text_a.Text_t)
							
							bOK = oCyrazoC.SetAttributes(h, 8, iFontNumber)
							
						ElseIf A(1).Type_a = CyrazoItemType.Shape_i And A(1).ShapeType_a = CyrazoShapeType.Text_s Then
							
							'Shape Pattern Text
							bOK = True
							sNewText = GetShapeText(hTextItem, sFontName2, fBold2, fItalic2, fUnderline2, fStrikeout, lCharSet, tHeight, tWidth)
							' The font name and character set looked up from the font number
							' replace those just read from the shape, while style flags and size
							' are kept.
							Call oPropC.GetFontName(iFontNumber, sFontName2, lCharSet)
							' Passing -1 for both colours keeps the shape's existing colours.
							h(1) = ChangeShapeText(hTextItem, sNewText, sFontName2, fBold2, fItalic2, fUnderline2, fStrikeout, lCharSet, CShort(- 1), CShort(- 1), tHeight, tWidth)
							
						End If
					End If
					
					If bOK Then
						ChangeFontNumber = h(1)
					End If
					
					SetEvents()
					
				End If
			End If
		End If
	End Function
	
	Function ChangeText(ByRef hTextItem As Integer, ByRef sNewText As String) As Integer
		'===========================================================================
		'Description: change the text of a document Cyrazo type Text_
		'Parameters :
		' hTextItemH        - long           I- Item handle
		' sNewText          - string         I- New text
		'Return     :
		' iChangeText       - Integer        O- True or False
		'Note       : old function - follows t be maintained for backward compatibility
		'           - replaced by overloaded function with the font style parameters
		'==========================================================================
		
		ChangeText = ChangeText(hTextItem, sNewText, False, False, False, False, -1)
		
	End Function
	
	Function ChangeText(ByRef hTextItem As Integer, ByRef sNewText As String, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer) As Integer
		'===========================================================================
		'Description: change the text of a document Cyrazo type Text_
		'Parameters :
		' hTextItemH        - long           I- Item handle
		' sNewText          - string         I- New text
		' fBold             - boolean        I- bold
		' fItalic           - boolean        I- italic
		' fUnderline        - boolean        I- underline
		' fStrikeOut        - boolean        I- strikethrough
		' lCharSet          - long           I- Character set
		'Return     :
		' iChangeText       - Integer        O- True or False
		Const INIT_ITEM_HANDLE_COUNT As Integer = 2
		Dim iChangeText As Integer
		Dim sStrX As String
		
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				If hTextItem <> 0 Then
					
					'Write new font to file
					EraseZoomFiles()
					
					' A character set of -1 means the control's current font charset.
					If lCharSet = - 1 Then
						lCharSet = oPropC.FontCharset
					End If
					
                    Dim bKeyIsSet As Boolean
					Dim bWasOK As Boolean
					Dim sHandleKeys() As String
					Dim avHndls() As Integer
					Dim Attrbts() As CyrazoAttributes_t
					' The arrays are sized 2 so index 1 can hold the single handle.
					ReDim avHndls(INIT_ITEM_HANDLE_COUNT - 1)
					ReDim Attrbts(INIT_ITEM_HANDLE_COUNT - 1)
					
					'Handle old settings
					Dim OldBold As Boolean = oPropC.FontBold
					Dim OldItalic As Boolean = oPropC.FontItalic
					Dim OldUnderline As Boolean = oPropC.FontUnderline
					Dim OldStrikeout As Boolean = oPropC.FontStrikethrough
					Dim OldCharSet As Integer = oPropC.FontCharset
					
					oPropC.FontBold = fBold
					oPropC.FontItalic = fItalic
					oPropC.FontUnderline = fUnderline
					oPropC.FontStrikethrough = fStrikeOut
					oPropC.FontCharset = lCharSet
					
                    sStrX = sNewText
                    LibGen.Replacement(sStrX, vbCrLf, Chr(13))
                    Dim v As Object = sStrX
                    Dim i As Short = 9
					avHndls(1) = hTextItem
					' Handle keys are read before the change, because the document branch deletes
					' the item and re-adds it under a new handle. The key is attached to that new
					' handle afterwards.
					bKeyIsSet = oHandleC.oKeys.GetKeyArrByHandlesArr(avHndls, sHandleKeys)
					If oCyrazoC.GetAttributes(avHndls, Attrbts) Then
						If Attrbts(1).Type_a = CyrazoItemType.Document_i Then
							
							Dim vValues() As Object
							
							'Document: use SetProperties because it saves additional properties in permament file
							Dim vTypes() As CyrazoItemType
							Dim vProps() As Object
                            Call GetProperties(avHndls, vTypes, vProps, vValues)
                            Dim sFonts() As String
                            sFonts = vProps(1)
                            Dim fHeights() As Single
                            fHeights = vValues(1)
							
							' The document is rebuilt rather than edited. Deleting first and
							' re-adding puts the new handle into avHndls(1), and the saved
							' properties are then applied to it.
							DeleteItems(avHndls)
                            avHndls(1) = Add_Document(sNewText, fHeights(1), fHeights(2), fHeights(3), fHeights(4), fHeights(5), sFonts, Attrbts(1).Text_a.FontNumber_t, 0, Attrbts(1).Color_a, Attrbts(1).Width_a, Attrbts(1).Style_a, Attrbts(1).Layer_a)

							bWasOK = SetProperties(avHndls, vTypes, vProps, vValues)
							
							'Force redraw of document that has been erased
							ExecCommand(CyrazoCommand.Redraw_c)
							
						ElseIf Attrbts(1).Type_a = CyrazoItemType.Text_i Then
							
							oDirectC.m_SelText = Attrbts(1).Text_a.Text_t
							Call oModSxdC.SetSelText(Attrbts(1).Text_a.Text_t)
							
							' Attribute 9 writes the text; the string is passed wrapped in an
							' Object.
							bWasOK = oCyrazoC.SetAttributes(avHndls, i, v)
						End If
					End If
					
					If bWasOK Then
						iChangeText = avHndls(1)
						If bKeyIsSet Then
							' The saved key is re-attached to the handle that now holds the text,
							' which differs from the original handle after a document rebuild.
							Call oHandleC.oKeys.SetHandleKey(avHndls(1), sHandleKeys(1))
						End If
					End If
					
					'Restore old properties immediately
					oPropC.FontBold = OldBold
					oPropC.FontItalic = OldItalic
					oPropC.FontUnderline = OldUnderline
					oPropC.FontStrikethrough = OldStrikeout
                    oPropC.FontCharset = OldCharSet
                    SetEvents()
                End If
            End If
        End If
        ' 0 is returned when the runtime is not started, the control is disabled, the handle is 0
        ' or the change failed.
        ChangeText = iChangeText

	End Function
	
	Function ChangeElevation3D(ByRef h() As Integer, ByRef Elevation3D As Single) As Boolean
		'=========================================================================
		' Methode		    : ChangeElevation3D
		' Description	: Change the 3D elevation of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h                 - integer    I- array of item handle(s)
		' Elevation3D       - Single     I- 3 Dimensional elevation
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'write new elevation to the cyrazo file
				EraseZoomFiles()
				
				ChangeElevation3D = oCyrazoC.SetAttributes(h, 5, Elevation3D)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Function ChangeHeight3D(ByRef h() As Integer, ByRef Height3D As Single) As Boolean
		'=========================================================================
		' Methode		    : ChangeHeight3D
		' Description	: Change the 3D height of an item(items).
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' h             - integer     I- array of item handle(s)
		' Height3D      - Single      I- 3 Dimensianal height
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				If oDimC.Magnifyon Then
					EndMagnify()
				End If
				
				'Write new height to file
				EraseZoomFiles()
				
				ChangeHeight3D = oCyrazoC.SetAttributes(h, 6, Height3D)
				
				'Set events
				SetEvents()
				
			End If
		End If
		
	End Function
	
	Function GetAllNodes(ByRef x() As Single, ByRef y() As Single) As Boolean
		'=========================================================================
		' Methode		    : GetAllNodes
		' Description	: Get all the nodes on the screen device that are view-able in an array. Nodes that are invisible
		'             : to this view such as nodes that have not been processed avx nor zoomed image are not returned in
		'             : the array.
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' x()           - single    O- Array of x axes of nodes.
		' y()           - single    O- Array of y axes of nodes.
		'=========================================================================
		SetIndex()
		
		If fStart Then
			If Enabled Then
				GetAllNodes = oCyrazoC.GetAllNodes(x, y)
				
			End If
		End If
		
	End Function
	
	''' <summary>
	''' Leaves Pic_Temp holding a 1x1 blank bitmap, never Nothing. The old image is disposed before
	''' it is dropped so its bitmap resources are released at once. Errors are ignored.
	''' </summary>
	Private Sub ClearTempPic()
		On Error Resume Next
		
		If Pic_Temp.Image IsNot Nothing Then
			Pic_Temp.Image.Dispose()
			Pic_Temp.Image = Nothing
		End If
		
		Pic_Temp.Width = 1
		Pic_Temp.Height =  1
		Pic_Temp.Image = New Bitmap(Pic_Temp.Width , Pic_Temp.Height )
		
	End Sub
	
	Public Function StartCyrazo() As Boolean
		'===========================================================================
		'Description: Start the Cyrazo runtime
		'Parameters :
		' none
		'Return     :
		' none
		'===========================================================================
		StartCyrazo = StartCyrazo(vbNullString)
	End Function

    ''' <summary>
    ''' Returns the folder of the executing assembly with a trailing backslash. For example,
    ''' "C:\a\b.dll" gives "C:\a\".
    ''' </summary>
    Private Function GetAppPath() As String
        Dim rv As String
        Dim inext As Integer = 0
        Dim LastPos As Integer
        Dim StrPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        ' Each pass finds the next backslash; LastPos ends at the last one in the path.
        Do
            inext = InStr(inext + 1, StrPath, "\")
            If inext = 0 Then
                ' The prefix up to the last backslash already ends in one, so only a path with no
                ' backslash takes this branch and yields a lone "\".
                If Strings.Right(Mid(StrPath, 1, LastPos), 1) <> "\" Then
                    rv = Mid(StrPath, 1, LastPos) & "\"
                Else
                    rv = Mid(StrPath, 1, LastPos)
                End If
                Exit Do
            Else
                LastPos = inext
            End If
        Loop
        Return rv
    End Function
	
	Public Function StartCyrazo(ByRef sFileName As String) As Boolean
		'===========================================================================
		'Description: Start the Cyrazo runtime with a filename
		'Parameters :
		' sFileName         - string         I- The name of the Cyrazo file
		'Return     :
		'===========================================================================
        Dim sfile As String
		' On any error a message box is shown and execution resumes with the next statement.
		On Error GoTo StartCyrazoError
		
		SetIndex()
		
		If fStart Then
			If oDimC.Magnifyon Then
				EndMagnify()
			End If
		End If
		
		' Only a name containing a backslash is treated as a full path. An empty or bare file name
		' starts against a new temporary directory with the name "TEMP". A path this machine's
		' dialogs give ("/" folders) is read as one with "\" folders.
		sFileName = Replace(sFileName, "/", "\")
		If Len(sFileName) <> 0 And InStr(sFileName, "\") <> 0 Then
			'User provided a fully qualified filename for an cyrazo file
			If WrongPath(sFileName) Then
				' A path rejected by WrongPath returns False without starting.
				Exit Function
			Else
				sfile = sFileName
			End If
		Else
			'Start runtime against a temporary directory where all the files will be dumped
            oDimC.sDataDir = prgSxd4.CreateTempDirectory() ' store temp files in temp directory
			
			oModCyrazoC.OpenTempLockFile()
			
			sfile = "TEMP"
		End If
		
		' Assigning filename starts the runtime; the result reported is fStart as it stands after
		' that assignment.
		SetIndex()
		Me.filename = sfile
		StartCyrazo = fStart
		
		Exit Function
		
StartCyrazoError: 
		MsgBox(Err.Description, MsgBoxStyle.Critical, "StartCyrazo function")
		Resume Next
	End Function
	
	Function GetPictureSize(ByRef sPictureFile As String, ByRef aWidth As Single, ByRef aHeight As Single) As Boolean
		'===========================================================================
		'Description:    Gets picture dimension in inches
		'Parameters :
		'   sPictureFile    - string        I- File name
		'   aWidth          - float         O- Width of picture
		'   aHeight         - float         O- Height of picture
		'===========================================================================
		Dim newWidth As Single
		Dim newHeight As Single
		
		' The millimetre size is divided by PrintUnit_MM. A divisor of zero or less falls back to
		' 10, so for example 100 mm becomes 10. On failure the outputs are left as they were and
		' False is returned.
		If GetPictureSizeMM(sPictureFile, newWidth, newHeight) Then
			Dim prx As Single
			prx = oPropC.PrintUnit_MM
			If prx <= 0 Then
				prx = 10
			End If
			aWidth = newWidth / prx
			aHeight = newHeight / prx
			GetPictureSize = True
		End If
		
	End Function
	
	Public Function GetPaperSize(ByRef PaperSize As CyrazoPaperSize, ByRef pWidthMM As Single, ByRef pHeightMM As Single, ByRef pDescription As String) As Boolean
		'call wrapper because CYRAZO userform has method with same name
		'DO NOT erase the device context because this function has no effect on device contex
		GetPaperSize = GetCyrazoPaperSize(PaperSize, pWidthMM, pHeightMM, pDescription)
	End Function
	
	Function ClearUndoRedoMemory() As Boolean
		SetIndex()
		
		If fStart Then
			If Enabled Then
				Call oModSxd1C.ClearUndo()
				' Returns False without clearing when the runtime is not started or the control is
				' disabled.
				ClearUndoRedoMemory = True
			End If
		End If
		
	End Function
	
	Private Sub cCyrazo_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
		'=========================================================================
		' Methode		    : UserControl_OleDragOver
		' Description	: Add the dragged picture to the Cyrazo package.
		' Parameters
		'=========================================================================
		' Data      - DataObject preset to DATA_URL (text)
		' DropEffect- same as Effect, but you set it with your updated value
		' Effect    - set by the drop source (A = DROPEFFECT_COPY, B = DROPEFFECT_MOVE)
		' Button    - state of the mouse buttons
		' Shift     - state of the Shift, CTRL, Alt keys
		' X         - horizontal coordinate
		' Y         - vertical coordinate
		' CancelDefault - Set to prevent your default code from running. Set this parameter to true to prevent the default handler for this event (if any) from executing drop operation, set it to False allow your custom handler to carry out drop operations
		' CancelDisplay - set to prevent further events on this object
		'=========================================================================
		SetIndex()
		
		' iShift and iButton are never assigned, so the event always reports 0 for both.
		Dim lCancelDisplay As Boolean
		Dim iButton As Short
		Dim iShift As Short
		
		If fStart Then
			If Enabled Then
				'Raise event
				RaiseEvent OnDragOver(Me, New DragOverEventArgs(e.Data, e.Effect, iShift, iButton, e.X, e.Y, CShort(False), lCancelDisplay))
				
				'Disable display
				If lCancelDisplay Then
					
				End If
			End If
		End If
		
	End Sub
	
	
	Public Sub OleDrag()
	End Sub

Private Sub cCyrazo_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Me.GiveFeedback
	Dim lCancelDisplay As Boolean
	
	SetIndex()
	
	If fStart Then
		If Enabled Then
			'Raise event
			RaiseEvent OnGiveFeedback(Me, New GiveFeedbackEventArgs(e.Effect, e.UseDefaultCursors, lCancelDisplay))
			
			'Disable display
			If lCancelDisplay Then
				
			Else
				
			End If
			
		End If
	End If
	
End Sub

Private Sub cCyrazo_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
	' With this change the Copy event is automatically performed and
	' the cursor is set to indicate a valid drop site.
	e.Effect = DragDropEffects.Copy
End Sub
	
Private Sub cCyrazo_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
	'=========================================================================
	' Methode		    : cCyrazo_OleDragDrop
	' Description	: Add the dropped files to the Cyrazo package on the drop destination.
	' Parameters
	' Data      - DataObject preset to DATA_URL (text)
	' DropEffect- same as Effect, but you set it with your updated value
	' Effect    - set by the drop source (A = DROPEFFECT_COPY, B = DROPEFFECT_MOVE)
	' Button    - state of the mouse buttons
	' Shift     - state of the Shift, CTRL, Alt keys
	' X         - horizontal coordinate
	' Y         - vertical coordinate
	' CancelDefault - Set to prevent your default code from running.
	' CancelDisplay - set to prevent further events on this object
	'=========================================================================
	Dim fCancelDefault As Boolean
	Dim iButton As Short
	Dim iShift As Short
	
	Dim lcnt As Integer
	Dim sFileName As String
	
	Dim yDraw As Single
	Dim xDraw As Single
	Dim xPicture As Single
	Dim yPicture As Single
	
	Dim lcntItemHandle() As Integer
	Dim lastItem As Integer
	
	Dim xdrop As Single
	Dim ydrop As Single
	Dim zdrop As Single
	
	Dim sAngle As Single
	Dim tblOldMousePointer As Windows.Forms.Cursor
	
	Dim vtStr(0 To 0) As String
	Dim lcntPictures As Integer
	Dim pictWidth As Single
	Dim pictHeight As Single
	Dim pictTempWidth As Single
	Dim pictTempHeight As Single
	
	Dim fillType2 As Short
	Dim ForeColor2 As Short
	Dim BackColor2 As Short
	Dim PatternNumber2 As Integer
	Dim sPatternFileOrText2 As String
	Dim iTextWeight2 As Integer
	Dim lunit2 As Integer
	
	Dim tempScale As Single
	Dim tempFontNumber As Short
	
	SetIndex()
	
	If fStart Then
		If Enabled Then
            'Raise event
            RaiseEvent OnDragDrop(Me, New DragDropEventArgs(e.Data, e.Effect, iShift, iButton, e.X, e.Y, fCancelDefault))

            ' The default import runs only if fCancelDefault is still False after the OnDragDrop
            ' event.
            If fCancelDefault = False Then

                ' While LockEdit is set, dropped files are ignored.
                If LockEdit = False Then
                    'Start dropping
                    On Error Resume Next

                    Dim vtFiles() As String = e.Data.GetData(DataFormats.FileDrop)

                    Dim fileCnt As Integer

                    ' erase the temp picture because new file will be drawn
                    '   It's redrawn inside this sub
                    EraseZoomFiles()

                    fileCnt = vtFiles.Length ' base 0

                    lastItem = 0

                    ' Use hourglass cursor for long loading
                    tblOldMousePointer = Cursor.Current

                    If fileCnt Then

                        xdrop = e.X
                        ydrop = e.Y

                        ' xDraw and yDraw become the drop position for every file in this drop. If
                        ' LongToSingle fails, the whole drop is abandoned before any file is read.
                        If LongToSingle(xdrop, ydrop, xDraw, yDraw) = False Then
                            Exit Sub
                        End If
                        xPicture = xDraw
                        yPicture = yDraw

                        For lcnt = 0 To fileCnt - 1
                            sFileName = vtFiles(lcnt)
                            ' Entries that are not files, such as folders, are skipped.
                            If LibFileIO.IsFile(sFileName) = False Then

                            ElseIf InStr(UCase$(sFileName), ".BMP") Or InStr(UCase$(sFileName), ".JPG") Or InStr(UCase$(sFileName), ".ICO") Or InStr(UCase$(sFileName), ".GIF") Or InStr(UCase$(sFileName), ".PNG") Or InStr(UCase$(sFileName), ".WMF") Then
                                'Add pictures("bmp","jpg","wmf","gif") process all pictures later

                                lcntPictures = lcntPictures + 1

                                ' vtStr is used from index 1; index 0 stays empty.
                                ReDim Preserve vtStr(0 To lcntPictures)
                                vtStr((lcntPictures)) = sFileName

                                ' Only the first picture whose size can be read sets the target
                                ' rectangle, and all pictures of the drop share it.
                                If pictWidth = 0 Or pictHeight = 0 Then
                                    If GetPictureSize(sFileName, pictWidth, pictHeight) Then

                                        ' The far corner is the drop point plus the picture size.
                                        ' For example, a drop at 2,3 with a 4 by 5 picture gives
                                        ' 6,8.
                                        pictTempWidth = xPicture + pictWidth
                                        pictTempHeight = yPicture + pictHeight
                                    End If
                                End If
                            ElseIf InStr(UCase$(sFileName), ".AVX") Then
                                'Add Cyrazo file
                                Cursor.Current = Cursors.WaitCursor

                                lastItem = Add_AVX(sFileName, xDraw, yDraw, zdrop)

                                ' Restore mouse pointer to previous state
                                Cursor.Current = tblOldMousePointer

                                If lastItem Then
                                    ' This ReDim discards any handles collected from earlier files
                                    ' of the same drop.
                                    ReDim lcntItemHandle(0 To 1)
                                    lcntItemHandle(1) = lastItem
                                End If
                            ElseIf InStr(UCase$(sFileName), ".DXF") Then
                                'Add dxf file
                                Cursor.Current = Cursors.WaitCursor

                                Dim vObject As Object = Nothing

                                Const NULL_STR As String = vbNullString

                                Call Add_DXF(sFileName, NULL_STR, xDraw, yDraw, zdrop, vObject, False, False, False, lcntItemHandle)

                                Cursor.Current = tblOldMousePointer
                            ElseIf InStr(UCase$(sFileName), ".PLT") Or InStr(UCase$(sFileName), ".HPG") Then
                                'Add plot file
                                Cursor.Current = Cursors.WaitCursor

                                tempScale = 1
                                sAngle = 0

                                Call Add_PLT(sFileName, xDraw, yDraw, zdrop, tempScale, sAngle, Nothing, -1, lcntItemHandle)

                                Cursor.Current = tblOldMousePointer
                            ElseIf InStr(UCase$(sFileName), ".SHP") Then
                                'Cyrazo 2D Pattern
                                Cursor.Current = Cursors.WaitCursor

                                oPropC.GetFillType(fillType2, ForeColor2, BackColor2, PatternNumber2, sPatternFileOrText2, iTextWeight2, lunit2)

                                Call Add_SHP(sFileName, xDraw, yDraw, zdrop, Nothing, CByte(fillType2), PatternNumber2, ForeColor2, BackColor2, sPatternFileOrText2, iTextWeight2, lunit2, -1, -1, -1, -1, lcntItemHandle)

                                Cursor.Current = tblOldMousePointer
                            ElseIf InStr(UCase$(sFileName), ".PCX") Then
                                'Add image file
                                Cursor.Current = Cursors.WaitCursor

                                lastItem = Add_PCX(sFileName, xDraw, yDraw)

                                Cursor.Current = tblOldMousePointer

                                If lastItem <> 0 Then
                                    ReDim lcntItemHandle(0 To 1)
                                    lcntItemHandle(1) = lastItem
                                End If
                            ElseIf InStr(UCase$(sFileName), ".SVG") Then
                                'Add svg file
                                Cursor.Current = Cursors.WaitCursor

                                Call Add_SVG(sFileName, xDraw, yDraw, zdrop, Nothing, lcntItemHandle)

                                Cursor.Current = tblOldMousePointer
                            ElseIf InStr(UCase$(sFileName), ".TXT") Then
                                'Add text(*.txt) file

                                Cursor.Current = Cursors.WaitCursor

                                ' The pen font scale and number go in ByRef and are written back
                                ' afterwards, so any change Add_TextFile makes to them persists.
                                tempScale = PenFontScale
                                tempFontNumber = PenFontNumber
                                sAngle = 0

                                Dim lastHandle As Integer

                                lastHandle = Add_TextFile(sFileName, xDraw, yDraw, zdrop, tempScale, tempFontNumber, sAngle, Nothing, -1, -1, -1, -1)
                                PenFontNumber = tempFontNumber
                                PenFontScale = tempScale

                                lastItem = lastHandle
                                Cursor.Current = tblOldMousePointer

                                If lastItem Then
                                    ReDim lcntItemHandle(0 To 1)
                                    lcntItemHandle(1) = lastItem
                                End If
                            ElseIf InStr(UCase$(sFileName), ".RTF") Then
                                'Add rich text file
                                Cursor.Current = Cursors.WaitCursor

                                Call Add_RTF(sFileName, xDraw, yDraw, zdrop, Nothing, -1, lcntItemHandle)

                                Cursor.Current = tblOldMousePointer
                            ElseIf InStr(UCase$(sFileName), ".XML") Then
                                'Add xml(*.xml) file
                                Cursor.Current = Cursors.WaitCursor

                                Call Add_XML(sFileName, xDraw, yDraw, zdrop, lcntItemHandle)

                                Cursor.Current = tblOldMousePointer
                            End If
                        Next lcnt
                        ' All dropped pictures are added in a single call after the loop, not one
                        ' by one.
                        If lcntPictures > 0 Then
                            ' add more than 1 picture
                            Cursor.Current = Cursors.WaitCursor

                            lastItem = Add_Picture(vtStr, xPicture, yPicture, pictTempWidth, pictTempHeight)

                            Cursor.Current = tblOldMousePointer

                            If lastItem <> 0 Then
                                ReDim lcntItemHandle(0 To 1)
                                lcntItemHandle(1) = lastItem
                            End If
                        End If
                    End If

                    ' An upper bound above 0 means at least one handle sits at index 1.
                    If LibGen.UboundLngX(lcntItemHandle) > 0 Then
                        If PauseCyrazoEvents = False Then
                            If fPauseNewUserItemsEvent = False Then
                                RaiseEvent NewUserItems(Me, New NewUserItemsEventArgs(lcntItemHandle))
                            Else
                                fPauseNewUserItemsEvent = False
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End If
End Sub
	
	Function Add_PCX(ByRef sPCXFile As String, ByRef x As Single, ByRef y As Single) As Integer
		'===========================================================================
		'Description:    Add a PCX file to the CYRAZO file
		'Parameters :
		'   sPCXFile        - string            I- File name
		'   x               - single            I- X location to add object
		'   y               - single            I- Y location to add object
		'Returns
		'   lItemH          - long              O- object's handle
		'===========================================================================
		Dim zOrder As Integer
		Dim vItemProperties As Object = Nothing
		Dim iLayer As Short
		Dim nMapMode As Integer
		
		' These defaults are passed unchanged to the full overload: map mode 8, layer -1 and
		' z-order 0.
		nMapMode = 8
		iLayer = -1
		zOrder = 0
		
		Add_PCX = Add_PCX(sPCXFile, x, y, zOrder, vItemProperties, iLayer, nMapMode)
	End Function
	
	Function Add_PCX(ByRef sPCXFile As String, ByRef x As Single, ByRef y As Single, ByRef zOrder As Integer, ByRef vItemProperties As Object, ByRef iLayer As Short, ByRef nMapMode As Integer) As Integer
		'===========================================================================
		'Description:    Add a PCX file to the CYRAZO file
		'Parameters :
		'   sPCXFile        - string            I- File name
		'   x               - single            I- X location to add object
		'   y               - single            I- Y location to add object
		'   iLayer          - integer           I- Layer number
		'Returns
		'   lItemH          - long              O- object's handle
        Const INIT_FILE_COUNT As Integer = 2
        ' arrsFiles is used from index 1, the same convention Add_Picture gets from a drop.
        Dim arrsFiles(INIT_FILE_COUNT - 1) As String
        SetIndex()

        If fStart Then
            If Enabled Then

                Dim frmImage As FrmImageX
                Dim objImageX As cImageX
                Dim fConverted As Boolean

                Dim PictureWidth As Single
                Dim PictureHeight As Single

                If LibFileIO.IsFile(sPCXFile) Then
                    'Erase the temp picture because new file will be drawn
                    EraseZoomFiles()

                    arrsFiles(1) = LibGen.GetTempFile("~gv").Replace("\"c, IO.Path.DirectorySeparatorChar)
                    ' The temporary name is reserved and then its file deleted, so the path is
                    ' free for the converted bitmap.
                    LibFileIO.DeleteFile(arrsFiles(1))

                    frmImage = New FrmImageX
                    frmImage.Picture1.SizeMode = PictureBoxSizeMode.AutoSize

                    objImageX = New cImageX
                    fConverted = objImageX.PCX2BMP(sPCXFile, arrsFiles(1), frmImage.Picture1)
                    ' The converter's own output file is removed, and the picture box image is
                    ' saved to the same path in its place.
                    LibFileIO.DeleteFile(arrsFiles(1))

                    If fConverted Then
                        If Not frmImage.Picture1.Image Is Nothing Then
                            frmImage.Picture1.Image.Save(arrsFiles(1))
                        End If
                    End If

                    ' The image is disposed before the form so the saved file is no longer held by
                    ' it.
                    If frmImage.Picture1.Image IsNot Nothing Then
                        frmImage.Picture1.Image.Dispose()
                    End If

                    frmImage.Dispose()

                    If fConverted Then
                        If GetPictureSize(arrsFiles(1), PictureWidth, PictureHeight) Then

                            ' The picture fills a rectangle from x,y to x plus width and y plus
                            ' height.
                            Add_PCX = Add_Picture(arrsFiles, x, y, x + PictureWidth, y + PictureHeight, zOrder, vItemProperties, iLayer, nMapMode)

                        End If
                    End If
                    ' The temporary file is deleted after Add_Picture returns, so it exists only
                    ' while the picture is being added.
                    LibFileIO.DeleteFile(arrsFiles(1))
                End If
            End If
        End If
    End Function
	
	Function Add_SHP(ByRef sSHPFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
		'=========================================================================
		' Methode		    : Add_SHP
		' Description	: Add a SHP file or an Cyrazo 2D Pattern Object.
		' Return		    : True if successful.
		'=========================================================================
		' Parameters
		'=========================================================================
		' sSHPFile        - string            I- File name
		' x               - single            I- X location to add object
		' y               - single            I- Y location to add object
		' z               - single            I- Z location to add object
		'=========================================================================
		Dim vParts As Object
		vParts = Nothing
		Dim FillPattern As Byte
		Dim FillPatternID As Integer
		Dim iForeColor As Short
		Dim iBackColor As Short
		Dim sPatternFile As String
		Dim iTextWeight As Integer
		Dim lText As Integer
		
		' Layer and scales default to -1; fill values stay at zero and the pattern file at
		' Nothing.
		Dim iLayerNumber As Short = -1
		Dim ScaleX As Short = -1
		Dim ScaleY As Short = -1
		Dim ScaleZ As Short = -1
		Dim vItemHandles As Object = Nothing
		
		Add_SHP = Add_SHP(sSHPFile, x, y, z, vParts, FillPattern, FillPatternID, iForeColor, iBackColor, sPatternFile, iTextWeight, lText, _
			iLayerNumber, ScaleX, ScaleY, ScaleZ, vItemHandles)
	End Function
End Class

' Walks a packed in-memory item buffer and, depending on m_Action, turns each item into XML, draws
' it, counts it, measures its extents or rewrites handle bytes. A caller sets m_Index and
' m_Action, calls BeginAnalyze, passes the buffer and a transform matrix to AnalyzeMemory, then
' calls EndAnalyze and, in action 1, XMLExport to get the built XmlDocument. AnalyzeMemory decodes
' each length-prefixed record into one of the private item structures. It then hands the structure
' to the matching Add* method, which appends an element under the current Drawing node, or to a
' Get*Border method, which widens the shared x_Min..z_Max box. Block items load their own item
' stream and call AnalyzeMemory recursively, with lStack tracking depth and oXMLNodeDrawing
' switched to a Drawing element named after the block.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


''' <summary>
''' Configured through its public fields rather than through constructor arguments; every analysis
''' mode reads from, and some write into, the per-index objects held in prgGlobals.
''' </summary>
Friend Class cAnalyze
	
	''' <summary>
	''' Index into the prgGlobals per-drawing arrays (oProp, oCyrazo, oModSxd, oMemBMP and the
	''' others); a value of zero makes every public method return False or Nothing without doing any
	''' work.
	''' </summary>
	Public m_Index As Integer
	''' <summary>
	''' Selects what AnalyzeMemory does per item: 0 does nothing, 1 builds XML, 2 draws through
	''' oModSxd, 3 at depth 1 only counts, 4 at depth 1 swaps handle bytes, 5 widens the extent box,
	''' and 6 counts items and then subtracts hidden or data items.
	''' </summary>
	Public m_Action As Integer
	''' <summary>
	''' Running count of records whose first flag byte is nonzero, including records inside nested
	''' blocks. The Get*Border methods and the document branch treat the value 1 as the first
	''' measured item and seed the box from it, so an extent pass only seeds correctly when the
	''' count starts at 0.
	''' </summary>
	Public m_MaxItem As Integer
	
	''' <summary>
	''' Lower corner of the extent box built in action 5; it holds meaningful values only after at
	''' least one counted item has been measured.
	''' </summary>
	Public x_Min As Single, y_Min As Single, z_Min As Single
	''' <summary>
	''' Upper corner of the same box; FindMaxMinXYZ receives each maximum before its minimum, so the
	''' argument order matters when calls are added.
	''' </summary>
	Public x_Max As Single, y_Max As Single, z_Max As Single
	
	''' <summary>
	''' Document built in action 1; BeginAnalyze creates it, every Add* method and WriteImage create
	''' their nodes from it, and XMLExport returns it.
	''' </summary>
	Private oXMLDoc As System.Xml.XmlDocument
	''' <summary>
	''' oXMLNodeDrawing is the Drawing element that new items are appended to; while a block is
	''' being expanded it points at the block's own Drawing, and oXMLNodeDrawing1 holds the outer
	''' one so the EndReading step can restore it.
	''' </summary>
	Private oXMLNodeDrawing As System.Xml.XmlNode, oXMLNodeDrawing1 As System.Xml.XmlNode
	''' <summary>
	''' Images element under the root; WriteImage appends image data here, at most once per name and
	''' type pair.
	''' </summary>
	Private oXMLNodeImages As System.Xml.XmlNode
	''' <summary>
	''' Current AnalyzeMemory nesting depth: 1 for the caller's buffer and higher inside block
	''' expansion. Handle attributes, the swap pass and the count-only pass apply only at depth 1,
	''' and any depth above 1 sets MODEL_SPACE for text drawing.
	''' </summary>
	Private lStack As Integer
	
	''' <summary>
	''' Line item as decoded from the buffer: one segment from (x1,y1,z1) to (x2,y2,z2), plus the
	''' common style, layer, key, property and elevation fields that AddLine and GetLineBorder read.
	''' </summary>
	Private Structure ALine
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public x1 As Single
		Public y1 As Single
		Public z1 As Single
		Public x2 As Single
		Public y2 As Single
		Public z2 As Single
	End Structure
	
	''' <summary>
	''' Block insertion: the block name, the insertion point and the item's own 3x3 transform,
	''' written by AddBlock; GetBlockBorder uses only the insertion point.
	''' </summary>
	Private Structure aBlock
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Trans3x3(,) As Single
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public blockname As String
		Public x As Single
		Public y As Single
		Public z As Single
	End Structure
	
	''' <summary>
	''' Curve that prgCurves.IsCurveArc recognised as an arc: start, end and centre points, exported
	''' by AddCurveArc as an Arc element.
	''' </summary>
	Private Structure aCurveArc
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public x1 As Single
		Public y1 As Single
		Public z1 As Single
		Public x2 As Single
		Public y2 As Single
		Public z2 As Single
		Public xc As Single
		Public yc As Single
		Public zc As Single
	End Structure
	
	''' <summary>
	''' Item without geometry, holding only handle, layer, key and properties; only action 1 records
	''' it.
	''' </summary>
	Private Structure aData
		Public Handle As Integer
		Public Layer As Byte
		Public Key As String
		Public Properties() As String
	End Structure
	
	''' <summary>
	''' Rich text box: anchor point, page width, font size and number, its transform, and the text
	''' taken from the coordinate memory store.
	''' </summary>
	Private Structure aDocument
		Public Handle As Integer
		Public Key As String
		Public Trans3x3(,) As Single
		Public Properties() As String
		Public Layer As Byte
		Public color As Byte
		Public Width As Byte
		Public style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public Text As String
		Public x As Single
		Public y As Single
		Public z As Single
		Public BoxPageWidth As Single
		Public FontSize As Single
		Public FontNumber As Short
	End Structure
	
	''' <summary>
	''' Ellipse with centre, radii aR and bR and its own transform; GetEllipseBorder boxes it from
	''' centre and radii.
	''' </summary>
	Private Structure aEllipse
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Trans3x3(,) As Single
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public x As Single
		Public y As Single
		Public z As Single
		Public aR As Single
		Public bR As Single
	End Structure
	
	''' <summary>
	''' Single point item with the common style fields.
	''' </summary>
	Private Structure aPoint
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public x As Single
		Public y As Single
		Public z As Single
	End Structure
	
	''' <summary>
	''' Set of segments stored as six parallel arrays; segment i runs from (x1(i),y1(i),z1(i)) to
	''' (x2(i),y2(i),z2(i)), and every reader starts at index 1, leaving element 0 unused.
	''' </summary>
	Private Structure aPolyLine
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public x1() As Single
		Public y1() As Single
		Public z1() As Single
		Public x2() As Single
		Public y2() As Single
		Public z2() As Single
	End Structure
	
	''' <summary>
	''' Filled shape: vertex arrays read from index 1, fill settings in ShapeT and the shape kind in
	''' ShapeType, all written out by AddShape.
	''' </summary>
	Private Structure aShape
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public x() As Single
		Public y() As Single
		Public z() As Single
		Public ShapeT As CyrazoFill_t
		Public ShapeType As CyrazoShapeType
	End Structure
	
	''' <summary>
	''' Single text item with font flags, charset, height and width, and the transform read together
	''' with its parameters.
	''' </summary>
	Private Structure aText
		Public Handle As Integer
		Public zOrder As Integer
		Public Key As String
		Public Trans3x3(,) As Single
		Public Properties() As String
		Public Layer As Byte
		Public Color As Byte
		Public Width As Byte
		Public Style As Byte
		Public Elevation3D As Single
		Public Height3D As Single
		Public Text As String
		Public FontNumber As Byte
		Public Italic As Boolean
		Public Underline As Boolean
		Public StrikeOut As Boolean
		Public Bold As Boolean
		Public CharSet As Integer
		Public x As Single
		Public y As Single
		Public z As Single
		Public Height As Single
		Public TextWidth As Single
	End Structure
	
	''' <summary>
	''' Format version written into the Version attribute of the General element.
	''' </summary>
	Private Const c_CurVersion As String = "1.0"
	
	''' <summary>
	''' Prepares a pass. For action 1 it builds the XML skeleton (declaration, comment, General,
	''' Layers, Colors, LineStyles, Fonts, Images, and Drawings with one MainDrawing element) and
	''' leaves oXMLNodeDrawing and oXMLNodeImages pointing into it; for action 2 it starts the shape
	''' recorder when shape z-order is on. It returns False when m_Index or m_Action is 0, True
	''' otherwise.
	''' </summary>
	Public Function BeginAnalyze() As Boolean
		
		Dim oXMLProcInstr As XmlNode
		Dim oXMLRoot As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLNodeTypes As XmlNode
		Dim oXMLNodeType As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLComment As XmlComment
		
		' Both checks leave before the return value is assigned, so the function returns False.
		If m_Index = 0 Then Exit Function
		If m_Action = 0 Then Exit Function
		If m_Action = 1 Then
			' A new document is created on every action 1 call, replacing any document the
			' instance held from an earlier pass.
			oXMLDoc = New System.Xml.XmlDocument
			' The encoding pseudo-attribute is added only when the properties object supplies an
			' encoding; otherwise the declaration carries only the version.
			If prgGlobals.oProp(m_Index).XMLencoding <> vbNullString Then
				oXMLProcInstr = oXMLDoc.CreateProcessingInstruction("xml", " version='1.0' encoding='" & prgGlobals.oProp(m_Index).XMLencoding & "'")
			Else
				oXMLProcInstr = oXMLDoc.CreateProcessingInstruction("xml", " version='1.0'")
			End If
			oXMLDoc.AppendChild(oXMLProcInstr)
			
			' InsertBefore with Nothing as the reference node appends at the end, so the comment
			' follows the declaration; every later InsertBefore(…, Nothing) in the class appends
			' in the same way.
			oXMLComment = oXMLDoc.CreateComment("Created by CYRAZO.DLL (http://www.vendor.example)")
			oXMLDoc.InsertBefore(oXMLComment, Nothing)
			
			oXMLRoot = oXMLDoc.CreateElement("CYRAZO")
			' InsertBefore returns the inserted node, so oXMLRoot still refers to the root element
			' after the assignment.
			oXMLRoot = oXMLDoc.InsertBefore(oXMLRoot, Nothing)
			
			oXMLNode = oXMLDoc.CreateElement("General")
			oXMLRoot.InsertBefore(oXMLNode, Nothing)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("Version")
			oXMLAttrib.Value = c_CurVersion
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("Date")
			' DateString and TimeString give the local date and time as strings at the moment of
			' the call.
			oXMLAttrib.Value = DateString
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("Time")
			oXMLAttrib.Value = TimeString
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			' The node is already the root's only child; inserting an existing child again moves
			' it to the end, which here leaves it where it is.
			oXMLRoot.InsertBefore(oXMLNode, Nothing)
			
			Dim Layers() As String
			Dim LayerStatus() As Short
			Dim LayerCount As Short
			Dim j As Integer
			
			' GetLayers fills both arrays and returns the count; entries are read from index 0, so
			' Index attributes are zero-based: with 3 layers the elements get Index 0, 1 and 2.
			LayerCount = prgGlobals.oProp(m_Index).GetLayers(Layers, LayerStatus)
			oXMLNodeTypes = oXMLDoc.CreateElement("Layers")
			For j = 1 To LayerCount
				oXMLNodeType = oXMLDoc.CreateElement("Layer")
				oXMLAttrib = oXMLDoc.CreateAttribute("Index")
				' VB6.Format of a whole number gives its plain digits, so Index values contain no
				' grouping or decimals.
				oXMLAttrib.Value = VB6.Format(j - 1)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Name")
				oXMLAttrib.Value = XmlString(Layers(j - 1))
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Status")
				' With Option Strict Off the numeric status is converted to its string form on
				' assignment; the same implicit conversion is used for every numeric attribute in
				' the class that does not go through ValToXML or VB6.Format.
				oXMLAttrib.Value = LayerStatus(j - 1)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLNodeTypes.InsertBefore(oXMLNodeType, Nothing)
			Next 
			oXMLRoot.InsertBefore(oXMLNodeTypes, Nothing)
			
			Dim ColorCount As Short
			Dim Palette() As Integer
			
			' The palette is read zero-based in the same way as the layers, and each RGB value is
			' written as a plain integer.
			ColorCount = prgGlobals.oProp(m_Index).GetPalette(Palette)
			oXMLNodeTypes = oXMLDoc.CreateElement("Colors")
			For j = 1 To ColorCount
				oXMLNodeType = oXMLDoc.CreateElement("Color")
				oXMLAttrib = oXMLDoc.CreateAttribute("Index")
				oXMLAttrib.Value = VB6.Format(j - 1)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("RGB")
				oXMLAttrib.Value = Palette(j - 1)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLNodeTypes.InsertBefore(oXMLNodeType, Nothing)
			Next 
			oXMLRoot.InsertBefore(oXMLNodeTypes, Nothing)
			
			Dim LineStyles As Integer
			Dim LineStyle() As String
			
			' Unlike the layer and palette calls, this return value is used as the highest index:
			' the loop below runs from 0 to LineStyles inclusive, so a return of 4 produces five
			' LineStyle elements.
			LineStyles = prgGlobals.oProp(m_Index).GetLineStyles(LineStyle)
			oXMLNodeTypes = oXMLDoc.CreateElement("LineStyles")
			oXMLAttrib = oXMLDoc.CreateAttribute("LineStyleScale")
			' The scale goes through ValToXML, as every Single written into the document does.
			oXMLAttrib.Value = ValToXML(prgGlobals.oProp(m_Index).LineStyleScale)
			oXMLNodeTypes.Attributes.SetNamedItem(oXMLAttrib)
			' The LineStyles element is appended before its children are built; the second
			' insertion after the loop moves it to the end, where it already is.
			oXMLRoot.InsertBefore(oXMLNodeTypes, Nothing)
			
			
			For j = 0 To LineStyles
				oXMLNodeType = oXMLDoc.CreateElement("LineStyle")
				oXMLAttrib = oXMLDoc.CreateAttribute("Index")
				oXMLAttrib.Value = VB6.Format(j)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Style")
				' Index 0 is always written as CONTINUOUS, overwriting whatever GetLineStyles put
				' into that slot.
				If j = 0 Then LineStyle(j) = "CONTINUOUS"
				oXMLAttrib.Value = LineStyle(j)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLNodeTypes.InsertBefore(oXMLNodeType, Nothing)
			Next 
			oXMLRoot.InsertBefore(oXMLNodeTypes, Nothing)
			
			Dim FontCount As Short
			Dim Font() As String
			Dim Charset() As Integer
			
			' Fonts are read from index 1, unlike layers and colours, so the Index attribute here
			' is one-based.
			FontCount = prgGlobals.oProp(m_Index).GetFonts(Font, Charset)
			oXMLNodeTypes = oXMLDoc.CreateElement("Fonts")
			For j = 1 To FontCount
				' A charset of -1 marks an entry that takes the default font name and charset from
				' the properties object instead of its own.
				If Charset(j) = - 1 Then
					Charset(j) = prgGlobals.oProp(m_Index).FontCharset
					Font(j) = prgGlobals.oProp(m_Index).FontName
				End If
				
				oXMLNodeType = oXMLDoc.CreateElement("Font")
				oXMLAttrib = oXMLDoc.CreateAttribute("Index")
				oXMLAttrib.Value = VB6.Format(j)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Name")
				oXMLAttrib.Value = XmlString(Font(j))
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("CharSet")
				oXMLAttrib.Value = Charset(j)
				oXMLNodeType.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLNodeTypes.InsertBefore(oXMLNodeType, Nothing)
			Next 
			oXMLRoot.InsertBefore(oXMLNodeTypes, Nothing)
			
			' Kept in a field so WriteImage can append images found while the drawing items are
			' analysed later.
			oXMLNodeImages = oXMLDoc.CreateElement("Images")
			oXMLRoot.InsertBefore(oXMLNodeImages, Nothing)
			
			' Drawings carries the overall extents of the drawing, read from the oCyrazo object
			' for this index.
			oXMLNode = oXMLDoc.CreateElement("Drawings")
			oXMLAttrib = oXMLDoc.CreateAttribute("xMin")
			oXMLAttrib.Value = ValToXML(prgGlobals.oCyrazo(m_Index).xMin)
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("yMin")
			oXMLAttrib.Value = ValToXML(prgGlobals.oCyrazo(m_Index).yMin)
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("zMin")
			oXMLAttrib.Value = ValToXML(prgGlobals.oCyrazo(m_Index).zMin)
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("xMax")
			oXMLAttrib.Value = ValToXML(prgGlobals.oCyrazo(m_Index).xMax)
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("yMax")
			oXMLAttrib.Value = ValToXML(prgGlobals.oCyrazo(m_Index).yMax)
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("zMax")
			oXMLAttrib.Value = ValToXML(prgGlobals.oCyrazo(m_Index).zMax)
			oXMLNode.Attributes.SetNamedItem(oXMLAttrib)
			
			' oXMLNodeTypes still refers to the Fonts element, so this moves Fonts to the end,
			' after Images; Drawings is then appended after it.
			oXMLRoot.InsertBefore(oXMLNodeTypes, Nothing)
			
			oXMLRoot.InsertBefore(oXMLNode, Nothing)
			
			
			' MainDrawing is the first target of the Add* methods; block expansion adds sibling
			' Drawing elements under the same Drawings parent.
			oXMLNodeDrawing = oXMLDoc.CreateElement("Drawing")
			oXMLNode.InsertBefore(oXMLNodeDrawing, Nothing)
			
			oXMLAttrib = oXMLDoc.CreateAttribute("Name")
			oXMLAttrib.Value = "MainDrawing"
			oXMLNodeDrawing.Attributes.SetNamedItem(oXMLAttrib)
			
			' Only the local references are cleared; the nodes remain in the document.
			oXMLRoot = Nothing
			oXMLNodeTypes = Nothing
			oXMLAttrib = Nothing
			oXMLNode = Nothing
			oXMLNodeType = Nothing
			oXMLAttrib = Nothing
		ElseIf m_Action = 2 Then 
			' The recorder is started only in drawing mode with shape z-order on; EndAnalyze
			' finishes it under the same condition, so the two calls need to run with the same
			' settings in place.
			If prgGlobals.oProp(m_Index).ShapeZorderOn Then
				prgGlobals.oDim(m_Index).StartShapeRecorder()
			End If
		End If
		' Reached for every nonzero action, including those with no setup step of their own.
		BeginAnalyze = True
		
	End Function
	
	
	''' <summary>
	''' Closes a pass: in action 1 it only checks that a document exists, in action 2 it finishes
	''' the shape recorder that BeginAnalyze started. It returns False when m_Index or m_Action is 0
	''' or when action 1 has no document.
	''' </summary>
	Public Function EndAnalyze() As Boolean
		If m_Index = 0 Then Exit Function
		If m_Action = 0 Then Exit Function
		If m_Action = 1 Then
			If oXMLDoc Is Nothing Then Exit Function
		ElseIf m_Action = 2 Then 
			If prgGlobals.oProp(m_Index).ShapeZorderOn Then
				prgGlobals.oDim(m_Index).FinishShapeRecorder()
			End If
		End If
		EndAnalyze = True
	End Function
	
	''' <summary>
	''' Walks the buffer mem, whose records each begin with a 16-bit length, and handles every
	''' record whose first flag byte is set, or every record in action 4, according to m_Action.
	''' mat3x3 is the transform applied when drawing; for a block item the method reads the block's
	''' own item stream and calls itself with a combined matrix. It returns True when the walk
	''' finishes and False when the entry checks fail.
	''' </summary>
	Public Function AnalyzeMemory(ByRef mem() As Short, ByRef mat3x3(,) As Single) As Boolean
		' Any runtime error jumps to Error_Renamed, which resumes at the statement after the
		' failing one, so a failing step is skipped and the walk carries on with whatever values
		' the variables hold at that point.
		On Error GoTo Error_Renamed
		If m_Index = 0 Then Exit Function
		If m_Action = 0 Then Exit Function
		' Action 1 needs the document and a current Drawing node from BeginAnalyze; the other
		' actions do not touch them.
		If m_Action = 1 Then
			If oXMLDoc Is Nothing Then Exit Function
			If oXMLNodeDrawing Is Nothing Then Exit Function
		End If
		
		Dim keepMat(,) As Single
		Dim savedMat(,) As Single
		Dim idxDataId As Short
		Dim iArraySize As Short
		Dim sExternalId As String
		Dim DataId As String
		Dim buffer() As Byte
		Dim x1() As Single
		Dim y1() As Single
		Dim z1() As Single
		Dim x2() As Single
		Dim y2() As Single
		Dim z2() As Single
		Dim aData2() As Byte
		Dim fnOffsetX As Short
		Dim fnOffsetY As Short
		Dim sKey As String
		Dim idx_polyhedric As Short
		Dim idxBlockData As Short
		Dim nLinks As Short
		Dim idxFlag1 As Short
		Dim idxSymbol As Short
		Dim idxFlag2 As Short
		Dim idxData As Short
		Dim fnKeepVal1 As Short
		Dim fnKeepVal2 As Short
		Dim fnKeepVal4 As Short
		Dim idxTemp As Short
		Dim destSeg As Short
		Dim destOff As Short
		Dim srcSeg As Short
		Dim srcOff As Short
		Dim TheProperty() As String
		Dim LayerTabIndex As Short
		Dim NoDim3d As Short
		Dim lModulus As Short
		Dim lSimFlag As Short
		Dim lSxdColor As Short
		Dim sInfoData As String
		Dim aOriginal_t As Win.XFORM
		Dim lType As Short
		Dim lLayer As Short
		Dim lColor As Short
		Dim lWidth As Short
		Dim lStyle As Short
		Dim lHandle As Integer
		Dim idxShape As Short
		Dim aShape_t As CyrazoFill_t
		Dim aShapeType As CyrazoShapeType
		Dim shapeX() As Single
		Dim shapeY() As Single
		Dim shapeZ() As Single
		Dim iDrawFlag As Short
		Dim sText As String
		Dim GetBlock As String
		Dim linedetect As String
		Dim sParam As String
		Dim iParamMode As Short
		Dim flagtransform As Short
		Dim fnWidthText As Single
		Dim prefont As Single
		Dim fnTextHeight As Single
		Dim fnTextX As Single
		Dim fnTextY As Single
		Dim temp As String
		Dim mystring As String
		Dim blockLibLen As Single
		Dim lsim As Short
		Dim PolyLineXYZ_0() As Single
		Dim MODEL_SPACE As Short
		Dim fnFlagValue As Short
		Dim subSeg As Short
		Dim subOff As Short
		Dim lBlen As Integer
		Dim lPolyhedric0 As Integer
		Dim keepdat() As Byte
		Dim a_len As Short
		Dim fnfile As Short
		Dim filesize As Single
		Dim LineData As String
		Dim oXMLParentNode As XmlNode
		Dim oXMLNameAttrib As XmlNode
		Dim lnr As Short
		Dim xx() As Single
		Dim yy() As Single
		Dim zz() As Single
		Dim xa() As Single
		Dim ya() As Single
		Dim za() As Single
		Dim xb() As Single
		Dim yb() As Single
		Dim zb() As Single
		Dim sCurveKey As String
		Dim CenterX As Single
		Dim CenterY As Single
		Dim CenterZ As Single
		Dim arcX1 As Single
		Dim arcY1 As Single
		Dim arcZ1 As Single
		Dim arcX2 As Single
		Dim arcY2 As Single
		Dim arcZ2 As Single
		Dim sCoord As String
		Dim sDocumentText As String
		
		Dim UoLen As Short
		Dim StartX As Short
		Dim OldModulus As Short
		Dim CONSTANT0 As Short
		Dim CONSTANT1 As Short
		Dim CONSTANT2 As Short
		Dim CONSTANT3 As Short
		Dim ColorIndexLen As Short
		Dim ItemLenLen As Short
		Dim ColorTabIndex As Short
		Dim DataBeginIndex As Short
		Dim strucLen As Short
		Dim LINK_DIM As Short
		Dim PropLinkL As Short
		Dim oKeyLen As Short
		Dim iItemPtr As Short
		Dim lBlockParamLen As Short
		Dim b1strlen As Short
		Dim b4strlen As Short
		
		Dim fn_bSuccess As Boolean
		Dim aType As CyrazoItemType
		Dim idxZet As Short
		Dim lPolyhedric As Short
		Dim i As Integer
		Dim idx As Integer
		Dim iPropertyCount As Short
		Dim iCount As Integer
		Dim iPropertyOffset As Short
		Dim iPropertyStart As Short
		Dim propPos As Single
		Dim propLen As Single
		Dim nShapeData As Short
		Dim lStrLen As Single
		Dim lStrPos As Single
		Dim fastText As Short
		' Indices 0 to 3 in both dimensions; the text, block and document code fills rows and
		' columns 1 to 3.
		Dim mat4x4(3, 3) As Single
		Dim bit32 As Short
		Dim aText_t As CyrazoText_t
		Dim AvCoord(3) As Single
		' Receives copied coordinate bytes as Singles from element 1 on; for lines and points the
		' 24 bytes fill elements 1 to 6, the two endpoints.
		Dim aCoord(6) As Single
		Dim vecA(3) As Single
		Dim vecB(3) As Single
		Dim vecC(3) As Single
		Dim vecD(3) As Single
		Dim vecE(3) As Single
		Dim vecF(3) As Single
		Dim vecG(3) As Single
		Dim iImage As Integer
		Dim lvmax As Short
		Dim fn_bBlockInMem As Boolean
		Dim sBlockKey As String
		Dim AsmResults As Object
		Dim iLine As Short
		Dim openPos As Single
		Dim openMode As Single
		Dim openFlag As Single
		Dim NDataLen As Short
		Dim virup As Single
		Dim streamPos As Integer
		Dim lineNo As Single
		Dim readPos As Single
		Dim headLen As Single
		Dim flag3D As Boolean
		Dim itmPoint As aPoint
		Dim itmLine As ALine
		Dim itmPolyLine As aPolyLine
		Dim itmText As aText
		Dim itmData As aData
		Dim itmShape As aShape
		Dim itmEllipse As aEllipse
		Dim itmBlock As aBlock
		Dim itmCurveArc As aCurveArc
		Dim itmDocument As aDocument
		Dim iChar As Integer
		Dim LineId As String
		Dim idxSymbolAsc As Short
		Dim kAscii As Short
		Dim docPageWidth As Single
		Dim docFontSize As Single
		Dim iRow As Short
		Dim iCol As Short
		Dim OffsLen As Short
		' A new rich text helper is created for each call, including each recursive call.
		Dim cText As New cRichText
		Dim docXMin As Single
		Dim docYMin As Single
		Dim docXMax As Single
		Dim docYMax As Single
		Dim iStructIndex As Integer
		Dim lByteIndex As Short
		Dim fTemp As Single
		Dim sTemp As String
		Dim lAddr As Integer
		Dim lByteCount As Integer
		
		' Depth counter for recursion through block items; it is decremented again before the
		' normal return.
		lStack = lStack + 1
		' Fixed offsets and lengths into the record layout, handed to the byte helpers below; they
		' are assigned afresh on every call, including recursive ones.
		UoLen = 91
		StartX = 22
		OldModulus = 24
		CONSTANT0 = 0
		CONSTANT1 = 1
		CONSTANT2 = 2
		CONSTANT3 = 3
		ColorIndexLen = 5
		ItemLenLen = 8
		ColorTabIndex = 9
		DataBeginIndex = 24
		strucLen = 12
		LINK_DIM = 94
		PropLinkL = 130
		oKeyLen = 46
		iItemPtr = 1
		lBlockParamLen = 68
		b1strlen = 1
		b4strlen = 2
		' Nested calls pass MODEL_SPACE = 1 to SxdText; at depth 1 it keeps its default of 0.
		If lStack > 1 Then
			MODEL_SPACE = 1
		End If
		' Transformation in drawing mode is applied only when ArrayHasTrans reports that the
		' matrix carries one, so a matrix without a transform leaves coordinates untouched.
		flag3D = prgSxd4.ArrayHasTrans(mat3x3)
		' VarPtr gives the address of mem(0), which SegofDynar splits into the fnOffsetX/fnOffsetY
		' pair that the byte helpers take.
		iStructIndex = VarPtr(mem, 0)
		Call SegofDynar(iStructIndex, fnOffsetX, fnOffsetY)
		' In drawing mode ResetDrawPos is applied to the buffer once before the walk begins.
		If m_Action = 2 Then
			Call ResetDrawPos(fnOffsetX, fnOffsetY, CONSTANT2, 1)
		End If
		' Seeded with 1 so the loop is entered; each pass reads the record length at iItemPtr, and
		' a length of zero ends the walk.
		lPolyhedric = 1
		While lPolyhedric <> 0
			iStructIndex = VarPtr(mem, 0)
			Call SegofDynar(iStructIndex, fnOffsetX, fnOffsetY)
			' Reads the 16-bit length of the record starting at iItemPtr; the first record starts
			' at offset 1.
			Call WordGetMidArr(fnOffsetX, fnOffsetY, iItemPtr, lPolyhedric)
			If lPolyhedric <> 0 Then
				' Record layout relative to iItemPtr: the header starts two bytes in, the flag
				' bytes lie one and three bytes past the header start, and coordinate data starts
				' OldModulus (24) bytes in. For a record at offset 1 that gives idx_polyhedric 3,
				' flags at 4 and 6, and data from 25.
				Call AddInteger(idx_polyhedric, iItemPtr, b4strlen)
				
				idxZet = idx_polyhedric
				Call AddInteger(idxFlag1, idx_polyhedric, CONSTANT1)
				Call AddInteger(idxFlag2, idx_polyhedric, CONSTANT3)
				
				Call AddInteger(fnKeepVal4, iItemPtr, OldModulus)
				
				Call ByteGetMidArr(fnOffsetX, fnOffsetY, idxFlag1, fnKeepVal1)
				Call ByteGetMidArr(fnOffsetX, fnOffsetY, idxFlag2, fnKeepVal2)
				
				' A record is processed when its first flag byte is nonzero; action 4 processes
				' every record so that it can both set and clear that flag.
				If fnKeepVal1 <> 0 Or m_Action = 4 Then
					If fnKeepVal1 <> 0 Then
						' Only records with the flag set are counted, including those inside
						' nested blocks.
						m_MaxItem = m_MaxItem + 1
					End If
					
					' Action 3 at depth 1 needs only the count, so the rest of the record is
					' skipped.
					If (m_Action = 3) And (lStack = 1) Then
						GoTo NextFile
					End If
					
					iStructIndex = VarPtr(mem, 0)
					Call SegofDynar(iStructIndex, fnOffsetX, fnOffsetY)
					' AsmSxdVal and AsmAscGetDrawVals decode the record header into type, layer,
					' colour, width, style and handle.
					Call AsmSxdVal(idx_polyhedric, LayerTabIndex, NoDim3d, lModulus, ColorIndexLen, lSimFlag, lSxdColor, ItemLenLen, ColorTabIndex)
					Call AsmAscGetDrawVals(300, fnOffsetX, fnOffsetY, ColorIndexLen, lType, lLayer, lColor, lWidth, lStyle, lHandle)
					
					' The raw type becomes a CyrazoItemType; the codes 10 and 12 are compared as
					' plain numbers further down.
					aType = CType(lType, CyrazoItemType)
					If m_Action = 6 Then
						' Action 6 keeps in the count only items that are neither on a layer with
						' bit 1 or bit 2 of LayerOffVal set nor of Data type; the others are
						' subtracted again, and no further work is done for any item in this mode.
						If (prgGlobals.oModSxd(m_Index).LayerOffVal(lLayer) And 1) = 1 Or (prgGlobals.oModSxd(m_Index).LayerOffVal(lLayer) And 2) = 2 Or aType = CyrazoItemType.Data_i Then
							m_MaxItem = m_MaxItem - 1
						End If
						GoTo NextFile
					ElseIf m_Action = 2 Then 
						' Items on layers with bit 1 of LayerOffVal set are not drawn.
						If (prgGlobals.oModSxd(m_Index).LayerOffVal(lLayer) And 1) = 1 Then
							GoTo NextFile
						End If
					ElseIf (m_Action = 4) And (lStack = 1) Then 
						' Swap pass at depth 1: the item holding the first swap handle gets the
						' first three characters of the second handle's string written into its
						' header and its flag byte cleared; the item holding the second handle
						' gets the first handle's characters and its flag set to 1. SwapHandleCnt
						' counts each rewritten item.
						If lHandle = prgGlobals.oDirect(m_Index).SwapHandle1 Then
							iStructIndex = prgGlobals.oDirect(m_Index).SwapHandle2
							LineId = prgGlobals.oHandle(m_Index).sHandle(iStructIndex)
							For iChar = 1 To 3
								' Character iChar goes to offset ColorTabIndex + iChar + 9, so the
								' three characters fill the three bytes that follow ColorTabIndex
								' + 9.
								fTemp = Fnr(ColorTabIndex) + iChar + 9
								idxSymbolAsc = Fni(fTemp)
								sTemp = Mid(LineId, iChar, 1)
								kAscii = LibMath.Asc(sTemp)
								Call WriteInSxd(lnr, fnOffsetX, fnOffsetY, idxSymbolAsc, kAscii)
							Next iChar
							prgGlobals.oDirect(m_Index).SwapHandleCnt = prgGlobals.oDirect(m_Index).SwapHandleCnt + 1
							
							Call BytePutMidArr(fnOffsetX, fnOffsetY, idxFlag1, 0)
							
						ElseIf lHandle = prgGlobals.oDirect(m_Index).SwapHandle2 Then 
							iStructIndex = prgGlobals.oDirect(m_Index).SwapHandle1
							LineId = prgGlobals.oHandle(m_Index).sHandle(iStructIndex)
							For iChar = 1 To 3
								fTemp = Fnr(ColorTabIndex) + iChar + 9
								idxSymbolAsc = Fni(fTemp)
								sTemp = Mid(LineId, iChar, 1)
								kAscii = LibMath.Asc(sTemp)
								Call WriteInSxd(lnr, fnOffsetX, fnOffsetY, idxSymbolAsc, kAscii)
							Next iChar
							prgGlobals.oDirect(m_Index).SwapHandleCnt = prgGlobals.oDirect(m_Index).SwapHandleCnt + 1
							
							Call BytePutMidArr(fnOffsetX, fnOffsetY, idxFlag1, b1strlen)
							
						End If
						' Every record in the swap pass ends here, whether or not its handle
						' matched.
						GoTo NextFile
					End If
					
					
					' Only the XML and extent modes need the key and the elevation values; Zet3d
					' fills AvCoord, whose elements 1 and 2 become Elevation3D and Height3D of
					' every item.
					If m_Action = 1 Or m_Action = 5 Then
						sKey = prgGlobals.oHandle(m_Index).oKeys.GetHandleKey(lHandle)
						Call prgGlobals.oModCyrazo(m_Index).Zet3d(fnOffsetX, fnOffsetY, idxZet, StartX, strucLen, b1strlen, AvCoord, lsim)
					End If
					
					' idxSymbol ends on the last byte of the record, iItemPtr + length - 1: for a
					' record at offset 1 with length 100 it becomes 100.
					fTemp = Fnr(lPolyhedric) - Fnr(b1strlen)
					lByteIndex = Fni(fTemp)
					Call AddInteger(idxSymbol, iItemPtr, lByteIndex)
					
					' Properties of the item
					If prgGlobals.oDim(m_Index).Properties_On Then
						' Properties are stored backwards from the end of the record: a 16-bit
						' length word in the last two bytes, its text just before it, then the
						' next length word, and so on until a length of 0. Stepping back two bytes
						' puts idxSymbol on the first length word.
						fTemp = Fnr(idxSymbol) - Fnr(b4strlen)
						idxSymbol = Fni(fTemp)
						iPropertyCount = 1
						iCount = 0
						' The loop ends on the first length word that is zero or negative;
						' properties are therefore collected last-stored first.
						While iPropertyCount > 0
							iPropertyOffset = idxSymbol
							Call WordGetMidArr(fnOffsetX, fnOffsetY, iPropertyOffset, iPropertyCount)
							
							If iPropertyCount > 0 Then
								If m_Action = 1 Or m_Action = 5 Then
									iCount = iCount + 1
									If iCount = 1 Then
										' Slot 0 is never filled; properties start at index 1, and
										' the array grows beyond its first 10 slots only when more
										' are found.
										ReDim TheProperty(10)
									End If
									If iCount > 10 Then ReDim Preserve TheProperty(iCount)
									' Worked example: a length word at offset 100 holding 6 moves
									' idxSymbol to 100 - 6 = 94 and then to 92, where the next
									' length word is read.
									fTemp = Fnr(idxSymbol) - Fnr(iPropertyCount)
									idxSymbol = Fni(fTemp)
									fTemp = Fnr(idxSymbol) - Fnr(b4strlen)
									idxSymbol = Fni(fTemp)
									fTemp = Fnr(iPropertyOffset) - Fnr(iPropertyCount)
									iPropertyStart = Fni(fTemp)
									' For the same example the text is read from offset 95 for 5
									' bytes (offsets 95 to 99); byte 94 is not part of the
									' returned string.
									propPos = Fnr(iPropertyStart) + 1
									propLen = Fnr(iPropertyCount) - 1
									If propLen > 0 Then
										TheProperty(iCount) = New String(CChar(LibMath.Chr(0)), CInt(propLen))
										Call ApoArrString(mem, propPos, propLen, TheProperty(iCount))
									Else
										TheProperty(iCount) = vbNullString
									End If
								Else
									' The other modes still walk the list so that idxSymbol ends
									' on the zero length word closing the property list, which the
									' polyline branch uses as the end of its coordinate data.
									fTemp = Fnr(idxSymbol) - Fnr(iPropertyCount) - Fnr(b4strlen)
									idxSymbol = Fni(fTemp)
								End If
							End If
						End While 
						If m_Action = 1 Or m_Action = 5 Then
							If iCount = 0 Then
								' With no properties the array is reduced to the single unused
								' slot 0, so the Add* loops over 1 To UboundStrX write no Property
								' elements.
								If UboundStrX(TheProperty) <> 0 Then
									ReDim TheProperty(0)
								End If
							Else
								' Trims the array to exactly iCount entries above slot 0.
								ReDim Preserve TheProperty(iCount)
							End If
						End If
					End If
					
					' Data address
					If aType = CyrazoItemType.Polyline_i Then
						' Polyline coordinates run from the data start to idxSymbol, 24 bytes (six
						' Singles) per segment; with Option Strict Off the quotient is rounded
						' into the Short. For 72 bytes of coordinates, nLinks is 3 and lvmax is
						' 72.
						fTemp = Fnr(idxSymbol) - Fnr(fnKeepVal4)
						nLinks = Fni(fTemp) / DataBeginIndex 'number of links
						fTemp = Fnr(nLinks) * Fnr(DataBeginIndex)
						lvmax = Fni(fTemp)
						' lvmax bytes are copied into the array from element 1 on, so segment k
						' occupies elements 6k-5 to 6k; segment 2 of the example uses elements 7
						' to 12.
						ReDim PolyLineXYZ_0(lvmax)
						iStructIndex = VarPtr(PolyLineXYZ_0, 1)
						Call ptr86(destSeg, destOff, iStructIndex)
						lByteIndex = -b1strlen
						Call AddInteger(idxData, fnKeepVal4, lByteIndex)
						Call AddToOffset(fnOffsetX, fnOffsetY, idxData, srcSeg, srcOff)
						Call MoveBytes(lvmax, srcSeg, srcOff, destSeg, destOff, 0)
					Else 
						' The other types copy into aCoord from element 1; the copy itself happens
						' in each type's branch, because only some types read this area.
						iStructIndex = VarPtr(aCoord, 1)
						Call ptr86(destSeg, destOff, iStructIndex)
						lByteIndex = -b1strlen
						Call AddInteger(idxData, fnKeepVal4, lByteIndex)
						Call AddToOffset(fnOffsetX, fnOffsetY, idxData, srcSeg, srcOff)
					End If
					
					If aType = CyrazoItemType.Polyline_i Then
						If m_Action = 1 Or m_Action = 5 Then
							ReDim x1(nLinks)
							ReDim y1(nLinks)
							ReDim z1(nLinks)
							ReDim x2(nLinks)
							ReDim y2(nLinks)
							ReDim z2(nLinks)
							idx = 0
							' Unpacks six Singles per segment into arrays sized nLinks, with
							' element 0 unused as aPolyLine expects.
							For i = 1 To nLinks
								x1(i) = PolyLineXYZ_0(idx + 1)
								y1(i) = PolyLineXYZ_0(idx + 2)
								z1(i) = PolyLineXYZ_0(idx + 3)
								x2(i) = PolyLineXYZ_0(idx + 4)
								y2(i) = PolyLineXYZ_0(idx + 5)
								z2(i) = PolyLineXYZ_0(idx + 6)
								idx = idx + 6
							Next i
							itmPolyLine.Color = lColor
							itmPolyLine.Handle = lHandle
							itmPolyLine.Layer = lLayer
							itmPolyLine.Style = lStyle
							itmPolyLine.Width = lWidth
							itmPolyLine.x1 = VB6.CopyArray(x1)
							itmPolyLine.y1 = VB6.CopyArray(y1)
							itmPolyLine.z1 = VB6.CopyArray(z1)
							itmPolyLine.x2 = VB6.CopyArray(x2)
							itmPolyLine.y2 = VB6.CopyArray(y2)
							itmPolyLine.z2 = VB6.CopyArray(z2)
							itmPolyLine.zOrder = 0
							itmPolyLine.Key = sKey
							itmPolyLine.Properties = VB6.CopyArray(TheProperty)
							itmPolyLine.Elevation3D = AvCoord(1)
							itmPolyLine.Height3D = AvCoord(2)
							' Action 1 appends XML and action 5 widens the box; the same split is
							' used for every item type below.
							If m_Action = 1 Then
								Call AddPolyLine(itmPolyLine)
							ElseIf m_Action = 5 Then 
								Call GetPolyLineBorder(itmPolyLine)
							End If
						ElseIf m_Action = 2 Then 
							' Drawing mode transforms only x and y of each end through mat3x3 and
							' draws each segment with SxdLineEx; z takes no part in drawing.
							idx = 0
							For iLine = 1 To nLinks
								If flag3D Then
									Call Transform2xy(PolyLineXYZ_0(idx + 1), PolyLineXYZ_0(idx + 2), mat3x3)
									Call Transform2xy(PolyLineXYZ_0(idx + 4), PolyLineXYZ_0(idx + 5), mat3x3)
								End If
								Call prgGlobals.oModSxd(m_Index).SxdLineEx(PolyLineXYZ_0(idx + 1), PolyLineXYZ_0(idx + 2), PolyLineXYZ_0(idx + 4), PolyLineXYZ_0(idx + 5), lColor, lWidth, lStyle)
								idx = idx + 6
							Next iLine
						End If
					ElseIf aType = CyrazoItemType.Line_i Then 
						Call MoveBytes(DataBeginIndex, srcSeg, srcOff, destSeg, destOff, 0)
						' A NaN in the first coordinate skips the line in every mode.
						If Single.IsNaN(aCoord(1)) Then
							GoTo NextFile
						End If
						If m_Action = 1 Or m_Action = 5 Then
							itmLine.Color = lColor
							itmLine.Handle = lHandle
							itmLine.Layer = lLayer
							itmLine.Style = lStyle
							itmLine.Width = lWidth
							itmLine.x1 = aCoord(1)
							itmLine.y1 = aCoord(2)
							itmLine.z1 = aCoord(3)
							itmLine.x2 = aCoord(4)
							itmLine.y2 = aCoord(5)
							itmLine.z2 = aCoord(6)
							itmLine.zOrder = 0
							itmLine.Key = sKey
							itmLine.Properties = VB6.CopyArray(TheProperty)
							itmLine.Elevation3D = AvCoord(1)
							itmLine.Height3D = AvCoord(2)
							If m_Action = 1 Then
								Call AddLine(itmLine)
							ElseIf m_Action = 5 Then 
								Call GetLineBorder(itmLine)
							End If
						ElseIf m_Action = 2 Then 
							If flag3D Then
								Call Transform2xy(aCoord(1), aCoord(2), mat3x3)
								Call Transform2xy(aCoord(4), aCoord(5), mat3x3)
							End If
							Call prgGlobals.oModSxd(m_Index).SxdLineEx(aCoord(1), aCoord(2), aCoord(4), aCoord(5), lColor, lWidth, lStyle)
						End If
					ElseIf aType = CyrazoItemType.Point_i Then 
						' A point uses the same 24-byte copy as a line; its position is aCoord(1)
						' to aCoord(3).
						Call MoveBytes(DataBeginIndex, srcSeg, srcOff, destSeg, destOff, 0)
						If m_Action = 1 Or m_Action = 5 Then
							itmPoint.Color = lColor
							itmPoint.Handle = lHandle
							itmPoint.Layer = lLayer
							itmPoint.Style = lStyle
							itmPoint.Width = lWidth
							itmPoint.x = aCoord(1)
							itmPoint.y = aCoord(2)
							itmPoint.z = aCoord(3)
							itmPoint.zOrder = 0
							itmPoint.Key = sKey
							itmPoint.Properties = VB6.CopyArray(TheProperty)
							itmPoint.Elevation3D = AvCoord(1)
							itmPoint.Height3D = AvCoord(2)
							If m_Action = 1 Then
								Call AddPoint(itmPoint)
							ElseIf m_Action = 5 Then 
								Call GetPointBorder(itmPoint)
							End If
						ElseIf m_Action = 2 Then 
							' In drawing mode the point is drawn through the line routine using
							' coordinates 1,2 and 4,5 of the copied bytes.
							If flag3D Then
								Call Transform2xy(aCoord(1), aCoord(2), mat3x3)
								Call Transform2xy(aCoord(4), aCoord(5), mat3x3)
							End If
							Call prgGlobals.oModSxd(m_Index).SxdLineEx(aCoord(1), aCoord(2), aCoord(4), aCoord(5), lColor, lWidth, lStyle)
						End If
					ElseIf aType = 10 Then 
						' Type code 10: the record carries a key at idx_polyhedric + oKeyLen,
						' stored as a length word followed by the text, naming a point list in the
						' coordinate memory store.
						Call AddInteger(idxDataId, idx_polyhedric, oKeyLen)
						Call WordGetMidArr(fnOffsetX, fnOffsetY, idxDataId, iArraySize)
						lStrLen = Fnr(iArraySize)
						lStrPos = Fnr(idxDataId) + 2
						Call ApoArrString(mem, lStrPos, lStrLen, DataId)
						fn_bSuccess = prgGlobals.oMemCoordinate(m_Index).ExistData(DataId, lBlen)
						If fn_bSuccess Then
							fn_bSuccess = prgGlobals.oMemCoordinate(m_Index).PopData(DataId, buffer)
							If fn_bSuccess Then
								' The buffer holds all x values, then all y, then all z, each a
								' 4-byte Single. For lBlen 48: 48 / 4 / 3 - 1 = 3, so each axis
								' has four values and the axes start at bytes 0, 16 and 32.
								lPolyhedric0 = CInt(lBlen / 4 / 3 - 1)
								ReDim xx(lPolyhedric0)
								ReDim yy(lPolyhedric0)
								ReDim zz(lPolyhedric0)
								Call CopyMemory4(VarPtr(xx, 0), VarPtr(buffer, 0), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(yy, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(zz, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4 * 2), (lPolyhedric0 + 1) * 4)
							End If
						End If
						
						' A missing key or a failed PopData skips the item in every mode.
						If Not fn_bSuccess Then GoTo NextFile
						
						If m_Action = 1 Or m_Action = 5 Then
							' x1, y1, z1 -> x2, y2, z2
							ReDim x1(lPolyhedric0)
							ReDim y1(lPolyhedric0)
							ReDim z1(lPolyhedric0)
							ReDim x2(lPolyhedric0)
							ReDim y2(lPolyhedric0)
							ReDim z2(lPolyhedric0)
							' Consecutive points are joined: segment i runs from point i to point
							' i+1, for i from 1 to lPolyhedric0 - 1.
							For i = 1 To lPolyhedric0 - 1
								x1(i) = xx(i)
								y1(i) = yy(i)
								z1(i) = zz(i)
								x2(i) = xx(i + 1)
								y2(i) = yy(i + 1)
								z2(i) = zz(i + 1)
							Next i
							itmPolyLine.Color = lColor
							itmPolyLine.Handle = lHandle
							itmPolyLine.Layer = lLayer
							itmPolyLine.Style = lStyle
							itmPolyLine.Width = lWidth
							itmPolyLine.x1 = VB6.CopyArray(x1)
							itmPolyLine.y1 = VB6.CopyArray(y1)
							itmPolyLine.z1 = VB6.CopyArray(z1)
							itmPolyLine.x2 = VB6.CopyArray(x2)
							itmPolyLine.y2 = VB6.CopyArray(y2)
							itmPolyLine.z2 = VB6.CopyArray(z2)
							itmPolyLine.zOrder = 0
							itmPolyLine.Key = sKey
							itmPolyLine.Properties = VB6.CopyArray(TheProperty)
							itmPolyLine.Elevation3D = AvCoord(1)
							itmPolyLine.Height3D = AvCoord(2)
							If m_Action = 1 Then
								Call AddPolyLine(itmPolyLine)
							ElseIf m_Action = 5 Then 
								Call GetPolyLineBorder(itmPolyLine)
							End If
						ElseIf m_Action = 2 Then 
							' TransformArray applies mat3x3 to the x and y arrays in place before
							' the segments are drawn.
							If flag3D Then Call TransformArray(xx, yy, mat3x3)
							For i = 1 To lPolyhedric0 - 1
								Call prgGlobals.oModSxd(m_Index).SxdLineEx(xx(i), yy(i), xx(i + 1), yy(i + 1), lColor, lWidth, lStyle)
							Next i
						End If
					ElseIf aType = 12 Then 
						' Type code 12: the same key lookup as code 10, but the stored data holds
						' a separate start and end point for each segment.
						Call AddInteger(idxDataId, idx_polyhedric, oKeyLen)
						Call WordGetMidArr(fnOffsetX, fnOffsetY, idxDataId, iArraySize)
						lStrLen = Fnr(iArraySize)
						lStrPos = Fnr(idxDataId) + 2
						Call ApoArrString(mem, lStrPos, lStrLen, DataId)
						fn_bSuccess = prgGlobals.oMemCoordinate(m_Index).ExistData(DataId, lBlen)
						If fn_bSuccess Then
							fn_bSuccess = prgGlobals.oMemCoordinate(m_Index).PopData(DataId, buffer)
							If fn_bSuccess Then
								' Six axis blocks of Singles (start x, y, z, then end x, y, z):
								' for lBlen 96, 96 / 4 / 6 - 1 = 3, four values per block, with
								' blocks starting at bytes 0, 16, 32, 48, 64 and 80.
								lPolyhedric0 = CInt(lBlen / 4 / 6 - 1)
								ReDim xa(lPolyhedric0)
								ReDim ya(lPolyhedric0)
								ReDim za(lPolyhedric0)
								ReDim xb(lPolyhedric0)
								ReDim yb(lPolyhedric0)
								ReDim zb(lPolyhedric0)
								Call CopyMemory4(VarPtr(xa, 0), VarPtr(buffer, 0), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(ya, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(za, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4 * 2), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(xb, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4 * 3), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(yb, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4 * 4), (lPolyhedric0 + 1) * 4)
								Call CopyMemory4(VarPtr(zb, 0), VarPtr(buffer, (lPolyhedric0 + 1) * 4 * 5), (lPolyhedric0 + 1) * 4)
							End If
						End If
						
						If Not fn_bSuccess Then GoTo NextFile
						
						If m_Action = 1 Or m_Action = 5 Then
							ReDim x1(lPolyhedric0)
							ReDim y1(lPolyhedric0)
							ReDim z1(lPolyhedric0)
							ReDim x2(lPolyhedric0)
							ReDim y2(lPolyhedric0)
							ReDim z2(lPolyhedric0)
							' Each start/end pair is its own segment, copied from index 1 to
							' lPolyhedric0.
							For i = 1 To lPolyhedric0
								x1(i) = xa(i)
								y1(i) = ya(i)
								z1(i) = za(i)
								x2(i) = xb(i)
								y2(i) = yb(i)
								z2(i) = zb(i)
							Next i
							itmPolyLine.Color = lColor
							itmPolyLine.Handle = lHandle
							itmPolyLine.Layer = lLayer
							itmPolyLine.Style = lStyle
							itmPolyLine.Width = lWidth
							itmPolyLine.x1 = x1
							itmPolyLine.y1 = y1
							itmPolyLine.z1 = z1
							itmPolyLine.x2 = x2
							itmPolyLine.y2 = y2
							itmPolyLine.z2 = z2
							itmPolyLine.zOrder = 0
							itmPolyLine.Key = sKey
							itmPolyLine.Properties = TheProperty
							itmPolyLine.Elevation3D = AvCoord(1)
							itmPolyLine.Height3D = AvCoord(2)
							If m_Action = 1 Then
								Call AddPolyLine(itmPolyLine)
							ElseIf m_Action = 5 Then 
								Call GetPolyLineBorder(itmPolyLine)
							End If
						ElseIf m_Action = 2 Then 
							If flag3D Then
								Call TransformArray(xa, ya, mat3x3)
								Call TransformArray(xb, yb, mat3x3)
							End If
							For i = 1 To lPolyhedric0
								Call prgGlobals.oModSxd(m_Index).SxdLineEx(xa(i), ya(i), xb(i), yb(i), lColor, lWidth, lStyle)
							Next i
						End If
					ElseIf aType = CyrazoItemType.Text_i Then 
						' Text: after the 24-byte copy, DiabasmaXYZ fills vecA to vecG from the
						' data area, vecA being the insertion point; the string itself is read
						' from idx_polyhedric + PropLinkL as a length word followed by its
						' characters.
						Call MoveBytes(DataBeginIndex, srcSeg, srcOff, destSeg, destOff, 0)
						Call AddInteger(idxTemp, idxData, strucLen)
						Call AddInteger(idxData, idxTemp, 1)
						Call prgGlobals.oModSxd2(m_Index).DiabasmaXYZ(fnOffsetX, fnOffsetY, idxData, strucLen, 3, 4, 5, 6, 7, 8, 9, vecA, vecB, vecC, vecD, vecE, vecF, vecG, 1)
						Call AddInteger(idxSymbol, idx_polyhedric, PropLinkL)
						iDrawFlag = 0
						Call WordGetMidArr(fnOffsetX, fnOffsetY, idxSymbol, iArraySize)
						lStrLen = Fnr(iArraySize)
						lStrPos = Fnr(idxSymbol) + 2
						Call ApoArrString(mem, lStrPos, lStrLen, sText)
						' The parameter block starts one byte after the end of the text.
						lStrPos = lStrPos + lStrLen + 1
SkylostoixeioCode: 
						' GetBlocksParam returns the parameter string, the text's transform matrix
						' and its transform flag; the first two characters of linedetect decode to
						' the font number.
						Call prgGlobals.oModSxd2(m_Index).GetBlocksParam(mem, lStrPos, linedetect, sParam, mat4x4, iParamMode, flagtransform, lBlockParamLen)
						sTemp = Mid(linedetect, 1, 2)
						bit32 = cvi(sTemp)
						' The read is repeated while that number is above 255, the most that
						' aText.FontNumber, a Byte, can hold.
						If bit32 > 255 Then GoTo SkylostoixeioCode
						' GetCyrazoText turns the stored string into the text and font flags that
						' are exported.
						aText_t = prgGlobals.oModSxd2(m_Index).GetCyrazoText(sText, bit32)
						If m_Action <> 2 Then
							' Height and width values are computed only outside drawing mode,
							' where they feed the XML and the extent box.
							Call prgGlobals.oModSxd2(m_Index).GetTextGeometry(sText, bit32, aCoord(1), aCoord(2), aCoord(4), aCoord(5), vecA(1), vecA(2), vecB(1), vecB(2), vecC(1), vecC(2), flagtransform, mat4x4, prefont, fnWidthText, fnTextHeight, fnTextX, fnTextY)
						End If
						linedetect = vbNullString
						
						If m_Action = 1 Or m_Action = 5 Then
							itmText.Color = lColor
							itmText.Handle = lHandle
							itmText.Layer = lLayer
							itmText.Style = lStyle
							itmText.Width = lWidth
							itmText.x = vecA(1)
							itmText.y = vecA(2)
							itmText.z = vecA(3)
							itmText.zOrder = 0
							itmText.Key = sKey
							itmText.Properties = VB6.CopyArray(TheProperty)
							itmText.Elevation3D = AvCoord(1)
							itmText.Height3D = AvCoord(2)
							itmText.Text = aText_t.Text_t
							' Trans3x3 receives the text's own matrix, not its product with the
							' caller's matrix.
							itmText.Trans3x3 = VB6.CopyArray(mat4x4)
							itmText.Underline = aText_t.fUnderline_t
							itmText.Bold = aText_t.fBold_t
							itmText.StrikeOut = aText_t.fStrikeOut_t
							itmText.Italic = aText_t.fItalic_t
							itmText.CharSet = aText_t.lCharSet_t
							itmText.FontNumber = bit32
							itmText.Height = fnTextHeight
							itmText.TextWidth = fnTextY
							
							If m_Action = 1 Then
								Call AddText(itmText)
							ElseIf m_Action = 5 Then 
								Call GetTextBorder(itmText)
							End If
						ElseIf m_Action = 2 Then 
							' Drawing mode combines the caller's matrix with the text's own:
							' keepMat starts as identity, MATmul multiplies mat3x3 by mat4x4 and
							' MATputres writes the product into keepMat; flagtransform is then
							' recomputed from the product.
							fastText = prgGlobals.oProp(m_Index).pFastTextOn
							ReDim keepMat(3, 3)
							Call MATidn(keepMat)
							Call MATmul(mat3x3, mat4x4, fnFlagValue)
							Call MATputres(keepMat, fnFlagValue)
							
							If prgSxd4.ArrayHasTrans(keepMat) Then
								flagtransform = 1
							Else
								flagtransform = 0
							End If
							
							' The text is drawn with lColor for both colour arguments, and
							' MODEL_SPACE marks calls made inside a block.
							Call prgGlobals.oModSxd2(m_Index).SxdText(0, sText, aCoord(1), aCoord(2), aCoord(4), aCoord(5), vecA(1), vecA(2), vecB(1), vecB(2), vecC(1), vecC(2), lColor, lColor, bit32, flagtransform, keepMat, iDrawFlag, fastText, MODEL_SPACE, lStyle, sKey)
						End If
					ElseIf aType = CyrazoItemType.Ellipse_i Then
						Call MoveBytes(DataBeginIndex, srcSeg, srcOff, destSeg, destOff, 0)
						' Ellipse parameters and transform are read from idx_polyhedric +
						' LINK_DIM; DiabasmaXYZ then supplies the centre (vecA), the radii (vecB)
						' and the further vectors passed to SxdEllipse.
						Call AddInteger(idxSymbol, idx_polyhedric, LINK_DIM)
						lStrPos = Fnr(idxSymbol) + 1
						Call prgGlobals.oModSxd2(m_Index).GetBlocksParam(mem, lStrPos, linedetect, sParam, mat4x4, iParamMode, flagtransform, lBlockParamLen)
						Call AddInteger(idxTemp, idxData, strucLen)
						Call AddInteger(idxData, idxTemp, 1)
						Call prgGlobals.oModSxd2(m_Index).DiabasmaXYZ(fnOffsetX, fnOffsetY, idxData, strucLen, 3, 4, 5, 6, 7, 8, 9, vecA, vecB, vecC, vecD, vecE, vecF, vecG, 0)
						
						If m_Action = 1 Or m_Action = 5 Then
							itmEllipse.Color = lColor
							itmEllipse.Handle = lHandle
							itmEllipse.Layer = lLayer
							itmEllipse.Style = lStyle
							itmEllipse.Width = lWidth
							itmEllipse.x = vecA(1)
							itmEllipse.y = vecA(2)
							' The z value comes from the copied coordinates rather than from vecA.
							itmEllipse.z = aCoord(3)
							itmEllipse.aR = vecB(1)
							itmEllipse.bR = vecB(2)
							itmEllipse.Trans3x3 = VB6.CopyArray(mat4x4)
							itmEllipse.zOrder = 0
							itmEllipse.Key = sKey
							itmEllipse.Properties = VB6.CopyArray(TheProperty)
							itmEllipse.Elevation3D = AvCoord(1)
							itmEllipse.Height3D = AvCoord(2)
							If m_Action = 1 Then
								Call AddEllipse(itmEllipse)
							ElseIf m_Action = 5 Then 
								Call GetEllipseBorder(itmEllipse)
							End If
						ElseIf m_Action = 2 Then 
							' Same matrix combination as in the text branch, so nested transforms
							' reach the ellipse drawing.
							ReDim keepMat(3, 3)
							Call MATidn(keepMat)
							Call MATmul(mat3x3, mat4x4, fnFlagValue)
							Call MATputres(keepMat, fnFlagValue)
							If prgSxd4.ArrayHasTrans(keepMat) Then
								flagtransform = 1
							Else
								flagtransform = 0
							End If
							
							' The pen width is set before the ellipse is drawn.
							Call prgGlobals.oModSxd(m_Index).SetDrawWidth(lWidth)
							Call prgGlobals.oModSxd2(m_Index).SxdEllipse(vecA(1), vecA(2), vecA(3), vecB(1), vecB(2), vecC(1), vecC(2), vecD(1), vecD(2), lColor, lWidth, lStyle, aCoord(1), aCoord(2), aCoord(4), aCoord(5), flagtransform, keepMat, iDrawFlag, 0, 0, TheProperty, sKey)
						End If
					ElseIf aType = CyrazoItemType.Block_i Then
						' Block: the name and the block's own transform are read from the
						' parameter area at idx_polyhedric + oKeyLen; the style is forced to 0 for
						' the exported block and the drawing calls.
						Call AddInteger(idxSymbol, idx_polyhedric, oKeyLen)
						lStrPos = Fnr(idxSymbol) + 1
						lStyle = 0
						Call prgGlobals.oModSxd2(m_Index).GetBlocksParam(mem, lStrPos, mystring, sParam, mat4x4, iParamMode, flagtransform, lBlockParamLen)
						Call DejikenaMikra(mystring)
						
						' GetBlock keeps the name as stored, for the Drawing and BlockName
						' attributes; GiveMeBlock replaces mystring with the value used to find
						' the block's data.
						If Len(mystring) <> 0 Then
							GetBlock = mystring
							Call prgGlobals.oModSxd1(m_Index).GiveMeBlock(mystring, temp)
							mystring = temp
							temp = vbNullString
						End If
						
						' A zero length from BlockLibExist means the block cannot be found, and
						' the whole item is skipped.
						Call prgGlobals.oModCyrazo(m_Index).BlockLibExist(mystring, blockLibLen)
						If blockLibLen <> 0 Then
							' The insertion point is copied from idx_polyhedric + StartX - 1 into
							' aCoord(1) onward; x, y and z are its first three values.
							Call IncInteger(idx_polyhedric, StartX)
							Call AddInteger(idxBlockData, idx_polyhedric, -1)
							Call IncInteger(idx_polyhedric, strucLen)
							lAddr = VarPtr(aCoord, 1)
							Call ptr86(destSeg, destOff, lAddr)
							lAddr = VarPtr(mem, 0)
							Call SegofDynar(lAddr, fnOffsetX, fnOffsetY)
							Call AddToOffset(fnOffsetX, fnOffsetY, idxBlockData, srcSeg, srcOff)
							Call MoveBytes(DataBeginIndex, srcSeg, srcOff, destSeg, destOff, 0)
							
							If m_Action = 1 Or m_Action = 5 Then
								itmBlock.blockname = GetBlock
								itmBlock.Trans3x3 = VB6.CopyArray(mat4x4)
								itmBlock.Color = lColor
								itmBlock.Handle = lHandle
								itmBlock.Layer = lLayer
								itmBlock.Style = lStyle
								itmBlock.Width = lWidth
								itmBlock.x = aCoord(1)
								itmBlock.y = aCoord(2)
								itmBlock.z = aCoord(3)
								itmBlock.zOrder = 0
								itmBlock.Key = sKey
								itmBlock.Properties = VB6.CopyArray(TheProperty)
								itmBlock.Elevation3D = AvCoord(1)
								itmBlock.Height3D = AvCoord(2)
								If m_Action = 1 Then
									Call AddBlock(itmBlock)
								Else
									Call GetBlockBorder(itmBlock)
								End If
							End If
							' mat3x3 is passed ByRef and is restored from this copy at the end of
							' the branch, so the caller's matrix is left as it was.
							savedMat = VB6.CopyArray(mat3x3)
							
							If m_Action = 1 Then
								' Each block becomes one Drawing element under Drawings, named
								' after the block; when one with that name already exists, its
								' contents are not read again and only the Block reference written
								' above is added.
								oXMLNodeDrawing1 = oXMLNodeDrawing
								' XPathLiteral quotes the name so that apostrophes or double
								' quotes in it still produce a valid predicate.
								If oXMLNodeDrawing.ParentNode.SelectSingleNode("Drawing[@Name=" & XPathLiteral(GetBlock) & "]") IsNot Nothing Then
									GoTo EndReading
								End If
								
								oXMLParentNode = oXMLNodeDrawing.ParentNode
								' From here until EndReading the nested call's Add* methods append
								' to the block's own Drawing.
								oXMLNodeDrawing = oXMLDoc.CreateElement("Drawing")
								oXMLParentNode.InsertBefore(oXMLNodeDrawing, Nothing)
								
								oXMLNameAttrib = oXMLDoc.CreateAttribute("Name")
								oXMLNameAttrib.Value = GetBlock
								oXMLNodeDrawing.Attributes.SetNamedItem(oXMLNameAttrib)
							ElseIf m_Action = 2 Then 
								' For drawing, the nested call receives the product of the
								' caller's and the block's matrices, so nested blocks accumulate
								' their transforms.
								ReDim keepMat(3, 3)
								Call MATidn(keepMat)
								Call MATmul(mat3x3, mat4x4, fnFlagValue)
								Call MATputres(keepMat, fnFlagValue)
								If prgSxd4.ArrayHasTrans(keepMat) Then
									flagtransform = 1
								Else
									flagtransform = 0
								End If
							End If
							
							
							fn_bBlockInMem = False
							' Block data is looked up in the oMemBLK store under its sBlockId key;
							' on a miss the whole file is read, pushed into the store and looked
							' up again, so later uses of the same block are served from memory.
							sBlockKey = prgSxd4.sBlockId(mystring)
							fn_bBlockInMem = prgGlobals.oMemBLK(m_Index).ExistData(sBlockKey, lBlen)
							If fn_bBlockInMem Then
								ReDim keepdat(lBlen - 1)
								fn_bBlockInMem = prgGlobals.oMemBLK(m_Index).PopData(sBlockKey, keepdat)
							Else
								If InputAllFileBytes(mystring, keepdat) Then
									fn_bBlockInMem = prgGlobals.oMemBLK(m_Index).PushData(sBlockKey, keepdat)
								End If
								
								fn_bBlockInMem = prgGlobals.oMemBLK(m_Index).ExistData(sBlockKey, lBlen)
							End If
							' If the store still lacks the data, the file is opened and streamed
							' directly, with its length taken from VB.FileLen.
							If Not fn_bBlockInMem Then
								openPos = 0
								openMode = 2
								openFlag = 1
								Call Openf(openPos, openMode, mystring, fnfile, a_len, openFlag, False)
								filesize = VB.FileLen(mystring)
							Else
								filesize = lBlen
								' When the data came from the store but the file is absent on
								' disk, the block directory is created, the bytes are written out
								' and GetExternalData is called for the file.
								If Not IsFile(mystring) Then
									Call prgGlobals.oModSxd1(m_Index).MakeBlockDirectory()
									Call PrintAllFileBytes(mystring, keepdat)
									
									Call prgGlobals.oModCyrazo(m_Index).GetExternalData(mystring, lHandle, True)
								End If
							End If
							
							
							readPos = 0
							lineNo = 0
							' The stream is a header line followed by records, each a 2-character
							' length line and then that many bytes of items; readPos advances past
							' each read.
							While readPos < filesize
								
								If Not fn_bBlockInMem Then
									Call InputStream(fnfile, readPos, LineData)
								Else
									' InputByteStream reads from keepdat at an Integer position,
									' converted from readPos and written back after the read.
									streamPos = CInt(readPos)
									Call InputByteStream(keepdat, streamPos, LineData)
									readPos = streamPos
								End If
								lineNo = lineNo + 1
								If lineNo = 1 Then
									' The first line is the version; a version value of 1 stops
									' reading this block.
									virup = prgSxd4.sxdVer(LineData)
									If virup = 1 Then
										If Not fn_bBlockInMem Then
											' The early exit closes an opened file itself, because
											' the close after the loop is skipped.
											Call Closef(fnfile, a_len)
										End If
										GoTo EndReading
									End If
									' For in-memory data the read position jumps to the end of the
									' header found by FindEndHeader, when it finds one.
									If fn_bBlockInMem Then
										headLen = prgSxd4.FindEndHeader(keepdat)
										If headLen <> 0 Then
											readPos = headLen
										End If
									End If
								Else
									' Only a line of exactly two characters is taken as a record
									' length; anything else gives 0 and the line produces no
									' nested call.
									If (Len(LineData) <> 0) And (Len(LineData) = 2) Then
										NDataLen = cvi(LineData)
									Else
										NDataLen = 0
									End If
									If Fnr(NDataLen) > 0 Then
										' Array size in Shorts is half the byte count plus 6. For
										' 40 bytes: 20 + 6 = 26, bounds 0 to 26, 54 bytes in all,
										' leaving zeroed words past the 40 copied bytes.
										AsmResults = Int(Fnr(NDataLen) / 2) + 6
										' Declared inside the loop, so a fresh zero-filled array
										' is created for every record.
										Dim PostNodes(CInt(AsmResults)) As Short
										If Not fn_bBlockInMem Then
											Call InputArrayStream(fnfile, readPos, PostNodes, NDataLen)
										Else
											streamPos = CInt(readPos)
											lByteCount = CInt(Fnr(NDataLen))
											Call InputByteArrayStream(keepdat, streamPos, PostNodes, lByteCount)
											readPos = streamPos
										End If
										lAddr = VarPtr(PostNodes, 0)
										Call SegofDynar(lAddr, subSeg, subOff)
										Call ResetDrawPos(subSeg, subOff, CONSTANT0, UoLen)
										lAddr = VarPtr(PostNodes, 0)
										Call SegofDynar(lAddr, subSeg, subOff)
										Call ResetDrawPos(subSeg, subOff, CONSTANT1, b1strlen)
										
										' Recursive call: the nested records go through the same
										' dispatch with lStack one higher and, in drawing mode,
										' the combined matrix.
										Call AnalyzeMemory(PostNodes, keepMat)
										
										Erase PostNodes
									End If
								End If
							End While
							
							' The file is closed only when it was opened, that is when the data
							' did not come from the store.
							If Not fn_bBlockInMem Then
								Call Closef(fnfile, a_len)
							End If
							
' Reached after normal reading, when the block's Drawing already existed, or when the version
' check stopped reading.
EndReading: 
							If m_Action = 1 Then
								' Restores the outer Drawing as the target for the records that
								' follow this block.
								oXMLNodeDrawing = oXMLNodeDrawing1
								If oXMLParentNode IsNot Nothing Then
									oXMLParentNode = Nothing
								End If
								If oXMLNameAttrib IsNot Nothing Then
									oXMLNameAttrib = Nothing
								End If
							End If
							mat3x3 = VB6.CopyArray(savedMat)
						End If
					ElseIf aType = CyrazoItemType.Shape_i Then
						' Shape: GetShapeData reads fill settings, vertex arrays and shape type
						' starting at idx_polyhedric + StartX - 1 and returns the vertex count
						' used for drawing.
						Call IncInteger(idx_polyhedric, StartX)
						Call AddInteger(idxShape, idx_polyhedric, -1)
						nShapeData = prgSxd4.GetShapeData(mem, idxShape, aShape_t, shapeX, shapeY, shapeZ, aShapeType)
						If m_Action = 1 Or m_Action = 5 Then
							' Fill type codes 1, 2, 3, 6, 7, 8, 10 and 11 have their pattern
							' converted with sHexText before export; code 0 and codes not listed
							' keep the pattern as read.
							If aShape_t.iType = 0 Then
							ElseIf aShape_t.iType = 1 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 2 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 3 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 6 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 10 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 7 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 8 Then 
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 11 Then
								aShape_t.sPattern = sHexText(aShape_t.sPattern)
							ElseIf aShape_t.iType = 255 Then 
								' Codes 255 and 254 take an image name from the pattern through
								' GetShapePatternData, falling back to the raw pattern when none
								' is returned or when the WMF store (255) or BMP store (254) has
								' no entry for it; the image is written once to Images and the
								' pattern is replaced by the name.
								Call prgSxd4.GetShapePatternData(aShape_t.sPattern, sInfoData, aOriginal_t)
								If sInfoData = vbNullString Then
									sInfoData = aShape_t.sPattern
								End If
								If Not prgGlobals.oMemWMF(m_Index).ExistData(prgSxd4.sWMFId(sInfoData), lBlen) Then
									sInfoData = aShape_t.sPattern
								End If
								If prgGlobals.oMemWMF(m_Index).PopData(prgSxd4.sWMFId(sInfoData), aData2) Then
									Call WriteImage(sInfoData, aShape_t.iType, aData2)
								End If
								aShape_t.sPattern = sInfoData
								
							ElseIf aShape_t.iType = 254 Then 
								Call prgSxd4.GetShapePatternData(aShape_t.sPattern, sInfoData, aOriginal_t)
								If sInfoData = vbNullString Then
									sInfoData = aShape_t.sPattern
								End If
								If Not prgGlobals.oMemBMP(m_Index).ExistData(prgSxd4.sBMPId(sInfoData), lBlen) Then
									sInfoData = aShape_t.sPattern
								End If
								If prgGlobals.oMemBMP(m_Index).PopData(prgSxd4.sBMPId(sInfoData), aData2) Then
									Call WriteImage(sInfoData, aShape_t.iType, aData2)
								End If
								aShape_t.sPattern = sInfoData
								
							ElseIf aShape_t.iType = 4 Then 
								' Codes 4 and 5 use the pattern itself as the image name, in the
								' BMP and WMF stores respectively.
								If prgGlobals.oMemBMP(m_Index).PopData(prgSxd4.sBMPId(aShape_t.sPattern), aData2) Then
									Call WriteImage(aShape_t.sPattern, aShape_t.iType, aData2)
								End If
							ElseIf aShape_t.iType = 5 Then 
								If prgGlobals.oMemWMF(m_Index).PopData(prgSxd4.sWMFId(aShape_t.sPattern), aData2) Then
									Call WriteImage(aShape_t.sPattern, aShape_t.iType, aData2)
								End If
							End If
							
							itmShape.Color = lColor
							itmShape.Handle = lHandle
							itmShape.Layer = lLayer
							itmShape.Style = lStyle
							itmShape.Width = lWidth
							itmShape.x = VB6.CopyArray(shapeX)
							itmShape.y = VB6.CopyArray(shapeY)
							itmShape.z = VB6.CopyArray(shapeZ)
							' Shapes are the only items whose zOrder comes from the data; every
							' other item writes 0.
							itmShape.zOrder = aShape_t.zOrder
							itmShape.Key = sKey
							itmShape.Properties = VB6.CopyArray(TheProperty)
							itmShape.Elevation3D = AvCoord(1)
							itmShape.Height3D = AvCoord(2)
							itmShape.ShapeT = aShape_t
							itmShape.ShapeType = aShapeType
							If m_Action = 1 Then
								Call AddShape(itmShape)
							ElseIf m_Action = 5 Then 
								Call GetShapeBorder(itmShape)
							End If
						ElseIf m_Action = 2 Then 
							' Drawing transforms x and y through mat3x3 only when flag3D is set,
							' then fills the polygon with the vertex count from GetShapeData.
							If flag3D Then Call prgSxd4.TransFormShape(shapeX, shapeY, mat3x3)
							Call prgGlobals.oCyrazo(m_Index).mFillPolygon(shapeX, shapeY, CInt(nShapeData), aShape_t, aShapeType, lColor, CInt(lWidth), lStyle, False, False, Nothing, TheProperty)
						End If
					ElseIf aType = CyrazoItemType.ExLines_i Then
						' External lines: the key read from the record is passed to the host
						' through RaiseEventGetExternalData, which fills the six endpoint arrays.
						Call AddInteger(idxDataId, idx_polyhedric, oKeyLen)
						Call WordGetMidArr(fnOffsetX, fnOffsetY, idxDataId, iArraySize)
						lStrLen = Fnr(iArraySize)
						lStrPos = Fnr(idxDataId) + 2
						Call ApoArrString(mem, lStrPos, lStrLen, sExternalId)
						Call prgGlobals.oModEvents(m_Index).RaiseEventGetExternalData(sExternalId, x1, y1, z1, x2, y2, z2)
						If m_Action = 1 Or m_Action = 5 Then
							' x1, y1, z1 -> x2, y2, z2
							itmPolyLine.Color = lColor
							itmPolyLine.Handle = lHandle
							itmPolyLine.Layer = lLayer
							itmPolyLine.Style = lStyle
							itmPolyLine.Width = lWidth
							itmPolyLine.x1 = VB6.CopyArray(x1)
							itmPolyLine.y1 = VB6.CopyArray(y1)
							itmPolyLine.z1 = VB6.CopyArray(z1)
							itmPolyLine.x2 = VB6.CopyArray(x2)
							itmPolyLine.y2 = VB6.CopyArray(y2)
							itmPolyLine.z2 = VB6.CopyArray(z2)
							itmPolyLine.zOrder = 0
							itmPolyLine.Key = sKey
							itmPolyLine.Properties = VB6.CopyArray(TheProperty)
							itmPolyLine.Elevation3D = AvCoord(1)
							itmPolyLine.Height3D = AvCoord(2)
							If m_Action = 1 Then
								Call AddPolyLine(itmPolyLine)
							ElseIf m_Action = 5 Then 
								Call GetPolyLineBorder(itmPolyLine)
							End If
						ElseIf m_Action = 2 Then 
							If flag3D Then
								Call TransformArray(x1, y1, mat3x3)
								Call TransformArray(x2, y2, mat3x3)
							End If
							' UboundSngX of x1 gives the segment count, and segments are read from
							' index 1.
							For iLine = 1 To UboundSngX(x1)
								Call prgGlobals.oModSxd(m_Index).SxdLineEx(x1(iLine), y1(iLine), x2(iLine), y2(iLine), lColor, lWidth, lStyle)
							Next iLine
						End If
					ElseIf aType = CyrazoItemType.Data_i Then
						' Data items carry no geometry and are recorded only when building XML.
						If m_Action = 1 Then
							itmData.Handle = lHandle
							itmData.Layer = lLayer
							itmData.Key = sKey
							itmData.Properties = VB6.CopyArray(TheProperty)
							Call AddData(itmData)
						End If
					ElseIf aType = CyrazoItemType.Document_i Then
						' Document: after oKeyLen the record holds five 4-byte Singles (x, y, z,
						' page width, font size), a 2-byte length and the memory-store key, a flag
						' byte, nine Singles of transform and a 2-byte font number; lStrPos steps
						' through them in that order.
						fn_bSuccess = False
						Call AddInteger(idxDataId, idx_polyhedric, oKeyLen)
						lStrPos = Fnr(idxDataId)
						lStrLen = 4
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						vecC(1) = cvs(sCoord)
						lStrPos = lStrPos + lStrLen
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						vecC(2) = cvs(sCoord)
						lStrPos = lStrPos + lStrLen
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						vecC(3) = cvs(sCoord)
						lStrPos = lStrPos + lStrLen
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						docPageWidth = cvs(sCoord)
						lStrPos = lStrPos + lStrLen
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						docFontSize = cvs(sCoord)
						lStrPos = lStrPos + lStrLen
						lStrLen = 2
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						lStrPos = lStrPos + lStrLen
						lStrLen = cvi(sCoord)
						Call ApoArrString(mem, lStrPos, lStrLen, DataId)
						fn_bSuccess = prgGlobals.oMemCoordinate(m_Index).ExistData(DataId, lBlen)
						If fn_bSuccess Then
							fn_bSuccess = prgGlobals.oMemCoordinate(m_Index).PopData(DataId, buffer)
							If fn_bSuccess Then
								' The stored text is UTF-16, two bytes per character, so a 20-byte
								' entry becomes a 10-character string that CopyMemory fills.
								sDocumentText = Space(CInt(lBlen / 2))
								Call CopyMemory(StrPtr(sDocumentText), VarPtr(buffer, 0), lBlen)
							End If
						End If
						
						' Without its text the item is skipped in every mode.
						If Not fn_bSuccess Then
							GoTo NextFile
						End If
						
						lStrPos = lStrPos + lStrLen
						lStrLen = 1
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						' A flag byte of 1 marks the matrix as carrying a transform, which sets
						' cText.bHasTrans.
						flagtransform = LibMath.Asc(sCoord)
						lStrPos = lStrPos + lStrLen
						lStrLen = 36
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						sParam = sCoord
						OffsLen = 0
						' The 36 bytes are nine Singles stored row by row: element (2,3) is the
						' sixth, at characters 21 to 24.
						For iRow = 1 To 3
							For iCol = 1 To 3
								OffsLen = OffsLen + 1
								sTemp = Mid(sParam, (OffsLen - 1) * 4 + 1, 4)
								mat4x4(iRow, iCol) = cvs(sTemp)
							Next iCol
						Next iRow
						lStrPos = lStrPos + lStrLen
						lStrLen = 2
						Call ApoArrString(mem, lStrPos, lStrLen, sCoord)
						bit32 = cvi(sCoord)
						' cRichText receives matrix, style, text and anchor; it lays out the text
						' for drawing, border calculation or image collection depending on which
						' flags are set before DrawTheText.
						cText.v_mat3x3 = mat4x4
						If flagtransform = 1 Then
							cText.bHasTrans = True
						End If
						cText.TextStyleIndex = bit32
						cText.TheText = sDocumentText
						cText.Text_X = vecC(1)
						cText.Text_Y = vecC(2)
						cText.Text_Z = vecC(3)
						cText.avIndex = m_Index
						If m_Action = 1 Or m_Action = 5 Then
							itmDocument.color = lColor
							itmDocument.Handle = lHandle
							itmDocument.Layer = lLayer
							itmDocument.style = lStyle
							itmDocument.Width = lWidth
							itmDocument.x = vecC(1)
							itmDocument.y = vecC(2)
							itmDocument.z = vecC(3)
							itmDocument.Key = sKey
							itmDocument.Properties = TheProperty
							itmDocument.Elevation3D = AvCoord(1)
							itmDocument.Height3D = AvCoord(2)
							itmDocument.Text = sDocumentText
							itmDocument.Trans3x3 = cText.v_mat3x3
							itmDocument.BoxPageWidth = docPageWidth
							itmDocument.FontSize = docFontSize
							itmDocument.FontNumber = bit32
							If m_Action = 1 Then
								Call AddDocument(itmDocument)
								' With drawing off and bGetImagesIds on, DrawTheText only fills
								' sBlockPic with the ids of images in the text; every BMP store
								' entry whose id occurs in it is exported as an Image of type 254.
								cText.bDraw = False
								cText.sBlockPic = vbNullString
								cText.bGetImagesIds = True
								Call cText.DrawTheText(docFontSize, docPageWidth, Nothing)
								If cText.sBlockPic <> vbNullString Then
									For iImage = 1 To prgGlobals.oMemBMP(m_Index).MaxItems
										' InStr finds the id anywhere in sBlockPic, and the ids
										' are checked for every entry from 1 to MaxItems.
										If modUpgradeFunctions.InStr(cText.sBlockPic, prgGlobals.oMemBMP(m_Index).GetID(iImage)) <> 0 Then
											If prgGlobals.oMemBMP(m_Index).PopData(prgGlobals.oMemBMP(m_Index).GetID(iImage), aData2) Then
												Call WriteImage(prgGlobals.oMemBMP(m_Index).GetID(iImage), 254, aData2)
											End If
										End If
									Next iImage
								End If
							ElseIf m_Action = 5 Then 
								cText.bDraw = False
								' Border mode: DrawTheText computes the laid-out text box, and
								' both of its corners are added to the extent box at the
								' document's z.
								cText.bCalcBorder = True
								Call cText.DrawTheText(docFontSize, docPageWidth, Nothing)
								docXMin = cText.xMin
								docYMin = cText.yMin
								docXMax = cText.xMax
								docYMax = cText.yMax
								cText.bCalcBorder = False
								' The same first-item seeding as in the Get*Border methods.
								If m_MaxItem = 1 Then
									x_Min = docXMin
									y_Min = docYMin
									z_Min = itmDocument.z
									x_Max = docXMax
									y_Max = docYMax
									z_Max = itmDocument.z
								End If
								Call FindMaxMinXYZ(docXMin, docYMin, itmDocument.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
								Call FindMaxMinXYZ(docXMax, docYMax, itmDocument.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
							End If
						ElseIf m_Action = 2 Then 
							' Drawing mode renders the text directly through the helper.
							cText.bDraw = True
							Call cText.DrawTheText(docFontSize, docPageWidth, Nothing)
						End If
					ElseIf aType = CyrazoItemType.Curve_i Then
						' Curve: the key read from the record is tested with IsCurveArc, which
						' also returns the centre and end points; arcs are exported as Arc
						' elements, other curves as polylines built from GetCurveXYZ.
						Call AddInteger(idxDataId, idx_polyhedric, oKeyLen)
						Call WordGetMidArr(fnOffsetX, fnOffsetY, idxDataId, iArraySize)
						lStrLen = Fnr(iArraySize)
						lStrPos = Fnr(idxDataId) + 2
						Call ApoArrString(mem, lStrPos, lStrLen, sCurveKey)
						If prgCurves.IsCurveArc(sCurveKey, CenterX, CenterY, CenterZ, arcX1, arcY1, arcZ1, arcX2, arcY2, arcZ2, m_Index) Then
							If m_Action = 1 Or m_Action = 5 Then
								itmCurveArc.Color = lColor
								itmCurveArc.Handle = lHandle
								itmCurveArc.Layer = lLayer
								itmCurveArc.style = lStyle
								itmCurveArc.Width = lWidth
								itmCurveArc.x1 = arcX1
								itmCurveArc.y1 = arcY1
								itmCurveArc.z1 = arcZ1
								itmCurveArc.x2 = arcX2
								itmCurveArc.y2 = arcY2
								itmCurveArc.z2 = arcZ2
								itmCurveArc.xc = CenterX
								itmCurveArc.yc = CenterY
								itmCurveArc.zc = CenterZ
								itmCurveArc.zOrder = 0
								itmCurveArc.Key = sKey
								itmCurveArc.Properties = VB6.CopyArray(TheProperty)
								itmCurveArc.Elevation3D = AvCoord(1)
								itmCurveArc.Height3D = AvCoord(2)
								If m_Action = 1 Then
									Call AddCurveArc(itmCurveArc)
								ElseIf m_Action = 5 Then 
									' For extents even an arc is measured from its segment points
									' taken from GetCurveXYZ, not from its centre and ends.
									Call prgCurves.GetCurveXYZ(sCurveKey, x1, y1, z1, x2, y2, z2, m_Index)
									itmPolyLine.x1 = VB6.CopyArray(x1)
									itmPolyLine.y1 = VB6.CopyArray(y1)
									itmPolyLine.z1 = VB6.CopyArray(z1)
									itmPolyLine.x2 = VB6.CopyArray(x2)
									itmPolyLine.y2 = VB6.CopyArray(y2)
									itmPolyLine.z2 = VB6.CopyArray(z2)
									Call GetPolyLineBorder(itmPolyLine)
								End If
							ElseIf m_Action = 2 Then 
								Call prgCurves.GetCurveXYZ(sCurveKey, x1, y1, z1, x2, y2, z2, m_Index)
								If flag3D Then
									Call TransformArray(x1, y1, mat3x3)
									Call TransformArray(x2, y2, mat3x3)
								End If
								For iLine = 1 To UboundSngX(x1)
									Call prgGlobals.oModSxd(m_Index).SxdLineEx(x1(iLine), y1(iLine), x2(iLine), y2(iLine), lColor, lWidth, lStyle)
								Next iLine
							End If
						Else
							Call prgCurves.GetCurveXYZ(sCurveKey, x1, y1, z1, x2, y2, z2, m_Index)
							
							If m_Action = 1 Or m_Action = 5 Then
								itmPolyLine.Color = lColor
								itmPolyLine.Handle = lHandle
								itmPolyLine.Layer = lLayer
								itmPolyLine.Style = lStyle
								itmPolyLine.Width = lWidth
								itmPolyLine.x1 = VB6.CopyArray(x1)
								itmPolyLine.y1 = VB6.CopyArray(y1)
								itmPolyLine.z1 = VB6.CopyArray(z1)
								itmPolyLine.x2 = VB6.CopyArray(x2)
								itmPolyLine.y2 = VB6.CopyArray(y2)
								itmPolyLine.z2 = VB6.CopyArray(z2)
								itmPolyLine.zOrder = 0
								itmPolyLine.Key = sKey
								itmPolyLine.Properties = VB6.CopyArray(TheProperty)
								itmPolyLine.Elevation3D = AvCoord(1)
								itmPolyLine.Height3D = AvCoord(2)
								If m_Action = 1 Then
									Call AddPolyLine(itmPolyLine)
								ElseIf m_Action = 5 Then 
									Call GetPolyLineBorder(itmPolyLine)
								End If
							ElseIf m_Action = 2 Then 
								If flag3D Then
									Call TransformArray(x1, y1, mat3x3)
									Call TransformArray(x2, y2, mat3x3)
								End If
								For iLine = 1 To UboundSngX(x1)
									Call prgGlobals.oModSxd(m_Index).SxdLineEx(x1(iLine), y1(iLine), x2(iLine), y2(iLine), lColor, lWidth, lStyle)
								Next iLine
							End If
						End If
					End If
				End If
				
NextFile: 
				' Advances to the next record by the current length; every skip jumps here, so the
				' walk always moves past the record.
				Call IncInteger(iItemPtr, lPolyhedric)
			End If
		End While
		' Releases the rich text helper created with the method's locals.
		cText = Nothing
		AnalyzeMemory = True
		' Depth is restored before returning to a caller that may itself be inside a block.
		lStack = lStack - 1
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Widens the shared extent box with both ends of the line; when m_MaxItem is 1 the box is
	''' first collapsed onto the start point, so the first counted item replaces whatever the box
	''' held.
	''' </summary>
	Private Function GetLineBorder(ByRef gLine As ALine) As Boolean
		If m_MaxItem = 1 Then
			x_Min = gLine.x1
			y_Min = gLine.y1
			z_Min = gLine.z1
			x_Max = gLine.x1
			y_Max = gLine.y1
			z_Max = gLine.z1
		End If
		
		' FindMaxMinXYZ takes the point and then each maximum before its minimum; the same call
		' shape is used by every border method.
		Call FindMaxMinXYZ(gLine.x1, gLine.y1, gLine.z1, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		Call FindMaxMinXYZ(gLine.x2, gLine.y2, gLine.z2, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		
		GetLineBorder = True
	End Function
	
	''' <summary>
	''' Writes attributes from gLine and a Properties child; it returns False, and writes nothing,
	''' when there is no current Drawing node.
	''' </summary>
	Private Function AddLine(ByRef gLine As ALine) As Boolean

		' Add a new Line object to the current drawing object
		
		Dim oXMLLine As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		oXMLLine = oXMLDoc.CreateElement("Line")
		
		' Handles are written only at depth 1, so items read from block data carry no Handle
		' attribute.
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gLine.Handle
			oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		' String fields go through XmlString before being set; numeric fields go through ValToXML
		' or implicit conversion.
		oXMLAttrib.Value = XmlString(gLine.Key)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gLine.Layer
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gLine.Color
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gLine.Width
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gLine.Style
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gLine.zOrder
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gLine.Elevation3D)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gLine.Height3D)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x1")
		oXMLAttrib.Value = ValToXML(gLine.x1)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y1")
		oXMLAttrib.Value = ValToXML(gLine.y1)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z1")
		oXMLAttrib.Value = ValToXML(gLine.z1)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x2")
		oXMLAttrib.Value = ValToXML(gLine.x2)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y2")
		oXMLAttrib.Value = ValToXML(gLine.y2)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z2")
		oXMLAttrib.Value = ValToXML(gLine.z2)
		oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		' Properties are written from index 1, skipping the unused slot 0, as one Property element
		' with a Value attribute per entry.
		Dim Properties() As String : Properties = VB6.CopyArray(gLine.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLLine.InsertBefore(oXMLNode, Nothing)
		
		' The element is attached last, after all its children are built.
		oXMLNodeDrawing.InsertBefore(oXMLLine, Nothing)
		
		oXMLLine = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddLine = True
		
		
		Exit Function
' As in AnalyzeMemory, errors resume at the next statement, so a failing attribute is left out and
' the rest of the element is still written.
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Widens the extent box with both ends of every segment from index 1; when m_MaxItem is 1 the
	''' box is first collapsed onto the first start point, which requires at least one segment in
	''' x1.
	''' </summary>
	Private Function GetPolyLineBorder(ByRef gPolyLine As aPolyLine) As Boolean
		Dim i As Integer
		If m_MaxItem = 1 Then
			x_Min = gPolyLine.x1(1)
			y_Min = gPolyLine.y1(1)
			z_Min = gPolyLine.z1(1)
			x_Max = gPolyLine.x1(1)
			y_Max = gPolyLine.y1(1)
			z_Max = gPolyLine.z1(1)
		End If
		
		With gPolyLine
			For i = 1 To UboundSngX(.x1)
				Call FindMaxMinXYZ(.x1(i), .y1(i), .z1(i), x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
				Call FindMaxMinXYZ(.x2(i), .y2(i), .z2(i), x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
			Next i
		End With
		GetPolyLineBorder = True
	End Function
	
	''' <summary>
	''' Writes an Arc element whose start, end and centre are named xStart, xEnd and xc (with y and
	''' z counterparts), plus a Properties child.
	''' </summary>
	Private Function AddCurveArc(ByRef gCurveArc As aCurveArc) As Boolean
		
		' Add a new Arc object to the current drawing object
		
		Dim oXMLPolyLine As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		
		
		oXMLPolyLine = oXMLDoc.CreateElement("Arc")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gCurveArc.Handle
			oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gCurveArc.Key)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gCurveArc.Layer
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gCurveArc.Color
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gCurveArc.Width
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gCurveArc.style
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gCurveArc.zOrder
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gCurveArc.Elevation3D)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gCurveArc.Height3D)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("xStart")
		oXMLAttrib.Value = ValToXML(gCurveArc.x1)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("yStart")
		oXMLAttrib.Value = ValToXML(gCurveArc.y1)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zStart")
		oXMLAttrib.Value = ValToXML(gCurveArc.z1)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("xEnd")
		oXMLAttrib.Value = ValToXML(gCurveArc.x2)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("yEnd")
		oXMLAttrib.Value = ValToXML(gCurveArc.y2)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zEnd")
		oXMLAttrib.Value = ValToXML(gCurveArc.z2)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("xc")
		oXMLAttrib.Value = ValToXML(gCurveArc.xc)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("yc")
		oXMLAttrib.Value = ValToXML(gCurveArc.yc)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zc")
		oXMLAttrib.Value = ValToXML(gCurveArc.zc)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gCurveArc.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLPolyLine.InsertBefore(oXMLNode, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLPolyLine, Nothing)
		
		oXMLPolyLine = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddCurveArc = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Writes a PolyLine element whose Lines child holds one Line element per segment from index 1,
	''' followed by a Properties child.
	''' </summary>
	Private Function AddPolyLine(ByRef gPolyLine As aPolyLine) As Boolean
		
		' Add a new PolyLine object to the current drawing object
		
		Dim oXMLPolyLine As XmlNode
		Dim oXMLLine As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		
		
		oXMLPolyLine = oXMLDoc.CreateElement("PolyLine")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gPolyLine.Handle
			oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gPolyLine.Key)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gPolyLine.Layer
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gPolyLine.Color
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gPolyLine.Width
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gPolyLine.Style
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gPolyLine.zOrder
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gPolyLine.Elevation3D)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gPolyLine.Height3D)
		oXMLPolyLine.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Lines")
		Dim i As Integer
		With gPolyLine
			' UboundSngX of x1 sets the segment count; the other five arrays need at least that
			' many elements.
			For i = 1 To UboundSngX(.x1)
				oXMLLine = oXMLDoc.CreateElement("Line")
				
				oXMLAttrib = oXMLDoc.CreateAttribute("x1")
				oXMLAttrib.Value = ValToXML(.x1(i))
				oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("y1")
				oXMLAttrib.Value = ValToXML(.y1(i))
				oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("z1")
				oXMLAttrib.Value = ValToXML(.z1(i))
				oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("x2")
				oXMLAttrib.Value = ValToXML(.x2(i))
				oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("y2")
				oXMLAttrib.Value = ValToXML(.y2(i))
				oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("z2")
				oXMLAttrib.Value = ValToXML(.z2(i))
				oXMLLine.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLNode.InsertBefore(oXMLLine, Nothing)
			Next i
			
			oXMLPolyLine.InsertBefore(oXMLNode, Nothing)
		End With
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gPolyLine.Properties)
		
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
			
		
		oXMLPolyLine.InsertBefore(oXMLNode, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLPolyLine, Nothing)
		
		oXMLLine = Nothing
		oXMLPolyLine = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddPolyLine = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Widens the box with every vertex from index 1, seeding from vertex 1 when m_MaxItem is 1.
	''' </summary>
	Private Function GetShapeBorder(ByRef gShape As aShape) As Boolean
		Dim i As Integer
		If m_MaxItem = 1 Then
			x_Min = gShape.x(1)
			y_Min = gShape.y(1)
			z_Min = gShape.z(1)
			x_Max = gShape.x(1)
			y_Max = gShape.y(1)
			z_Max = gShape.z(1)
		End If
		
		With gShape
			For i = 1 To UboundSngX(.x)
				Call FindMaxMinXYZ(.x(i), .y(i), .z(i), x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
			Next i
		End With
		GetShapeBorder = True
	End Function
	
	''' <summary>
	''' Writes a Shape element: style attributes, a Vertices child with one Vertex per point from
	''' index 1, fill attributes from ShapeT and a Properties child.
	''' </summary>
	Private Function AddShape(ByRef gShape As aShape) As Boolean
		On Error GoTo Error_Renamed
		
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLShape As XmlNode
		Dim oXMLVertex As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		Dim i As Integer
		
		
		
		oXMLShape = oXMLDoc.CreateElement("Shape")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gShape.Handle
			oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gShape.Key)
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gShape.Layer
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gShape.Color
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gShape.Width
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gShape.Style
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gShape.zOrder
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gShape.Elevation3D)
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gShape.Height3D)
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Vertices")
		With gShape
			For i = 1 To UboundSngX(.x)
				oXMLVertex = oXMLDoc.CreateElement("Vertex")
				
				oXMLAttrib = oXMLDoc.CreateAttribute("x")
				oXMLAttrib.Value = ValToXML(.x(i))
				oXMLVertex.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("y")
				oXMLAttrib.Value = ValToXML(.y(i))
				oXMLVertex.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("z")
				oXMLAttrib.Value = ValToXML(.z(i))
				oXMLVertex.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLNode.InsertBefore(oXMLVertex, Nothing)
			Next i
			
			oXMLShape.InsertBefore(oXMLNode, Nothing)
		End With
		
		' The fill attributes are set on the Shape element itself after the Vertices child has
		' been attached; attributes and child elements are kept apart, so this order does not move
		' them.
		oXMLAttrib = oXMLDoc.CreateAttribute("ShapeType")
		oXMLAttrib.Value = CInt(gShape.ShapeType)
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FillType")
		oXMLAttrib.Value = gShape.ShapeT.iType
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FillHatchIndex")
		oXMLAttrib.Value = gShape.ShapeT.lHatchIndex
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FillForeColor")
		oXMLAttrib.Value = gShape.ShapeT.iInForeColor
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FillBackColor")
		oXMLAttrib.Value = gShape.ShapeT.iInBackColor
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FillPattern")
		' sPattern has already been converted, or replaced by an image name, in AnalyzeMemory
		' according to the fill type.
		oXMLAttrib.Value = gShape.ShapeT.sPattern
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FillFlags")
		oXMLAttrib.Value = gShape.ShapeT.lFlags
		oXMLShape.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
			Dim Properties() As String : Properties = VB6.CopyArray(gShape.Properties)
			For i = 1 To UboundStrX(Properties)
				oXMLSubNode = oXMLDoc.CreateElement("Property")
				oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
				oXMLSubNodeAttrib.Value = XmlString(Properties(i))
				oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
				
				oXMLNode.InsertBefore(oXMLSubNode, Nothing)
			Next i
		
		
		oXMLShape.InsertBefore(oXMLNode, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLShape, Nothing)
		
		oXMLShape = Nothing
		oXMLVertex = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddShape = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Widens the box with a single point, seeding from it when m_MaxItem is 1.
	''' </summary>
	Private Function GetPointBorder(ByRef gPoint As aPoint) As Boolean
		If m_MaxItem = 1 Then
			x_Min = gPoint.x
			y_Min = gPoint.y
			z_Min = gPoint.z
			x_Max = gPoint.x
			y_Max = gPoint.y
			z_Max = gPoint.z
		End If
		Call FindMaxMinXYZ(gPoint.x, gPoint.y, gPoint.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		GetPointBorder = True
	End Function
	
	''' <summary>
	''' Writes a Point element with x, y, z and a Properties child under the current Drawing.
	''' </summary>
	Private Function AddPoint(ByRef gPoint As aPoint) As Boolean
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLPoint As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		
		
		oXMLPoint = oXMLDoc.CreateElement("Point")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gPoint.Handle
			oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gPoint.Key)
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gPoint.Layer
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gPoint.Color
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gPoint.Width
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gPoint.Style
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gPoint.zOrder
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gPoint.Elevation3D)
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gPoint.Height3D)
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x")
		oXMLAttrib.Value = ValToXML(gPoint.x)
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y")
		oXMLAttrib.Value = ValToXML(gPoint.y)
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z")
		oXMLAttrib.Value = ValToXML(gPoint.z)
		oXMLPoint.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gPoint.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLPoint.InsertBefore(oXMLNode, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLPoint, Nothing)
		
		oXMLPoint = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddPoint = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Writes a Data element carrying only handle, key, layer and properties.
	''' </summary>
	Private Function AddData(ByRef gData As aData) As Boolean
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLData As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		oXMLData = oXMLDoc.CreateElement("Data")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gData.Handle
			oXMLData.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gData.Key)
		oXMLData.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gData.Layer
		oXMLData.Attributes.SetNamedItem(oXMLAttrib)
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gData.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLData.InsertBefore(oXMLNode, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLData, Nothing)
		
		oXMLData = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddData = True
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	''' <summary>
	''' Adds the insertion point and the point offset by TextWidth and Height: a text at (10,20)
	''' with width 30 and height 5 adds (10,20) and (40,25). The transform is not applied.
	''' </summary>
	Private Function GetTextBorder(ByRef gText As aText) As Boolean
		If m_MaxItem = 1 Then
			x_Min = gText.x
			y_Min = gText.y
			z_Min = gText.z
			x_Max = gText.x
			y_Max = gText.y
			z_Max = gText.z
		End If
		Call FindMaxMinXYZ(gText.x, gText.y, gText.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		Call FindMaxMinXYZ(gText.x + gText.TextWidth, gText.y + gText.Height, gText.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		GetTextBorder = True
	End Function
	
	''' <summary>
	''' Writes a Text element with the text, style, position, height, font number and 1/0 font
	''' flags, followed by a Properties child and a Transform child.
	''' </summary>
	Private Function AddText(ByRef gText As aText) As Boolean
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLText As XmlNode
		Dim oXMLTrans As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		
		
		oXMLText = oXMLDoc.CreateElement("Text")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gText.Handle
			oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Text")
		Dim s As String : s = XmlString(gText.Text)
		oXMLAttrib.Value = s
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gText.Key)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gText.Layer
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gText.Color
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gText.Width
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gText.Style
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gText.zOrder
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gText.Elevation3D)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gText.Height3D)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x")
		oXMLAttrib.Value = ValToXML(gText.x)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y")
		oXMLAttrib.Value = ValToXML(gText.y)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z")
		oXMLAttrib.Value = ValToXML(gText.z)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height")
		oXMLAttrib.Value = ValToXML(gText.Height)
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FontNumber")
		oXMLAttrib.Value = gText.FontNumber
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Bold")
		' Booleans are written as 1 or 0 rather than True or False.
		If gText.Bold Then
			oXMLAttrib.Value = 1
		Else
			oXMLAttrib.Value = 0
		End If
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Italic")
		If gText.Italic Then
			oXMLAttrib.Value = 1
		Else
			oXMLAttrib.Value = 0
		End If
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("StrikeOut")
		If gText.StrikeOut Then
			oXMLAttrib.Value = 1
		Else
			oXMLAttrib.Value = 0
		End If
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Underline")
		If gText.Underline Then
			oXMLAttrib.Value = 1
		Else
			oXMLAttrib.Value = 0
		End If
		oXMLText.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gText.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLText.InsertBefore(oXMLNode, Nothing)
		
		Dim Trans3x3(,) As Single
		Trans3x3 = VB6.CopyArray(gText.Trans3x3)
		
		oXMLTrans = oXMLDoc.CreateElement("Transform")
		
		Dim j As Integer
		' Transform attributes are named a<row><col> from index 1; for the 3x3 arrays used here
		' (bounds 0 to 3) that gives a11 to a33, nine attributes, with row 0 and column 0 not
		' written.
		For i = 1 To UBound(Trans3x3, 1)
			For j = 1 To UBound(Trans3x3, 2)
				oXMLAttrib = oXMLDoc.CreateAttribute("a" & VB6.Format(i) & VB6.Format(j))
				oXMLAttrib.Value = ValToXML(Trans3x3(i, j))
				oXMLTrans.Attributes.SetNamedItem(oXMLAttrib)
			Next 
		Next 
		
		oXMLText.InsertBefore(oXMLTrans, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLText, Nothing)
		
		oXMLText = Nothing
		oXMLTrans = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddText = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	''' <summary>
	''' Writes a Document element with the text, style, position, font number, page width and font
	''' size, then Properties and Transform children.
	''' </summary>
	Private Function AddDocument(ByRef gDocument As aDocument) As Boolean
		' Errors resume at the next statement, as in the other Add* methods.
		On Error Resume Next
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLDocument As XmlNode
		Dim oXMLTrans As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		
		
		oXMLDocument = oXMLDoc.CreateElement("Document")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gDocument.Handle
			oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Text")
		' Line breaks in the text are replaced with the marker <l> before the text is stored in
		' the attribute.
		Call Replacement(gDocument.Text, vbNewLine, "<l>")
		Dim s As String : s = XmlString(gDocument.Text)
		oXMLAttrib.Value = s
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gDocument.Key)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gDocument.Layer
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gDocument.color
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gDocument.Width
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gDocument.style
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gDocument.Elevation3D)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gDocument.Height3D)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x")
		oXMLAttrib.Value = ValToXML(gDocument.x)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y")
		oXMLAttrib.Value = ValToXML(gDocument.y)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z")
		oXMLAttrib.Value = ValToXML(gDocument.z)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FontNumber")
		oXMLAttrib.Value = gDocument.FontNumber
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("PageWidth")
		oXMLAttrib.Value = ValToXML(gDocument.BoxPageWidth)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("FontSize")
		oXMLAttrib.Value = ValToXML(gDocument.FontSize)
		oXMLDocument.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gDocument.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLDocument.InsertBefore(oXMLNode, Nothing)
		
		Dim Trans3x3(,) As Single
		Trans3x3 = gDocument.Trans3x3
		
		
		oXMLTrans = oXMLDoc.CreateElement("Transform")
		
		Dim j As Integer
		For i = 1 To UBound(Trans3x3, 1)
			For j = 1 To UBound(Trans3x3, 2)
				oXMLAttrib = oXMLDoc.CreateAttribute("a" & VB6.Format(i) & VB6.Format(j))
				oXMLAttrib.Value = ValToXML(Trans3x3(i, j))
				oXMLTrans.Attributes.SetNamedItem(oXMLAttrib)
			Next 
		Next 
		
		oXMLDocument.InsertBefore(oXMLTrans, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLDocument, Nothing)
		
		oXMLDocument = Nothing
		oXMLTrans = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddDocument = True
		
	End Function
	
	''' <summary>
	''' Only the insertion point is added here; the block's own items are measured when
	''' AnalyzeMemory reads them in the same pass.
	''' </summary>
	Private Function GetBlockBorder(ByRef gBlock As aBlock) As Boolean
		If m_MaxItem = 1 Then
			x_Min = gBlock.x
			y_Min = gBlock.y
			z_Min = gBlock.z
			x_Max = gBlock.x
			y_Max = gBlock.y
			z_Max = gBlock.z
		End If
		Call FindMaxMinXYZ(gBlock.x, gBlock.y, gBlock.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		GetBlockBorder = True
		
	End Function
	
	''' <summary>
	''' Writes a Block element naming the block, with its insertion point, Properties and Transform;
	''' the block's contents go to the separate Drawing element that AnalyzeMemory creates.
	''' </summary>
	Private Function AddBlock(ByRef gBlock As aBlock) As Boolean
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLBlock As XmlNode
		Dim oXMLTrans As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		
		
		oXMLBlock = oXMLDoc.CreateElement("Block")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gBlock.Handle
			oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("BlockName")
		oXMLAttrib.Value = gBlock.blockname
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gBlock.Key)
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gBlock.Layer
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gBlock.Color
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gBlock.Width
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gBlock.Style
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gBlock.zOrder
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gBlock.Elevation3D)
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gBlock.Height3D)
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x")
		oXMLAttrib.Value = ValToXML(gBlock.x)
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y")
		oXMLAttrib.Value = ValToXML(gBlock.y)
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z")
		oXMLAttrib.Value = ValToXML(gBlock.z)
		oXMLBlock.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gBlock.Properties)
		
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLBlock.InsertBefore(oXMLNode, Nothing)
		
		Dim Trans3x3(,) As Single
		Trans3x3 = VB6.CopyArray(gBlock.Trans3x3)
		
		
		oXMLTrans = oXMLDoc.CreateElement("Transform")
		
		Dim j As Integer
		For i = 1 To UBound(Trans3x3, 1)
			For j = 1 To UBound(Trans3x3, 2)
				oXMLAttrib = oXMLDoc.CreateAttribute("a" & VB6.Format(i) & VB6.Format(j))
				oXMLAttrib.Value = ValToXML(Trans3x3(i, j))
				oXMLTrans.Attributes.SetNamedItem(oXMLAttrib)
			Next 
		Next 
		
		oXMLBlock.InsertBefore(oXMLTrans, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLBlock, Nothing)
		
		oXMLBlock = Nothing
		oXMLTrans = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddBlock = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	
	''' <summary>
	''' Adds the corners of the axis-aligned box around centre and radii: centre (10,5) with aR 4
	''' and bR 2 adds (6,3) and (14,7). When m_MaxItem is 1 the box is first collapsed onto the
	''' centre.
	''' </summary>
	Private Function GetEllipseBorder(ByRef gEllipse As aEllipse) As Boolean
		If m_MaxItem = 1 Then
			x_Min = gEllipse.x
			y_Min = gEllipse.y
			z_Min = gEllipse.z
			x_Max = gEllipse.x
			y_Max = gEllipse.y
			z_Max = gEllipse.z
		End If
		Call FindMaxMinXYZ(gEllipse.x - gEllipse.aR, gEllipse.y - gEllipse.bR, gEllipse.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		Call FindMaxMinXYZ(gEllipse.x + gEllipse.aR, gEllipse.y + gEllipse.bR, gEllipse.z, x_Max, x_Min, y_Max, y_Min, z_Max, z_Min)
		GetEllipseBorder = True
		
	End Function
	
	''' <summary>
	''' Writes an Ellipse element with centre, radii aR and bR, Properties and Transform.
	''' </summary>
	Private Function AddEllipse(ByRef gEllipse As aEllipse) As Boolean
		On Error GoTo Error_Renamed
		
		
		
		If oXMLNodeDrawing Is Nothing Then
			Exit Function
		End If
		
		Dim oXMLEllipse As XmlNode
		Dim oXMLTrans As XmlNode
		Dim oXMLNode As XmlNode
		Dim oXMLAttrib As XmlAttribute
		Dim oXMLSubNode As XmlNode
		Dim oXMLSubNodeAttrib As XmlAttribute
		
		
		
		oXMLEllipse = oXMLDoc.CreateElement("Ellipse")
		
		If lStack = 1 Then
			oXMLAttrib = oXMLDoc.CreateAttribute("Handle")
			oXMLAttrib.Value = gEllipse.Handle
			oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		End If
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Key")
		oXMLAttrib.Value = XmlString(gEllipse.Key)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Layer")
		oXMLAttrib.Value = gEllipse.Layer
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Color")
		oXMLAttrib.Value = gEllipse.Color
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Width")
		oXMLAttrib.Value = gEllipse.Width
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Style")
		oXMLAttrib.Value = gEllipse.Style
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("zOrder")
		oXMLAttrib.Value = gEllipse.zOrder
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Elevation3D")
		oXMLAttrib.Value = ValToXML(gEllipse.Elevation3D)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("Height3D")
		oXMLAttrib.Value = ValToXML(gEllipse.Height3D)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("x")
		oXMLAttrib.Value = ValToXML(gEllipse.x)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("y")
		oXMLAttrib.Value = ValToXML(gEllipse.y)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("z")
		oXMLAttrib.Value = ValToXML(gEllipse.z)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		
		oXMLAttrib = oXMLDoc.CreateAttribute("aR")
		oXMLAttrib.Value = ValToXML(gEllipse.aR)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLAttrib = oXMLDoc.CreateAttribute("bR")
		oXMLAttrib.Value = ValToXML(gEllipse.bR)
		oXMLEllipse.Attributes.SetNamedItem(oXMLAttrib)
		
		oXMLNode = oXMLDoc.CreateElement("Properties")
		Dim Properties() As String : Properties = VB6.CopyArray(gEllipse.Properties)
		Dim i As Integer
		For i = 1 To UboundStrX(Properties)
			oXMLSubNode = oXMLDoc.CreateElement("Property")
			oXMLSubNodeAttrib = oXMLDoc.CreateAttribute("Value")
			oXMLSubNodeAttrib.Value = XmlString(Properties(i))
			oXMLSubNode.Attributes.SetNamedItem(oXMLSubNodeAttrib)
			
			oXMLNode.InsertBefore(oXMLSubNode, Nothing)
		Next 
		
		oXMLEllipse.InsertBefore(oXMLNode, Nothing)
		
		Dim Trans3x3(,) As Single
		Trans3x3 = VB6.CopyArray(gEllipse.Trans3x3)
		
		oXMLTrans = oXMLDoc.CreateElement("Transform")
		
		Dim j As Integer
		For i = 1 To UBound(Trans3x3, 1)
			For j = 1 To UBound(Trans3x3, 2)
				oXMLAttrib = oXMLDoc.CreateAttribute("a" & VB6.Format(i) & VB6.Format(j))
				oXMLAttrib.Value = ValToXML(Trans3x3(i, j))
				oXMLTrans.Attributes.SetNamedItem(oXMLAttrib)
			Next 
		Next 
		
		oXMLEllipse.InsertBefore(oXMLTrans, Nothing)
		
		oXMLNodeDrawing.InsertBefore(oXMLEllipse, Nothing)
		
		oXMLEllipse = Nothing
		oXMLTrans = Nothing
		oXMLNode = Nothing
		oXMLSubNode = Nothing
		oXMLAttrib = Nothing
		oXMLSubNodeAttrib = Nothing
		AddEllipse = True
		
		
		Exit Function
Error_Renamed: 
		Resume Next
		
	End Function
	
	''' <summary>
	''' Appends one Image element with Name, Type and Data under Images unless one with the same
	''' name and type already exists; it does nothing when no Images node exists, which is the case
	''' outside action 1.
	''' </summary>
	Private Sub WriteImage(ByRef sName As String, ByRef lType As Byte, ByRef vData() As Byte)
		If Not oXMLNodeImages Is Nothing Then
			Dim oXMLNodeImage As XmlNode
			If oXMLNodeImages.SelectSingleNode("Image[@Name='" & sName & "' and @Type='" & VB6.Format(lType) & "']") Is Nothing Then
				Dim oXMLAttrib As XmlAttribute
				
				oXMLNodeImage = oXMLDoc.CreateElement("Image")
				oXMLNodeImages.InsertBefore(oXMLNodeImage, Nothing)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Name")
				oXMLAttrib.Value = sName
				oXMLNodeImage.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Type")
				oXMLAttrib.Value = VB6.Format(lType)
				oXMLNodeImage.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = oXMLDoc.CreateAttribute("Data")
				' sHexByte turns the raw bytes into text for the Data attribute.
				oXMLAttrib.Value = sHexByte(vData)
				oXMLNodeImage.Attributes.SetNamedItem(oXMLAttrib)
				
				oXMLAttrib = Nothing
				oXMLNodeImage = Nothing
			End If
		End If
		
	End Sub
	
	
	
	''' <summary>
	''' Returns the document built by BeginAnalyze and AnalyzeMemory when m_Action is 1, otherwise
	''' Nothing; a later action 1 BeginAnalyze on the same instance starts a new document.
	''' </summary>
	Public Function XMLExport() As System.Xml.XmlDocument
		If m_Index = 0 Then Exit Function
		If m_Action = 1 Then
			If Not oXMLDoc Is Nothing Then
				XMLExport = oXMLDoc
			End If
		End If
	End Function
	
	
	''' <summary>
	''' Builds an XPath string literal for any value: single quotes when it has none, double quotes
	''' when it has no double quote, otherwise concat() of single-quoted pieces joined by "'" parts.
	''' For a'b"c the result is concat('a', "'", 'b"c').
	''' </summary>
	Private Function XPathLiteral(ByVal sValue As String) As String
		If Not sValue.Contains("'") Then Return "'" & sValue & "'"
		If Not sValue.Contains("""") Then Return """" & sValue & """"
		Return "concat('" & sValue.Replace("'", "', ""'"", '") & "')"
	End Function
	
	''' <summary>
	''' Empty, so ending an instance releases none of the XML references held in its fields.
	''' </summary>
	Private Sub Class_Terminate_Renamed()
		
		' Class terminate event
		
	End Sub
End Class

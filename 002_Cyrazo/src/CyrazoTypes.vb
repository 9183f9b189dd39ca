' Declares the value sets that the drawing engine and the form code pass back and forth, along
' with the plain structures that bundle item attributes and transform parameters. The form code
' uses them directly: it fills CyrazoItemType arrays for GetProperties and GetAttributes, sets
' Command to AVX_AUTO_SAVE before an XML save, reads the avAutoCadFontHScale property, and
' compares control events against avButton and avPictureBox. Some enums take their values from
' other members, so renumbering the source changes them too: FillTypeEnum, AppLanguagesE and
' mCyrazo each do this, and CyrazoFillType and avxShapeGpmTsr take named shape constants.
' CyrazoAttributes_t nests CyrazoFill_t and CyrazoText_t, so one value carries an item's whole
' attribute set.
Option Strict Off
Option Explicit On

' The public enums and structures of the Cyrazo engine. Values come from what the engine reads and
' writes (record codes, undo codes, DEVMODE paper codes, bit masks); members with no value seen in
' the code are numbered in order. A member the application spells otherwise is an alias of it.

''' <summary>Command ids set through Command; the engine reads them back as its action codes.</summary>
Public Enum CyrazoCommand
	''' <summary>
	''' None_c is 0, which is also the default of any CyrazoCommand field or variable, so an unset
	''' command reads as none.
	''' </summary>
	None_c = 0
	''' <summary>
	''' An alias is equal to its source, so a Select Case that lists both None_c and NONE as
	''' separate cases only ever reaches the first one.
	''' </summary>
	NoneCommand_c = None_c
	NoneCommand = None_c
	NONE = None_c
	Cancel_c = 1
	aCyrazoCmdCancel = Cancel_c
	CyrazoCmndCancel = Cancel_c
	AVX_CANCEL = Cancel_c
	Undo_c = 24
	CyrazoCmndUndo = Undo_c
	Redo_c = 25
	Redraw_c = 31
	REDRAW = Redraw_c
	ftfREDRAW = Redraw_c
	' Not 32: the application sends an Undo before command 32 (frmCyrazo.CyrazoCommand).
	CyrazoZoomExtents = 30
	dZoomExtents = CyrazoZoomExtents
	ZOOM_EXTENT = CyrazoZoomExtents
	Cyrazo_ZoomExtends = CyrazoZoomExtents
	AutoLimits_c = 50
	Dxf_Out_c = 68
	Change_Layer_c = 95
	Change_Color_c = 96
	Change_Ltype_c = 97
	Change_Width_c = 98
	Change_z_c = 100
	Change_h_c = 101
	Dxf_In_c = 102
	GRID = 106
	SNAP = 107
	Change_Ptype_c = 119
	PLT_Out_c = 123
	PIC_Out_c = 124
	RePaint_c = 205
	Dwg_Out_c = 214
	Dwg_In_c = 215
	''' <summary>
	''' These two are the only negative ids in the enum.
	''' </summary>
	PgPan_c = -117
	PgDynamic_c = -118
	''' <summary>
	''' All_c = 301 starts a run that counts upward, so ZoomPrevious_c is 302 and its alias is 302
	''' too. Previous_c is set to 303, which keeps the run continuous.
	''' </summary>
	All_c = 301
	dZoomAll = All_c
	Cyrazo_ZOOMALL = All_c
	ZoomPrevious_c
	Cyrazo_ZOOMPREV = ZoomPrevious_c
	Previous_c = 303
	''' <summary>
	''' From here the ids count 304 up to Erase_c at 317. Move_c is fixed at 318, so adding a member
	''' anywhere in this run pushes Erase_c to 318, and it then silently shares Move_c's id.
	''' </summary>
	ZoomMagnify_c
	Magnify_c
	Resize_c
	CalcBounds_c
	KMemWantsRePaint_c
	RedrawHandles_i
	Exit_c
	Cancel_Keep_Select_c
	Action_CancelCmd_c
	Unselect_c
	Select_All_c
	SelectPoints_c
	PickSingle_c
	Erase_c
	''' <summary>
	''' An alias does not advance the count: the next implicit member takes the alias's value plus
	''' one. This is why Move_c is exactly 318.
	''' </summary>
	CyrazoCmndErase = Erase_c
	Move_c = 318
	Copy_c
	Rotate_c
	Mirror_c
	Scale_c
	''' <summary>
	''' Scale_3d is 323 (Scale_c 322 plus one). mCyrazo.Transform_m takes this value, so renumbering
	''' here also changes that action.
	''' </summary>
	Scale_3d
	Block_c
	Block = Block_c
	''' <summary>
	''' Break_c = 325 follows Block_c and its alias Block at 324. The explicit value guards the run
	''' above in the same way as Move_c.
	''' </summary>
	Break_c = 325
	Nearest_c
	Dim_c
	D3DDistance_c
	FreehandPolyline_c
	Snap_c
	SnapToStep_c
	Change_Text_c
	Change_Font_c
	Set_All_To_HatchLayer_c
	Insert_Avx_c
	NewDrawing_c
	Load_c
	Save_c
	CyrazoCmndSave = Save_c
	''' <summary>
	''' Save_As_c = 339 is Save_c's 338 plus one.
	''' </summary>
	Save_As_c = 339
	Save_Load_c
	Print_c
	PRINT = Print_c
	''' <summary>
	''' Copy_Win 342, Cut_Win 343 and Paste_Win 344 follow Print_c at 341, and ZOOM_AREA is 345.
	''' </summary>
	Copy_Win = 342
	Cut_Win
	Paste_Win
	ZOOM_AREA
	Cyrazo_ZOOMWINDOW = ZOOM_AREA
	SmartZoomCommand = 346
	PanZoomWindowCommand
	''' <summary>
	''' The brackets are needed because Select is a keyword; the member and both aliases are 348.
	''' </summary>
	[Select]
	dSelect = [Select]
	CyrazoSelect = [Select]
	dLine = 349
	dWBlock
	Block_Done
	CyrazoHatch
	avCmdProperties
	cObjectProperties = avCmdProperties
	''' <summary>
	''' cAddPoint = 354 is avCmdProperties' 353 plus one.
	''' </summary>
	cAddPoint = 354
	cPrintPreview
	PreparePrint
	''' <summary>
	''' AVX_AUTO_SAVE is 357; the auto-save timer sets Command to it just before writing the XML
	''' copy.
	''' </summary>
	AVX_AUTO_SAVE
	CYRAZO_PICTUREFILE
	Cyrazo_Suspend
	aviat
	''' <summary>
	''' avito is the last command id, at 361.
	''' </summary>
	avito
End Enum

''' <summary>Ids of Get/SetCyrazoProperty, in the order GetCyrazoProperty and the property file
''' take them; then the application's spellings of them, then ids only the application sets.</summary>
Public Enum CyrazoProp
	''' <summary>
	''' SaveOnExit_p is id 0 and each following line adds one, so a member's position in this run is
	''' its id. Inserting, removing or reordering a member renumbers every id below it, as both the
	''' engine and the property file see them.
	''' </summary>
	SaveOnExit_p
	SelectContinuousOn_p
	ColorPenIndex_p
	PrintPaperRGBColor_p
	WidthPen_p
	LineStyle_p
	PointStyle_p
	DividePointType_p
	PointRadius_p
	Elevation3D_p
	Height3D_p
	SnapOn_p
	SnapStepX_p
	SnapStepY_p
	GridOn_p
	GridStepX_p
	GridStepY_p
	HatchDistance_p
	HatchAngle_p
	HatchInside_p
	HatchBorder_p
	HatchMask_p
	MirrorStay_p
	SelectStay_p
	ScaleStay_p
	ScaleEqual_p
	RotateStay_p
	SelectCursorSize_p
	CrossCircleSize_p
	ScreenXFactor_p
	CircleSectors_p
	xMin_p
	yMin_p
	zMin_p
	xMax_p
	yMax_p
	zMax_p
	DownLeftFactor_p
	UpRightFactor_p
	WallWidth_p
	CopyInOutWidth_p
	FontNumber_p
	TextScale_p
	LineStyleScale_p
	DimScale_p
	DimDist_p
	DimTextVerticalToLine_p
	DimTextAbove_p
	DimTextHorizontal_p
	DimArrowSize_p
	DimTickSize_p
	DimOutExtLines_p
	DimInExtLines_p
	DimTextFont_p
	DimTextScale_p
	DimDecimal_p
	DimDefText_p
	DimFactor_p
	DimArrowType_p
	AngleDefText_p
	AngleFactor_p
	PrintUnit_MM_p
	PrintLandScapeOn_p
	PrintFactorX_p
	PrintFactorY_p
	PrintAllOn_p
	PrintExtendsOn_p
	PrintPaperX_MM_p
	PrintPaperY_MM_p
	PrintPaperMarginXY_MM_p
	SelectEnabled_p
	DialogEnabled_p
	LayerPen_p
	Language_p
	FontName_p
	FontBold_p
	FontItalic_p
	FontStrikethrough_p
	FontUnderline_p
	FontCharset_p
	FontSize_p
	WinFontsEnabled_p
	FillType_p
	ShapeZorderOn_p
	SelectRegionOn_p
	SelectInsideShapeOn_p
	RegionMarkWidth_p
	RegionRGBColor_p
	RegionBoundingBoxOn_p
	AnimationOn_p
	AnimationInterVal_p
	TilePictureFile_p
	PatternsOn_p
	CheckBackColorOn_p
	FixedSizeText_p
	GridLinesOn_p
	CrossHairStyle_p
	SelectCursorHideOn_p
	SelectCursorMousePointer_p
	SelectCursorFile_p
	UndoRedoOn_p
	RegionDragDisable_p
	FixedSizePoint_p
	MinTextSize_p
	MinPointSize_p
	CrossHairRGBColor_p
	GridRGBColor_p
	ACADVersion_p
	OriginTopLeft_p
	TransparentPicOn_p
	PixelWidth_MM_p
	RoundEndCapOn_p
	OnlyLinesACADExportOn_p
	OnLoadAutoLimitsOn_p
	TextWidthToHeightFactor_p
	TextInitWidth_p
	TextInitHeight_p
	MouseDrawing_p
	XMLencoding_p
	CrossHairOff_p
	ZoomFactor_p
	PltTextQuality_p
	TextAlignWidth_p
	VectorTextExportOn_p
	PltUnit_p
	PrintAllBlackOn_p
	ACADPaperSpaceOn_p
	OLEDropMode_p
	ShowRealPixelWidth_p
	MagnifyScale_p
	MagnifyLensSize_p
	SelectTextDitherOn_p
	CancelArray_p
	PltVectorTextOn_p
	AutoOSnap_p
	AutoOSnapCircleRadiusInPixels_p
	AutoOSnapApproachInPixels_p
	DimUnitFormat_p
	DimFractionalTick_p
	DimAngularUnitFormat_p
	MouseIsBlocked_p
	DXFCurveArcOn_p
	JPGCompressQuality_p
	ZoomMemoryOn_p
	DXFAttribAsTextOn_p
	DXFAttdefAsTextOn_p
	BackgroundPictureFile_p
	BackgroundPictureAlignment_p
	ComplexLineTypesSupport_p
	ScaleSensitivity_p
	FixedDocumentTextSizeOn_p
	VectorTextPresentationOn_p
	BackBitmapDrawingOn_p
	TransparentSelectBoxOn_p
	TransparentSelectBoxRGB_p
	TransparentSelectBoxOpacityPercentage_p
	TouchScreenOn_p
	SilenceOn_p
	BackBitmapSize_p
	CyrazoControlShrinkInvisibleOn_p
	CurveArcOn_p
	AntiAliasingOn_p
	ArcSegmentsLength_p
	MinCircleSectors_p
	MaxCircleSectors_p
	FitOnResize_p
	OpenGL_p
	TextExcessSpaceFactor_p
	TextExcessBackgroundColor_p
	''' <summary>
	''' SVGImportConvertToShapeOn_p is 169, the last id in the counted run. afPropLockEdit is fixed
	''' at 170, so one more member in the run above would collide with it.
	''' </summary>
	SVGImportConvertToShapeOn_p
	''' <summary>
	''' Every alias here names an earlier member explicitly, so none of them changes the count of
	''' the run above or of the tail that starts at 170.
	''' </summary>
	AVX_BackColor = PrintPaperRGBColor_p
	ColorRGBCyrazoBackColor = PrintPaperRGBColor_p
	dLineWidth = WidthPen_p
	g_lPenWidth = WidthPen_p
	PEN_WIDTH = WidthPen_p
	AC_SnapOn = SnapOn_p
	SnapOn = SnapOn_p
	SNAP_USE = SnapOn_p
	AC_Spacing_StepSize_X = SnapStepX_p
	SnapDX = SnapStepX_p
	AC_Spacing_StepSize_Y = SnapStepY_p
	SnapDY = SnapStepY_p
	AC_GridOn = GridOn_p
	CyrazoPropGrid = GridOn_p
	dShowGrid = GridOn_p
	GridOn = GridOn_p
	AC_Spacing_GridSize_X = GridStepX_p
	GridDX = GridStepX_p
	AC_Spacing_GridSize_Y = GridStepY_p
	GridDY = GridStepY_p
	AVX_PatDefDiatance = HatchDistance_p
	HatchDistance = HatchDistance_p
	Hatch_Distance = HatchDistance_p
	AVX_PatDefAngle = HatchAngle_p
	HatchAngle = HatchAngle_p
	Hatch_Angle = HatchAngle_p
	AVX_PatInsideHatch = HatchInside_p
	HatchInside = HatchInside_p
	Hatch_Inside = HatchInside_p
	AVX_PatBorder = HatchBorder_p
	HatchBorder = HatchBorder_p
	Hatch_Border = HatchBorder_p
	AVX_PatMask = HatchMask_p
	HatchUserMask = HatchMask_p
	Hatch_Mask = HatchMask_p
	AVX_MirrorStay = MirrorStay_p
	MirrorStay = MirrorStay_p
	cDoLeaveSelection = SelectStay_p
	AVX_ScaleStay = ScaleStay_p
	ScaleStay = ScaleStay_p
	AVX_RotateStay = RotateStay_p
	RotateStay = RotateStay_p
	AVX_SelectLineSize = SelectCursorSize_p
	SelectCursorSize = SelectCursorSize_p
	AVX_CircleCursor = CrossCircleSize_p
	CrossCircleSize = CrossCircleSize_p
	AVX_CircleSectors = CircleSectors_p
	CircleSectors = CircleSectors_p
	CyrazoDimScale = DimScale_p
	DIMSCALE = DimScale_p
	g_dimscale = DimScale_p
	CyrazoDimDist = DimDist_p
	DIMDLI = DimDist_p
	g_dimdist = DimDist_p
	CyrazoDimTextVerticalToLine = DimTextVerticalToLine_p
	DIMTIX = DimTextVerticalToLine_p
	DimVerticalText = DimTextVerticalToLine_p
	g_dimtextverticaltoline = DimTextVerticalToLine_p
	CyrazoDimTextAbove = DimTextAbove_p
	DIMTAD = DimTextAbove_p
	g_dimtextabove = DimTextAbove_p
	CyrazoDimTextHorizontal = DimTextHorizontal_p
	DimHorizontalText = DimTextHorizontal_p
	DIMTIH = DimTextHorizontal_p
	g_dimtexthorizontal = DimTextHorizontal_p
	CyrazoDimArrowSize = DimArrowSize_p
	DIMASZ = DimArrowSize_p
	g_DimArrowSize = DimArrowSize_p
	CyrazoDimTickSize = DimTickSize_p
	DIMTSZ = DimTickSize_p
	g_DimTickSize = DimTickSize_p
	CyrazoDimOutExtLines = DimOutExtLines_p
	DIMEXO = DimOutExtLines_p
	g_dimoutextlines = DimOutExtLines_p
	CyrazoDimInExtLines = DimInExtLines_p
	DIMEXE = DimInExtLines_p
	g_dimininextlines = DimInExtLines_p
	CyrazoDimFont = DimTextFont_p
	DIMTXTSTY = DimTextFont_p
	g_dimtextfont = DimTextFont_p
	CyrazoDimTextScale = DimTextScale_p
	DIMTXT = DimTextScale_p
	g_dimtextscale = DimTextScale_p
	CyrazoDimDecimal = DimDecimal_p
	DIMDEC = DimDecimal_p
	g_dimdecimal = DimDecimal_p
	CyrazoDimDefText = DimDefText_p
	DIMPOST = DimDefText_p
	g_dimdeftext = DimDefText_p
	CyrazoDimFactor = DimFactor_p
	DIMLFAC = DimFactor_p
	g_dimfactor = DimFactor_p
	CyrazoDimArrowType = DimArrowType_p
	DIMBLK = DimArrowType_p
	g_dimarrowtype = DimArrowType_p
	AVX_PrintUnit_MM = PrintUnit_MM_p
	PrintUnit = PrintUnit_MM_p
	Print_Unit_MM = PrintUnit_MM_p
	apLandscape = PrintLandScapeOn_p
	AVX_PrintLandScape = PrintLandScapeOn_p
	CyrazoPrintLandScapeOn = PrintLandScapeOn_p
	PrintLandScape = PrintLandScapeOn_p
	AVX_PrintFactorX = PrintFactorX_p
	PrintFactorX = PrintFactorX_p
	Print_FactorX = PrintFactorX_p
	AVX_PrintFactorY = PrintFactorY_p
	PrintFactorY = PrintFactorY_p
	Print_FactorY = PrintFactorY_p
	AVX_PrintAll = PrintAllOn_p
	CyrazoPrintAllOn = PrintAllOn_p
	PrintAll = PrintAllOn_p
	AVX_PrintExtends = PrintExtendsOn_p
	CyrazoPrintExtendsOn = PrintExtendsOn_p
	Extends = PrintExtendsOn_p
	AVX_PrintPaperX_MM = PrintPaperX_MM_p
	CyrazoPrintPaperX_MM = PrintPaperX_MM_p
	CyrazoPropDrawPaperSizeX = PrintPaperX_MM_p
	PaperWidth = PrintPaperX_MM_p
	Print_PaperX_MM = PrintPaperX_MM_p
	AVX_PrintPaperY_MM = PrintPaperY_MM_p
	CyrazoPrintPaperY_MM = PrintPaperY_MM_p
	CyrazoPropDrawPaperSizeY = PrintPaperY_MM_p
	PaperHeight = PrintPaperY_MM_p
	Print_PaperY_MM = PrintPaperY_MM_p
	apPaperMargin = PrintPaperMarginXY_MM_p
	AVX_PrintPaperMarginXY_MM = PrintPaperMarginXY_MM_p
	CyrazoPropDrawPaperMargin = PrintPaperMarginXY_MM_p
	MarginXY_MM = PrintPaperMarginXY_MM_p
	Print_PaperMarginXY_MM = PrintPaperMarginXY_MM_p
	g_DrawingLanguage = Language_p
	FontCharset = FontCharset_p
	AC_GridsLineOn = GridLinesOn_p
	AVX_GridLines = GridLinesOn_p
	GridLinesOn = GridLinesOn_p
	CyrazoUseUndoRecorder = UndoRedoOn_p
	AVX_Gridcolor = GridRGBColor_p
	dGridColor = GridRGBColor_p
	GridColor = GridRGBColor_p
	cDoPrinterPixelWidth = PixelWidth_MM_p
	CyrazoPropScreenPixelWidth = PixelWidth_MM_p
	dScreenPixelWidth = PixelWidth_MM_p
	ZOOMFACTOR = ZoomFactor_p
	AVX_PrintAllBlack = PrintAllBlackOn_p
	CyrazoPrintAllBlackOn = PrintAllBlackOn_p
	PrintAllBlack = PrintAllBlackOn_p
	dAutoOsnapStatus = AutoOSnap_p
	dSnapMarkSizePixels = AutoOSnapCircleRadiusInPixels_p
	dOSnapTolerance = AutoOSnapApproachInPixels_p
	CyrazoDimUnitFormat = DimUnitFormat_p
	DimLengthUnitFormat = DimUnitFormat_p
	g_DimUnits = DimUnitFormat_p
	CyrazoDimFractionTick = DimFractionalTick_p
	DimFractionalTick = DimFractionalTick_p
	g_DimFracTick = DimFractionalTick_p
	CyrazoDimAngUnitFormat = DimAngularUnitFormat_p
	DimAngularUnitFormat = DimAngularUnitFormat_p
	g_AngularUnitFormat = DimAngularUnitFormat_p
	intGraphicQuality = JPGCompressQuality_p
	AVX_TouchScreen = TouchScreenOn_p
	dTouchScreen = TouchScreenOn_p
	TouchScreenOn = TouchScreenOn_p
	afPropLockEdit = 170
	AVX_LockEdit = afPropLockEdit
	''' <summary>
	''' avAutoCadFontHScale is 171. ChangeTextFontNumber divides a text's drawn height by this
	''' property to get the size that Add_Text takes; for example, height 5 with a scale of 2.5
	''' gives 2.
	''' </summary>
	avAutoCadFontHScale = 171
	''' <summary>
	''' AVX_FirstCreate counts on to 172, and the tail runs without gaps to CyrazoZoomOnWhel at 211.
	''' Reordering this tail renumbers it.
	''' </summary>
	AVX_FirstCreate
	cDoForsPrinter
	ConfirmYes
	ConfirmYesDefault
	CyrazoOptimizeRedraw
	CyrazoPropDrawPaperScale
	CyrazoPropDrawPaperVertical
	CyrazoPropGetCurveAngle
	CyrazoPropScreenPixelSnap
	dAreaAccumulateMode
	DecimalSeparator
	DefaultFont
	doublePenWidth
	dPerimeterAccumulateMode
	dPerpendicularOSnapStatus
	dPicturesAllwaysAtBottom
	dShowArrowWhenCursorOutOfScreen
	dShowLineWidth
	dShowSnapMarks
	dShowText
	dTangentOSnapStatus
	dUseArchitectFont
	dZoomScreenPixelWidth
	g_AutoSaveInterval
	g_BackupChk
	g_snapGrip
	g_UILanguage
	IntegerNumberDefaultCharacter
	NumericKeypadCharacter
	NumericKeypadPasswordCharacter
	PointDescriptionHorizontalText
	PointDescriptionVerticalText
	PREVIEW_FORMAT
	RealNumberDefaultCharacter
	SingleLineFont
	UnderScoreCharacters
	XYZDescriptions
	''' <summary>
	''' This ZOOM_AREA is 209, while CyrazoCommand.ZOOM_AREA is 345, so the enum name must always
	''' qualify it.
	''' </summary>
	ZOOM_AREA
	ZOOM_TYPE
	CyrazoZoomOnWhel
End Enum

''' <summary>Record type codes of the drawing store (the byte after chrS in each record).</summary>
Public Enum CyrazoItemType
	''' <summary>
	''' Any_i is 0 and is the default of every CyrazoItemType field. The codes go from 0 to 13 with
	''' 10 and 12 unused.
	''' </summary>
	Any_i = 0
	Point_i = 1
	avpoint = Point_i
	ePoint = Point_i
	Line_i = 2
	avline = Line_i
	eALine = Line_i
	itmLine = Line_i
	Polyline_i = 3
	avpolyline = Polyline_i
	ePoly = Polyline_i
	itmPolyline = Polyline_i
	CyrazoItemLWPolyline = Polyline_i
	''' <summary>
	''' eDimension shares 4 with Block_i, so any test for block records also matches items spelled
	''' as dimensions.
	''' </summary>
	Block_i = 4
	eDimension = Block_i
	Ellipse_i = 5
	avellipse = Ellipse_i
	eOval = Ellipse_i
	itmEllipse = Ellipse_i
	CyrazoItemEllipse = Ellipse_i
	''' <summary>
	''' Text_i is 6; ChangeTextFontNumber's ObjType array is of this type.
	''' </summary>
	Text_i = 6
	avtext = Text_i
	eText = Text_i
	itmText = Text_i
	Shape_i = 7
	avShape = Shape_i
	itmVBShape = Shape_i
	CyrazoItemShape = Shape_i
	ExLines_i = 8
	Data_i = 9
	Curve_i = 11
	eSpline = Curve_i
	Document_i = 13
End Enum

''' <summary>Kind of outline a shape was made as; a picture shape carries its fill code.</summary>
Public Enum CyrazoShapeType
	''' <summary>
	''' Any_s 0 is followed by counted kinds up to Document_s at 10.
	''' </summary>
	Any_s = 0
	Point_s
	Line_s
	Polyline_s
	Rectangle_s
	RegularPolygon_s
	Arc_s
	Circle_s
	Ellipse_s
	Text_s
	Document_s
	''' <summary>
	''' This takes the same constant as CyrazoFillType.imgvWmf, so a picture shape's kind and that
	''' fill code compare equal.
	''' </summary>
	avxShapeGpmTsr = c_WMFShape
End Enum

''' <summary>Fill codes of CyrazoFill_t.iType (the shape kind codes of prgGlobals).</summary>
Public Enum CyrazoFillType
	''' <summary>
	''' Each fill code is a named shape constant. Because CyrazoFill_t.iType is a Byte, a constant
	''' above 255 would overflow when stored there.
	''' </summary>
	Transparent_ft = c_PolygonShape
	imgvPNG = c_BMPHatchShape
	imgvJPG = c_WMFHatchShape
	shpvWmf = c_ExVectorHatchShape
	Pattern_i = c_TextShape
	Future_i = c_DocumentShape
	CyrazoPatterBitmap_ft = c_BMPShape
	imgvWmf = c_WMFShape
End Enum

''' <summary>
''' The only member equals Pattern_i, so it shares whatever value c_TextShape holds.
''' </summary>
Public Enum FillTypeEnum
	FillPattern = CyrazoFillType.Pattern_i
End Enum

''' <summary>What an undo or redo step did; the order the application lists them in.</summary>
Public Enum CyrazoUndo
	''' <summary>
	''' The undo codes count from None_u 0 up to Change_u at 13.
	''' </summary>
	None_u = 0
	Cyrazo_Undo_None = None_u
	Erase_u
	Cyrazo_Undo_Erase = Erase_u
	Unerase_u
	Cyrazo_Undo_UnErase = Unerase_u
	Create_u
	Cyrazo_Undo_Create = Create_u
	Rotate_u
	Cyrazo_Undo_Rotate = Rotate_u
	Mirror_u
	Cyrazo_Undo_Mirror = Mirror_u
	Scale_u
	Cyrazo_Undo_Scale = Scale_u
	Move_u
	Cyrazo_Undo_Move = Move_u
	''' <summary>
	''' Cyrazo_Undo_Transform has no _u spelling and takes 8 (Move_u 7 plus one). Removing it would
	''' shift Zoom_u and every code after it down by one.
	''' </summary>
	Cyrazo_Undo_Transform
	Zoom_u
	Cyrazo_Undo_Zoom = Zoom_u
	Stretch_u
	Cyrazo_Undo_Stretch = Stretch_u
	Freeze_u
	Cyrazo_Undo_Freeze = Freeze_u
	Thaw_u
	Cyrazo_Undo_Thaw = Thaw_u
	Change_u
	Cyrazo_Undo_Change = Change_u
End Enum

''' <summary>Win32 DMPAPER codes, written as they are into DEVMODE.dmPaperSize.</summary>
Public Enum CyrazoPaperSize
	''' <summary>
	''' epsLetter = 1 counts up to epsFanfoldLglGerman at 41, which matches the Win32 DMPAPER
	''' numbers for these sizes.
	''' </summary>
	epsLetter = 1
	epsLetterSmall
	epsTabloid
	epsLedger
	epsLegal
	epsStatement
	epsExecutive
	epsA3
	epsA4
	epsA4Small
	epsA5
	epsB4
	epsB5
	epsFolio
	epsQuarto
	eps10x14
	eps11x17
	epsNote
	epsEnv9
	epsEnv10
	epsEnv11
	epsEnv12
	epsEnv14
	epsCSheet
	epsDSheet
	epsESheet
	epsEnvDL
	epsEnvC5
	epsEnvC3
	epsEnvC4
	epsEnvC6
	epsEnvC65
	epsEnvB4
	epsEnvB5
	epsEnvB6
	epsEnvItaly
	epsEnvMonarch
	epsEnvPersonal
	epsFanfoldUS
	epsFanfoldStdGerman
	epsFanfoldLglGerman
	''' <summary>
	''' A0, A1 and A2 are given explicit values, so their order here does not affect their values;
	''' A1 (271) is one below A0 (272).
	''' </summary>
	epsA0 = 272
	epsA1 = 271
	epsA2 = 66
	''' <summary>
	''' 256 is the Win32 code for a user-defined paper size, and the two aliases under it share that
	''' value.
	''' </summary>
	epsUser = 256
	UserDefined = epsUser
	avPaperUserDefined = epsUser
	''' <summary>
	''' Both alias sets below repeat the eps values one for one, so a size stored under any of the
	''' three names writes the same DEVMODE code.
	''' </summary>
	CyrazoInputPaperletter = epsLetter
	CyrazoInputPaperletterSmall = epsLetterSmall
	CyrazoInputPaperTabloid = epsTabloid
	CyrazoInputPaperLedger = epsLedger
	CyrazoInputPaperLegal = epsLegal
	CyrazoInputPaperStatement = epsStatement
	CyrazoInputPaperExecutive = epsExecutive
	CyrazoInputPaperA3 = epsA3
	CyrazoInputPaperA4 = epsA4
	CyrazoInputPaperA4Small = epsA4Small
	CyrazoInputPaperA5 = epsA5
	CyrazoInputPaperB4 = epsB4
	CyrazoInputPaperB5 = epsB5
	CyrazoInputPaperFolio = epsFolio
	CyrazoInputPaperQuarto = epsQuarto
	CyrazoInputPaper10x14 = eps10x14
	CyrazoInputPaper11x17 = eps11x17
	CyrazoInputPaperNote = epsNote
	CyrazoInputPaperEnvelope9 = epsEnv9
	CyrazoInputPaperEnvelope10 = epsEnv10
	CyrazoInputPaperEnvelope11 = epsEnv11
	CyrazoInputPaperEnvelope12 = epsEnv12
	CyrazoInputPaperEnvelope14 = epsEnv14
	CyrazoInputPaperCSheet = epsCSheet
	CyrazoInputPaperDSheet = epsDSheet
	CyrazoInputPaperESheet = epsESheet
	CyrazoInputPaperEnvelopeDL = epsEnvDL
	CyrazoInputPaperEnvelopeC5 = epsEnvC5
	CyrazoInputPaperEnvelopeC3 = epsEnvC3
	CyrazoInputPaperEnvelopeC4 = epsEnvC4
	CyrazoInputPaperEnvelopeC6 = epsEnvC6
	CyrazoInputPaperEnvelopeC65 = epsEnvC65
	CyrazoInputPaperEnvelopeB4 = epsEnvB4
	CyrazoInputPaperEnvelopeB5 = epsEnvB5
	CyrazoInputPaperEnvelopeB6 = epsEnvB6
	CyrazoInputPaperEnvelopeItaly = epsEnvItaly
	CyrazoInputPaperEnvelopeMonarch = epsEnvMonarch
	CyrazoInputPaperEnvelopePersonal = epsEnvPersonal
	CyrazoInputPaperFanfoldUS = epsFanfoldUS
	CyrazoInputPaperFanfoldStdGerman = epsFanfoldStdGerman
	CyrazoInputPaperFanfoldLglGerman = epsFanfoldLglGerman
	avxPaper_Letter = epsLetter
	avxPaper_LetterSmall = epsLetterSmall
	avxPaper_Tabloid = epsTabloid
	avxPaper_Ledger = epsLedger
	avxPaper_Legal = epsLegal
	avxPaper_Statement = epsStatement
	avxPaper_Executive = epsExecutive
	avxPaper_A3 = epsA3
	avxPaper_A4 = epsA4
	avxPaper_A5 = epsA5
	avxPaper_B4 = epsB4
	avxPaper_B5 = epsB5
	avxPaper_Folio = epsFolio
	avxPaper_Quarto = epsQuarto
	avxPaper_10x14 = eps10x14
	avxPaper_11x17 = eps11x17
	avxPaper_Note = epsNote
	avxPaper_Env9 = epsEnv9
	avxPaper_Env10 = epsEnv10
	avxPaper_Env11 = epsEnv11
	avxPaper_Env12 = epsEnv12
	avxPaper_Env14 = epsEnv14
	avxPaper_CSheet = epsCSheet
	avxPaper_DSheet = epsDSheet
	avxPaper_ESheet = epsESheet
	avxPaper_EnvDL = epsEnvDL
	avxPaper_EnvC5 = epsEnvC5
	avxPaper_EnvC3 = epsEnvC3
	avxPaper_EnvC4 = epsEnvC4
	avxPaper_EnvC6 = epsEnvC6
	avxPaper_EnvC65 = epsEnvC65
	avxPaper_EnvB4 = epsEnvB4
	avxPaper_EnvB5 = epsEnvB5
	avxPaper_EnvB6 = epsEnvB6
	avxPaper_EnvItaly = epsEnvItaly
	avxPaper_EnvMonarch = epsEnvMonarch
	avxPaper_EnvPersonal = epsEnvPersonal
	avxPaper_FanfoldUS = epsFanfoldUS
	avxPaper_FanfoldStdGerman = epsFanfoldStdGerman
	avxPaper_FanfoldLglGerman = epsFanfoldLglGerman
	avxPaper_A0 = epsA0
	avxPaper_A1 = epsA1
	avxPaper_A2 = epsA2
End Enum

''' <summary>Bit flags of AlignItem; the application's names are their corner and side pairs.</summary>
<Flags()> Public Enum CyrazoAlignConstants
	''' <summary>
	''' Each constant is one bit, so they combine with Or and are tested with And.
	''' </summary>
	Top_a = 1
	Bottom_a = 2
	Left_a = 4
	Right_a = 8
	Center_a = 16
	Middle_a = 32
	''' <summary>
	''' For example, avTop_Left is 1 Or 4 = 5 and avCenter is 16 Or 32 = 48. Center_a pairs with top
	''' and bottom, and Middle_a pairs with left and right.
	''' </summary>
	avTop_Left = Top_a Or Left_a
	avTop_Middle = Top_a Or Center_a
	avTop_Right = Top_a Or Right_a
	avRight_Middle = Right_a Or Middle_a
	avBottom_Right = Bottom_a Or Right_a
	avBottom_Middle = Bottom_a Or Center_a
	avBottom_Left = Bottom_a Or Left_a
	avLeft_Middle = Left_a Or Middle_a
	avCenter = Center_a Or Middle_a
End Enum

Public Enum CyrazoScrollBarsStatus
	''' <summary>
	''' BothScrollBars is 3, which is 1 Or 2, so it holds both the horizontal and the vertical bit.
	''' </summary>
	NoScrollBars = 0
	None = NoScrollBars
	dCyrazoScrollBarNone = NoScrollBars
	HorizontalScrollBar = 1
	VerticalScrollBar = 2
	BothScrollBars = 3
	Both = BothScrollBars
	afScrollBarsBoth = BothScrollBars
	CyrazoScrollBarsBoth = BothScrollBars
	dCyrazoScrollBarBoth = BothScrollBars
	Vertical_Horizon = BothScrollBars
End Enum

''' <summary>Object snap kinds; AutoOSnap holds several as bit flags (bit n is the n-th box of
''' the application's snap dialog).</summary>
<Flags()> Public Enum CyrazoOSnapType
	''' <summary>
	''' Each snap kind is a power of two; endpoint, midpoint and intersection together give 1 + 2 +
	''' 16 = 19.
	''' </summary>
	None_o = 0
	CyrazoOSnapNone = None_o
	CyrazoOSnapTypeNone = None_o
	Endpoint_o = 1
	CyrazoOSnapEndpoint = Endpoint_o
	Midpoint_o = 2
	CyrazoOSnapMidpoint = Midpoint_o
	Nearest_o = 4
	CyrazoOSnapNearest = Nearest_o
	Perpendicular_o = 8
	CyrazoOSnapPerpendicular = Perpendicular_o
	Intersection_o = 16
	CyrazoOSnapIntersection = Intersection_o
	Tangent_o = 32
	CyrazoOSnapTangent = Tangent_o
	Quadrant_o = 64
	CyrazoOSnapQuadrant = Quadrant_o
	Node_o = 128
	CyrazoOSnapNode = Node_o
	''' <summary>
	''' User_o is the ninth bit, 256, and has no alias.
	''' </summary>
	User_o = 256
End Enum

Public Enum CyrazoClickType
	''' <summary>
	''' The click kinds count from 0 to 5.
	''' </summary>
	None_ct = 0
	Point_ct
	LineVertex_ct
	SelectWindowCorner_ct
	ZoomWindowCorner_ct
	Select_ct
End Enum

Public Enum CyrazoProgress
	''' <summary>
	''' The progress stages count from 0 to 3.
	''' </summary>
	Redraw_p = 0
	Extends_p
	Autolimits_p
	FindMinMax_p
End Enum

''' <summary>How Add_Shape and Add_ShapePolyLine treat the vertices: the plain kinds take them as
''' given, the curve kinds go through CulbeVertices.</summary>
Public Enum CyrazoPolylineType
	''' <summary>
	''' Straight and its three aliases are 0; the curve kinds then count from CSpline1_pt at 1 to
	''' CBSpline_pt at 5.
	''' </summary>
	Straight = 0
	Polyline_pt = Straight
	Polygon_pt = Straight
	ItmPolyline = Straight
	CSpline1_pt
	CSpline2_pt
	OBSpline_pt
	Bezier_pt
	CBSpline_pt
End Enum

''' <summary>Language codes (telephone country codes) that GetCountry maps to message sets.</summary>
Public Enum CyrazoLanguage
	''' <summary>
	''' English is 1, with four aliases; the other languages have explicit values.
	''' </summary>
	English = 1
	Cyrazo_English = English
	ENU = English
	Cyrazo_Language_Latin = English
	aLAGLisp = English
	Greek = 30
	CyrazoGreek = Greek
	French = 33
	Italian = 39
	Spanish = 49
End Enum

Public Enum AppLanguagesE
	''' <summary>
	''' The only member mirrors CyrazoLanguage.Greek, which is 30.
	''' </summary>
	greek = CyrazoLanguage.Greek
End Enum

Public Enum CyrazoACADVersion
	''' <summary>
	''' ACAD_10 is 0 and ACAD2000 is 1.
	''' </summary>
	ACAD_10 = 0
	ACAD2000
End Enum

''' <summary>Kinds of drawn controls, in the order ParseControlPattern reads their tags; 0 is no
''' control.</summary>
Public Enum CyrazoControlType
	''' <summary>
	''' Button starts at 1 and PictureBox is 6. The form's caption handler tests avButton and its
	''' picture-file handler tests avPictureBox.
	''' </summary>
	Button = 1
	avButton = Button
	TextBox
	ComboBox
	CheckBox
	CheckOption
	PictureBox
	avPictureBox = PictureBox
	Label
	Form
End Enum

''' <summary>Drawn states of a control, in the order of modbutton.isEstate.</summary>
Public Enum CyrazoControlStatus
	''' <summary>
	''' Normal is 0, so a new status variable reads as normal.
	''' </summary>
	Normal = 0
	Pressed
	Highlighted
	Disabled
End Enum

''' <summary>BorderStyle values the control keeps (None and FixedSingle).</summary>
Public Enum CyrazoBorderStyle
	''' <summary>
	''' Opaque is an alias of FixedSingle, so both are 1.
	''' </summary>
	None = 0
	FixedSingle = 1
	Opaque = FixedSingle
End Enum

''' <summary>Layout style of drawn buttons; DrawCyrazoButton draws none for 0.</summary>
Public Enum CyrazoButtonStyle
	Standard = 0
	MacOSX = 1
End Enum

''' <summary>Settings of the cGeometry viewer: Display is the copy-pen draw mode (13) its routines
''' default to, DrawPixel the plain style of its end-point marks.</summary>
Public Enum PointStyle
	DrawPixel = 0
	Display = 13
End Enum

''' <summary>Handles of the mark region, numbered as cAvMarkRegion numbers its regions (corner 1
''' first) with the origin at bottom left; DragRgn swaps top and bottom for OriginTopLeft.</summary>
Public Enum eSelect
	''' <summary>
	''' The corners are 0 to 3, going counter-clockwise from bottom left. Side handle 4 + k lies
	''' between corners k and k + 1 (wrapping to 0); for example, MiddleRight 5 lies between
	''' BottomRight 1 and TopRight 2.
	''' </summary>
	BottomLeft = 0
	BottomRight
	TopRight
	TopLeft
	BottomMiddle
	MiddleRight
	TopMiddle
	MiddleLeft
	Midpoint
End Enum

''' <summary>Attribute numbers of SetAttributes.</summary>
Public Enum CyrazoAttributes_a
	''' <summary>
	''' The attribute numbers start at 1 (ColorShape_a) and end at 9 (StringShape_a); 0 names no
	''' attribute.
	''' </summary>
	ColorShape_a = 1
	WidthShape_a
	LinetypeShape_a
	LevelShape_a
	ElevationShape_a
	HeightShape_a
	PointstyleShape_a
	FontNumberShape_a
	StringShape_a
End Enum

''' <summary>Values of MakeVertOn/DivVertOn that ask for an area or a length of what is drawn.</summary>
Public Enum CadVertexDivide_i
	''' <summary>
	''' Only 0, 3 and 4 are named.
	''' </summary>
	None_i = 0
	Area_i = 3
	Length_i = 4
End Enum

''' <summary>DrawMode of the overlay (crosshair, rubber band) drawing, in which no control is drawn.</summary>
Public Enum enumDrawModes
	PaperPlan_c = 10
End Enum

''' <summary>TransformItems' action: a 3x3 transform, as DoCyrazoAction runs Scale_3d.</summary>
Public Enum mCyrazo
	''' <summary>
	''' Transform_m equals Scale_3d, which is 323.
	''' </summary>
	Transform_m = CyrazoCommand.Scale_3d
End Enum

''' <summary>
''' In a new CyrazoFill_t the numbers are 0 and sPattern is Nothing, not an empty string.
''' </summary>
Public Structure CyrazoFill_t
	''' <summary>
	''' A Byte holds only 0 to 255, which limits the fill codes that can be stored.
	''' </summary>
	Public iType As Byte
	Public lHatchIndex As Integer
	Public iInForeColor As Short
	Public iInBackColor As Short
	Public sPattern As String
	Public zOrder As Integer
	Public lFlags As Integer
End Structure

''' <summary>
''' A new CyrazoText_t has Text_t set to Nothing, and FontNumber_t is 0.
''' </summary>
Public Structure CyrazoText_t
	Public Text_t As String
	Public FontNumber_t As Short
	Public fBold_t As Boolean
	Public fItalic_t As Boolean
	Public fUnderline_t As Boolean
	Public fStrikeOut_t As Boolean
	Public lCharSet_t As Integer
	Public lTextLines As Integer
	Public lTextChars As Integer
End Structure

''' <summary>
''' Assigning one CyrazoAttributes_t to another copies the nested Fill_a and Text_a structures too,
''' so changing the copy leaves the source unchanged.
''' </summary>
Public Structure CyrazoAttributes_t
	Public Type_a As CyrazoItemType
	Public Color_a As Short
	Public Width_a As Short
	Public Style_a As Short
	Public Layer_a As Short
	Public Elevation3D_a As Single
	Public Height3D_a As Single
	Public ShapeType_a As CyrazoShapeType
	Public Fill_a As CyrazoFill_t
	Public Text_a As CyrazoText_t
End Structure

''' <summary>The engine's mode flags, as GetCyrazoStatus reports and SetCyrazoStatus sets them.</summary>
Public Structure CyrazoStatus_t
	''' <summary>
	''' Each mode flag is stored as a Short rather than a Boolean.
	''' </summary>
	Public zoomon As Short
	Public selecton As Short
	Public rotateon As Short
	Public mirroron As Short
	Public scaleon As Short
	Public StretchOn As Short
	Public moveon As Short
	Public lineon As Short
	Public OsnapOn As Short
	Public intersecon As Short
	Public SelectVertices As Short
	Public SnapOn As Short
	Public OrthoOn As Short
	Public GridOn As Short
	Public SelectAdd As Short
	Public pointOn As Short
End Structure

Public Structure CyrazoStretch_t
	Public xOldMin As Single
	Public yOldMin As Single
	Public xOldMax As Single
	Public yOldMax As Single
	Public xNewMin As Single
	Public yNewMin As Single
	Public xNewMax As Single
	Public yNewMax As Single
End Structure

Public Structure CyrazoMove_t
	Public xDist As Single
	Public yDist As Single
End Structure

Public Structure CyrazoRotate_t
	Public RotX As Single
	Public RotY As Single
	Public theta As Single
End Structure

Public Structure CyrazoScale_t
	Public sclx1 As Single
	Public scly1 As Single
	Public sclx2 As Single
	Public scly2 As Single
End Structure

Public Structure CyrazoMirror_t
	Public mirX1 As Single
	Public mirY1 As Single
	Public mirX2 As Single
	Public mirY2 As Single
End Structure

''' <summary>An item the auto object snap can snap to: a line (x1,y1)-(x2,y2), a point (x1,y1) or an
''' ellipse centred at (x1,y1) with radii aR, bR turned by Angle, with its bounding box.</summary>
Public Structure OsnapObject
	''' <summary>
	''' A new OsnapObject has ObjectType Any_i (0) and all of its coordinates at 0.
	''' </summary>
	Public ObjectType As CyrazoItemType
	Public x1 As Single
	Public y1 As Single
	Public x2 As Single
	Public y2 As Single
	Public aR As Single
	Public bR As Single
	Public Angle As Single
	Public Minx As Single
	Public Miny As Single
	Public Maxx As Single
	Public Maxy As Single
End Structure

' Holds one drawing view's settings (pen, text, grid, snap, hatch, dimension, print, selection,
' palette, line style, font and layer data), each kept as a private field with a D_ default, a
' property that often range-checks the value, and in many cases a Def_ function that returns the
' default. The constructor resolves the instance index and then InitProperties loads every default
' and builds the colour palette, line style table and font table. Those tables and the 256-entry
' layer table are also built on demand whenever their count field is still 0. Several setters
' reach the oModSxd, oModSxd2, oDim, oBmpScreen and oAvControls objects selected by avIndex to
' erase cached zoom files, redraw, or forward line style and layer data. ReadCyrazoProperties and
' WriteCyrazoProperties exchange settings as flat ByRef values with Booleans as 1 or 0, and the
' first read turns on the screen-size clamping of the cursor sizes.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class cCyrazoProp
	
	''' <summary>
	''' Instance index that avIndex returns and that every call into oModSxd, oModSxd2, oDim,
	''' oBmpScreen and oAvControls uses; the value 0 counts as unset and makes avIndex fall back to
	''' o_index.
	''' </summary>
	Private m_Index As Integer
	''' <summary>
	''' Created in New only after InitProperties has run, so nothing called from InitProperties can
	''' use it.
	''' </summary>
	Public oAutoOSnap As cAutoOSnap
	''' <summary>
	''' Raised by the setters of LayerPen, TextScale, FontNumber, Height3D, Elevation3D, LineStyle,
	''' PointStyle, WidthPen and ColorPenIndex, including when LoadProperties assigns them; no code
	''' in this class ever sets it back to False.
	''' </summary>
	Public fStyleChanged As Boolean
	
	''' <summary>
	''' Stays False until ReadCyrazoProperties runs. Until then CheckCrossCircleSize and
	''' CheckSelectCursorSize do nothing, so sizes set in the constructor are not clamped against a
	''' ScaleWidth and ScaleHeight that are still 0.
	''' </summary>
	Dim fStart As Boolean
	
	'Color pen properties
	Private m_MaxClr As Short
	''' <summary>
	''' Smallest palette upper bound that SetPalette accepts; an array whose last index is below 15
	''' makes SetPalette rebuild the default palette instead.
	''' </summary>
	Private Const D_MaxClr As Short = 15
	
	''' <summary>
	''' Upper bound of sLineStylesSet and fIsComplexLineStyle, whose entries run from 1 to this
	''' value with element 0 unused; while it is 0 every line style method first calls
	''' InitLineStyles.
	''' </summary>
	Private m_MaxLineStyles As Short
	Private Const D_MaxLineStyles As Short = 1
	
	'CrossHair (Zero line) Style
	Private m_CrossHairStyle As Integer
	Private Const D_CrossHairStyle As Integer = 0
	
	Private m_ColorPenIndex As Short
	Private Const D_ColorPenIndex As Short = 0
	
	Private m_ColorBackgroundIndex As Short
	''' <summary>
	''' The background, grid, selection and crosshair pseudo indexes 256 to 259 lie above the
	''' palette upper bound of 255 that SetPalette and NearestPaletteIndexColor enforce, so
	''' GetPalColor can test for them before it looks at a real palette entry.
	''' </summary>
	Private Const D_ColorBackgroundIndex As Short = 256
	
	Private m_ColorGridIndex As Short
	Private Const D_ColorGridIndex As Short = 257
	
	Private m_ColorSelectionIndex As Short
	Private Const D_ColorSelectionIndex As Short = 258
	
	Private m_ColorCrossHairIndex As Short
	Private Const D_ColorCrossHairIndex As Short = 259
	
	Private m_GridRGBColor As Integer
	Private Const D_GridRGBColor As Integer = &HC0C0C0
	
	Private m_CrossHairRGBColor As Integer
	Private Const D_CrossHairRGBColor As Integer = 0
	
	''' <summary>
	''' Screen background used by GetPalColor, cCheckWithBackground and GridMaskPen while not
	''' printing; InitProperties does not assign it, so it stays 0 until BackColor is set.
	''' </summary>
	Private m_Backcolor As Integer
	
	''' <summary>
	''' Line style definition strings; a definition that contains "[" is flagged in the parallel
	''' fIsComplexLineStyle array by SetLineStyle, SetLineStyles and LoadLineStyles.
	''' </summary>
	Private sLineStylesSet() As String
	''' <summary>
	''' Same bounds as sLineStylesSet; InitLineStyles resizes it with every flag False, and the
	''' other loaders set each flag from InStr(definition, "[").
	''' </summary>
	Private fIsComplexLineStyle() As Boolean
	'sLineStylesSet(1..m_MaxLineStyles) initialized
	'12345678901234567890
	'*ACAD               ---------
	'          ----      ---------
	Private ColorPalette() As Integer
	''' <summary>
	''' Colour cache read by GetPalColorHdc while not printing; InitPalette fills it with the raw
	''' palette values, and PrepareColors refills it with GetPalColor results, which already include
	''' the background check.
	''' </summary>
	Private ColorPaletteHdc() As Integer
	''' <summary>
	''' Font name per font number, entries 1 to m_MaxFont; Nothing or a blank name means GetFontName
	''' falls back to the current FontName.
	''' </summary>
	Private m_Fonts() As String
	''' <summary>
	''' Character set per font number, parallel to m_Fonts; -1 means GetFontName falls back to the
	''' current FontCharset.
	''' </summary>
	Private m_FontsSet() As Integer
	''' <summary>
	''' Upper bound of the layer table; 0 means not built yet, and InitLayers or SetLayers sets it
	''' to 255 for 256 layers.
	''' </summary>
	Private m_MaxLayer As Short
	''' <summary>
	''' Layer names indexed 0 to m_MaxLayer; GetLayerName turns a blank name into the layer number.
	''' </summary>
	Private m_Layers() As String
	'-----------------------------------------------------------------------------------------------------------
	'Properties
	
	'Width of pen
	Private m_WidthPen As Short
	Private Const D_WidthPen As Short = 1
	
	'LineStyle
	Private m_LineStyle As Short
	Private Const D_LineStyle As Short = 0
	'PointStyle
	Private m_PointStyle As Short
	Private Const D_PointStyle As Short = 0
	'DividePointType
	Private m_DividePointType As Short
	Private Const D_DividePointType As Short = 1
	'TextWidthToHeightFactor
	' = 0 uniform scaling x and y
	' > 0 text height is not changed, only text width is changed
	Private m_TextWidthToHeightFactor As Single
	Private Const D_TextWidthToHeightFactor As Single = 0.0!
	
	'Zoom Factor
	Private m_ZoomFactor As Single
	Private Const D_ZoomFactor As Single = 10 ' Scale icons when CGRect < 10 cm
	
	'Def Text
	Private m_TextInitWidth As Single
	Private Const D_TextInitWidth As Single = 0.2!
	Private m_TextInitHeight As Single
	Private Const D_TextInitHeight As Single = 0.3!
	
	'Point Radius
	Private m_PointRadius As Single
	Private Const D_PointRadius As Single = 0.2!
	'Elevation3D
	Private m_Elevation3D As Single
	Private Const D_Elevation3D As Single = 0.0!
	'Height3D
	Private m_Height3D As Single
	Private Const D_Height3D As Single = 3.1!
	'SnapOn
	Private m_SnapOn As Boolean
	Private Const D_SnapOn As Boolean = False
	'SnapStepX
	Private m_SnapStepX As Single
	Private Const D_SnapStepX As Single = 0.0!
	'SnapStepY
	Private m_SnapStepY As Single
	Private Const D_SnapStepY As Single = 0.0!
	'GridOn
	Private m_GridOn As Boolean
	Private Const D_GridOn As Boolean = False
	'GridStepX
	Private m_GridStepX As Single
	Private Const D_GridStepX As Single = 0.0!
	'GridStepY
	Private m_GridStepY As Single
	Private Const D_GridStepY As Single = 0.0!
	'GridLinesOn
	Private m_GridLinesOn As Boolean
	Private Const D_GridLinesOn As Boolean = True
	
	'Hatch properties ----------------------------------------------------------
	'Distance between hatchlines
	Private m_HatchDistance As Single
	Private Const D_HatchDistance As Single = 0.25!
	'Hatch angle (in degree)
	Private m_HatchAngle As Single
	Private Const D_HatchAngle As Single = 0.0!
	'Inside or outside hatching
	Private m_HatchInside As Boolean
	Private Const D_HatchInside As Boolean = True
	'Border
	Private m_HatchBorder As Boolean
	Private Const D_HatchBorder As Boolean = False
	'Hatch pattern mask
	' ( (0,1),(1),(1,1) )
	Private m_HatchMask As String
	''' <summary>
	''' Nothing, so the hatch mask and its Def_HatchMask default start out unset.
	''' </summary>
	Private Const D_HatchMask As String = Nothing
	'SymmetricLikeOriginalOn
	Private m_MirrorStay As Boolean
	Private Const D_MirrorStay As Boolean = True
	'SelectStay
	Private m_SelectStay As Boolean
	Private Const D_SelectStay As Boolean = True
	'ScaleStay
	Private m_ScaleStay As Boolean
	Private Const D_ScaleStay As Boolean = False
	'ScaleEqual
	Private m_ScaleEqual As Boolean
	Private Const D_ScaleEqual As Boolean = True
	'RotateStay
	Private m_RotateStay As Boolean
	Private Const D_RotateStay As Boolean = False
	'SelectCursorSize
	Private m_SelectCursorSize As Short
	''' <summary>
	''' The SelectCursorSize setter only accepts 6 to 64 and maps anything else to 5, so this
	''' default of 5 still comes through when InitProperties assigns it.
	''' </summary>
	Private Const D_SelectCursorSize As Short = 5
	'CrossCircleSize
	Private m_CrossCircleSize As Short
	''' <summary>
	''' Lowest value the CrossCircleSize setter keeps; smaller or larger requests are replaced by 3.
	''' </summary>
	Private Const D_CrossCircleSize As Short = 3
	'ScreenXFactor
	Private m_ScreenXFactor As Single
	Private Const D_ScreenXFactor As Single = 1.0!
	'CircleSectors
	Private m_CircleSectors As Short
	''' <summary>
	''' Also the fallback the CircleSectors setter uses for values outside 12 to 1800.
	''' </summary>
	Private Const D_CircleSectors As Short = 72
	
	'Virtual document limits
	Private m_xMin As Single
	Private Const D_xMin As Single = -5.0!
	Private m_yMin As Single
	Private Const D_yMin As Single = -5.0!
	Private m_zMin As Single
	Private Const D_zMin As Single = 0.0!
	
	Private m_xMax As Single
	Private Const D_xMax As Single = 20.0!
	Private m_yMax As Single
	Private Const D_yMax As Single = 20.0!
	Private m_zMax As Single
	Private Const D_zMax As Single = 0.0!
	
	'Extent factors
	Private m_DownLeftFactor As Single
	Private Const D_DownLeftFactor As Single = 0.25
	Private m_UpRightFactor As Single
	Private Const D_UpRightFactor As Single = 0.25
	
	Private m_WallWidth As Single
	Private Const D_WallWidth As Single = 0.2!
	
	Private m_CopyInOutWidth As Single
	Private Const D_CopyInOutWidth As Single = 0.2!
	
	
	'Text properties -----------------------------------------------------------
	Private m_FontNumber As Short
	Private Const D_FontNumber As Short = 1
	Private m_TextScale As Single
	Private Const D_TextScale As Single = 1.0!
	Private m_LineStyleScale As Single
	Private Const D_LineStyleScale As Single = 1.0!
	
	''' <summary>
	''' Change flag read and cleared in one step by GetPropertyChange; ReadCyrazoProperties also
	''' clears it, and no setter in this class raises it.
	''' </summary>
	Private m_PropertyChange As Boolean
	
	'Cyrazo Exit property
	Private m_SaveOnExit As Boolean
	Private Const D_SaveOnExit As Boolean = False
	
	'Dimension properties
	'Dimension on/off
	'Dimension sizes ( lines and arrows)
	Private m_DimScale As Single
	Private Const D_DimScale As Single = 1.0!
	Private m_DimDist As Single
	Private Const D_DimDist As Single = 1.0!
	Private m_DimTextAbove As Boolean
	Private Const D_DimTextAbove As Boolean = False
	Private m_DimTextHorizontal As Boolean
	Private Const D_DimTextHorizontal As Boolean = False
	Private m_DimTextVerticalToLine As Boolean
	Private Const D_DimTextVerticalToLine As Boolean = False
	Private m_DimArrowSize As Single
	Private Const D_DimArrowSize As Single = 0.2!
	Private m_DimTickSize As Single
	Private Const D_DimTickSize As Single = 0.1!
	Private m_DimOutExtLines As Single
	Private Const D_DimOutExtLines As Single = 0.1!
	Private m_DimInExtLines As Single
	Private Const D_DimInExtLines As Single = 0.2!
	Private m_DimTextFont As Short
	Private Const D_DimTextFont As Short = 1
	Private m_DimTextScale As Single
	Private Const D_DimTextScale As Single = 1.0!
	Private m_DimDecimal As Short
	Private Const D_DimDecimal As Short = 2
	Private m_DimDefText As String
	Private Const D_DimDefText As String = Nothing
	Private m_DimFactor As Single
	Private Const D_DimFactor As Single = 1.0!
	Private m_DimArrowType As Short  ' 0 : arrow,  1 : tick, 2 : dot
	Private Const D_DimArrowType As Short = 0
	
	Private m_AngleDefText As String
	Private Const D_AngleDefText As String = Nothing
	Private m_AngleFactor As Single
	Private Const D_AngleFactor As Single = 1.0!
	
	'Printer Properties
	Private m_PrintUnit_MM As Single
	Private Const D_PrintUnit_MM As Single = 10
	Private m_PrintLandScapeOn As Boolean
	Private Const D_PrintLandScapeOn As Boolean = False
	Private m_PrintFactorX As Single
	Private Const D_PrintFactorX As Single = 1
	Private m_PrintFactorY As Single
	Private Const D_PrintFactorY As Single = 1
	
	Private m_PrintAllOn As Boolean
	Private Const D_PrintAllOn As Boolean = False
	Private m_PrintExtendsOn As Boolean
	Private Const D_PrintExtendsOn As Boolean = False
	
	'Print Properties
	'Page setup properties
	Private m_PrintPaperX_MM As Single
	Private Const D_PrintPaperX_MM As Single = 210
	Private m_PrintPaperY_MM As Single
	Private Const D_PrintPaperY_MM As Single = 297
	'Paper Margins (Xmin Ymin Xmax Ymax ->Same for all)
	Private m_PrintPaperMarginXY_MM As Single
	Private Const D_PrintPaperMarginXY_MM As Single = 5
	'Paper Color
	Private m_PrintPaperRGBColor As Integer
	''' <summary>
	''' An ordinary field rather than a Const because ColorTranslator.ToOle is a method call, not a
	''' constant expression; the same holds for D_RegionRGBColor and D_SelectCursorMousePointer.
	''' </summary>
	Private D_PrintPaperRGBColor As Integer = System.Drawing.ColorTranslator.ToOle(Color.White)
	
	Private m_PltUnit As Single
	Private Const D_PltUnit As Single = 0.025
'-----------------------------------------------------------------------------------------------------------

	
	'Redraw draws only visible area.
	' 1 : Redraw all document
	' 0 : Redraw only visible area
	Private m_AutoRedraw As Boolean
	Private Const D_AutoRedraw As Boolean = True
	
	'Select Enable property 1:select on   0: select disable
	Private m_SelectEnabled As Boolean
	Private Const D_SelectEnabled As Boolean = True
	
	'Print Dialog Box Enable 1: enable  0: dialog disable
	Private m_DialogEnabled As Boolean
	Private Const D_DialogEnabled As Boolean = True
	
	'Layer pen start from  0 - 255
	Private m_LayerPen As Short
	Private Const D_LayerPen As Short = 0
	
	'Language for menus and messages
	Private m_Language As Integer
	Private Const D_Language As Integer = 1 '0 English 1 Greek
	
	'Font properties
	Private m_FontBold As Boolean
	Private Const D_FontBold As Boolean = False
	Private m_FontItalic As Boolean
	Private Const D_FontItalic As Boolean = False
	Private m_FontStrikethrough As Boolean
	Private Const D_FontStrikethrough As Boolean = False
	Private m_FontUnderline As Boolean
	Private Const D_FontUnderline As Boolean = False
	
	Private m_FontName As String
	Private Const D_FontName As String = "Arial"
	Private m_FontCharset As Integer
	Private Const D_FontCharset As Integer = 161 'Greek=161 English=0  [SYMBOL_CHARSET] = 2
	Private m_FontSize As Integer
	Private Const D_FontSize As Integer = 8
	
	Private m_WinFontsEnabled As Boolean
	Private Const D_WinFontsEnabled As Boolean = True '0 AV_ReadVectorSymbols
	
	'Local properties
	Private Const D_MaxFonts As Short = 247
	Private Const D_MinFonts As Short = 8
	Private Const D_MaxLayers As Short = 255
	Public bDrawDocument As Boolean 'get document vector bitmaps
	
	'Max System and screen fonts
	Private m_MaxFont As Short
	
	'Document sizes
	Private m_ScaleWidth As Integer
	''' <summary>
	''' Together with m_ScaleWidth these are the limits CheckCrossCircleSize and
	''' CheckSelectCursorSize clamp against; both stay 0 until the ScaleWidth and ScaleHeight
	''' properties are set.
	''' </summary>
	Private m_ScaleHeight As Integer
	
	'Hatch
	Private m_FillType As CyrazoFill_t
	''' <summary>
	''' Default fill description, filled field by field in InitProperties and handed out by
	''' GetDefFillType; m_FillType holds the current one set through SetFillType.
	''' </summary>
	Private D_FillType As CyrazoFill_t
	
	'Shape
	Private m_ShapeZorderOn As Boolean
	Private Const D_ShapeZorderOn As Boolean = True
	
	Private m_SelectInsideShapeOn As Boolean
	Private Const D_SelectInsideShapeOn As Boolean = False
	
	Private m_SelectRegionOn As Boolean
	Private Const D_SelectRegionOn As Boolean = True
	
	'Region
	Private m_RegionDragDisable As Boolean
	Private Const D_RegionDragDisable As Boolean = False
	
	Private m_RegionMarkWidth As Integer
	Private Const D_RegionMarkWidth As Integer = 5
	
	Private m_RegionRGBColor As Integer
	Private D_RegionRGBColor As Integer = System.Drawing.ColorTranslator.ToOle(Color.Blue)
	
	Private m_RegionBoundingBoxOn As Boolean
	Private Const D_RegionBoundingBoxOn As Boolean = True
	
	Private m_AnimationOn As Boolean
	Private Const D_AnimationOn As Boolean = True
	Private m_AnimationInterVal As Integer
	Private Const D_AnimationInterVal As Integer = 10
	
	Private m_TilePictureFile As String
	Private Const D_TilePictureFile As String = Nothing
	Private m_BackgroundPictureFile As String
	Private Const D_BackgroundPictureFile As String = Nothing
	
	Private m_BackgroundPictureAlignment As Integer
	Private Const D_BackgroundPictureAlignment As Integer = 0
	
	Private m_PatternsOn As Boolean
	Private Const D_PatternsOn As Boolean = True
	
	'Color palette
	Private m_CheckBackColorOn As Boolean
	Private Const D_CheckBackColorOn As Boolean = True ' INVERT COLOR INCASE OF EQUAL WITH BACKGROUND COLOR
	
	'TEXT AND SYMBOL PROPERTIES
	'SCREEN TEXT SIZE PROPERTY FIXED IF SMALLER
	Private m_FixedSizeText As Integer
	Private Const D_FixedSizeText As Integer = 0
	Private m_MinTextSize As Integer
	Private Const D_MinTextSize As Integer = 0
	Private m_MinPointSize As Integer
	Private Const D_MinPointSize As Integer = 0
	Private m_FixedSizePoint As Integer
	Private Const D_FixedSizePoint As Integer = 0
	
	Private m_SelectCursorHideOn As Boolean
	Private Const D_SelectCursorHideOn As Boolean = False
	Private m_SelectCursorMousePointer As System.Windows.Forms.Cursor
	Private m_SelectCursorMousePointerNum As Integer
	Private D_SelectCursorMousePointer As System.Windows.Forms.Cursor = System.Windows.Forms.Cursors.Default ' 0 DEFAULT, 1 HOURGLASS
	''' <summary>
	''' No initializer, so the default pointer number is 0.
	''' </summary>
	Private D_SelectCursorMousePointerNum As Integer
	Private m_SelectCursorFile As String
	Private Const D_SelectCursorFile As String = Nothing
	
	'Undo properties
	Private m_UndoRedoOn As Boolean
	Private Const D_UndoRedoOn As Boolean = True
	
	'Select all objects under cursor
	Private m_SelectContinuousOn As Boolean
	Private Const D_SelectContinuousOn As Boolean = False
	
	Private m_ACADVersion As Short
	Private D_ACADVersion As Short = 3
	
	Private m_OriginTopLeft As Boolean
	Private Const D_OriginTopLeft As Boolean = False
	
	Private m_TransparentPicOn As Boolean
	Private Const D_TransparentPicOn As Boolean = False
	
	Private m_RoundEndCapOn As Boolean
	Private Const D_RoundEndCapOn As Boolean = True
	
	Private m_OnlyLinesACADExportOn As Boolean
	Private Const D_OnlyLinesACADExportOn As Boolean = False
	Private m_OnLoadAutoLimitsOn As Boolean
	Private Const D_OnLoadAutoLimitsOn As Boolean = True
	
	Private m_PrintAllBlackOn As Boolean
	Private Const D_PrintAllBlackOn As Boolean = False
	
	Private m_ACADPaperSpaceOn As Boolean
	Private Const D_ACADPaperSpaceOn As Boolean = False
	Private m_SelectTextDitherOn As Boolean
	Private Const D_SelectTextDitherOn As Boolean = True
	
	Private m_AutoOSnap As Integer
	Private Const D_AutoOSnap As Integer = 0
	
	Private m_AutoOSnapCircleRadiusInPixels As Short
	Private Const D_AutoOSnapCircleRadiusInPixels As Short = 6
	
	Private m_AutoOSnapApproachInPixels As Short
	Private Const D_AutoOSnapApproachInPixels As Short = 20
	
	Private m_PltVectorTextOn As Boolean
	Private Const D_PltVectorTextOn As Boolean = True
	
	Private m_MagnifyQualityScale As Single
	Private Const D_MagnifyQualityScale As Single = 1.0!
	
	Private m_MagnifyScale As Single
	Private Const D_MagnifyScale As Single = 1.5
	
	Private m_MagnifyLensSize As Short
	Private Const D_MagnifyLensSize As Short = 1
	
	Private m_ShowRealPixelWidth As Boolean
	Private Const D_ShowRealPixelWidth As Boolean = False
	
	Private m_PixelWidth_MM As Single
	Private Const D_PixelWidth_MM As Single = 0.0!
	
	''' <summary>
	''' Holds whatever the MouseDrawing setter receives; the setter derives m_MouseDrawingLen from
	''' its upper bound.
	''' </summary>
	Private m_MouseDrawing As Object
	Private m_MouseDrawingLen As Integer
	
	Private m_XMLencoding As String
	Private Const D_XMLencoding As String = "UTF-8"
	Private m_CrossHairOff As Boolean
	Private Const D_CrossHairOff As Boolean = False
	Private m_VectorTextExportOn As Boolean
	Private Const D_VectorTextExportOn As Boolean = False
	
	' if no font is found in def.tbl replace the returned index of the font by pMaxFont+pFastTextOn
	Private m_pFastTextOn As Short
	Private Const D_pFastTextOn As Short = 0
	
	' MODE = -1 => Font as is and with BOLD flag
	' MODE = 0 => System font
	' MODE = 1...N => vector font
	Private m_PltTextQuality As Short
	Private Const D_PltTextQuality As Short = 1
	'Text align
	'DXF loading MTEXT text breaks into words less than width = 21 base units
	Private m_TextAlignWidth As Single
	Private Const D_TextAlignWidth As Single = 21
	Private m_DimUnitFormat As Integer
	Private D_DimUnitFormat As Integer = 0
	Private m_DimFractionalTick As Integer
	Private Const D_DimFractionalTick As Integer = 32
	Private m_DimAngularUnitFormat As Integer
	Private D_DimAngularUnitFormat As Integer = 0
	
	Private m_MouseIsBlocked As Boolean
	Private Const D_MouseIsBlocked As Boolean = False
	
	Private m_DXFCurveArcOn As Boolean
	Private Const D_DXFCurveArcOn As Boolean = False
	
	''' <summary>
	''' Declared as Object although the property is Short, so the getter converts the stored value
	''' back under Option Strict Off.
	''' </summary>
	Private m_JPGCompressQuality As Object
	Private Const D_JPGCompressQuality As Short = 0
	
	Private m_ZoomMemoryOn As Boolean
	Private Const D_ZoomMemoryOn As Boolean = True
	
	'Get DXF INSERT ATTRIB TEXT
	Private m_DXFAttribAsTextOn As Boolean
	Private Const D_DXFAttribAsTextOn As Boolean = True
	
	'Get DXF INSERT ATTDEF TEXT
	Private m_DXFAttdefAsTextOn As Boolean
	Private Const D_DXFAttdefAsTextOn As Boolean = False
	
	Private m_ComplexLineTypesSupport As Boolean
	Private Const D_ComplexLineTypesSupport As Boolean = True
	
	Private m_ScaleSensitivity As Single
	Private Const D_ScaleSensitivity As Single = 1.0!
	
	Private m_FixedDocumentTextSizeOn As Boolean
	Private Const D_FixedDocumentTextSizeOn As Boolean = True
	
	Private m_VectorTextPresentationOn As Boolean
	Private Const D_VectorTextPresentationOn As Boolean = False
	
	Private m_BackBitmapDrawingOn As Boolean
	Private Const D_BackBitmapDrawingOn As Boolean = True
	Private m_TransparentSelectBoxOn As Boolean
	Private Const D_TransparentSelectBoxOn As Boolean = True
	
	Private m_TransparentSelectBoxRGB As Integer
	Private Const D_TransparentSelectBoxRGB As Integer = &HFFFF00
	
	Private m_TransparentSelectBoxOpacityPercentage As Single
	Private Const D_TransparentSelectBoxOpacityPercentage As Single = 25
	
	''' <summary>
	''' Seeded by InitProperties from D_TouchScreenOn, which asks IsTablet, rather than from a
	''' constant.
	''' </summary>
	Private m_TouchScreenOn As Boolean
	Private m_SilenceOn As Boolean
	Private Const D_SilenceOn As Boolean = False
	
	Private m_CyrazoControlShrinkInvisibleOn As Boolean
	Private Const D_CyrazoControlShrinkInvisibleOn As Boolean = True
	Private m_CurveArcOn As Boolean
	Private Const D_CurveArcOn As Boolean = False
	''' <summary>
	''' InitProperties sets this to 2; no property in this class checks or limits it.
	''' </summary>
	Public CurveArcType As Short ' 0: complex 1: control 2: control all multipage document
	Private m_FitOnResize As Boolean
	Private Const D_FitOnResize As Boolean = True
	'OPEN GL SUPPORT
	Private m_OpenGL As Boolean
	Private Const D_OpenGL As Boolean = False
	Private m_AntiAliasingOn As Boolean
	Private Const D_AntiAliasingOn As Boolean = False
	'ARC SEGMENTS SETTINGS
	Private m_ArcSegmentsLength As Single
	Private Const D_ArcSegmentsLength As Single = 0.0!
	Private m_MinCircleSectors As Short
	Private Const D_MinCircleSectors As Short = 6
	Private m_MaxCircleSectors As Short
	Private Const D_MaxCircleSectors As Short = 120
	
	'INTERNAL MEMORY BITMAP SCREEN
	Private m_BackBitmapSize As Integer
	Private Const D_BackBitmapSize As Integer = 6000
	
	Private m_TextExcessSpaceFactor As Single
	Private Const D_TextExcessSpaceFactor As Single = 0
	
	Private m_SVGImportConvertToShapeOn As Boolean
	Private Const D_SVGImportConvertToShapeOn As Boolean = False
	
	Private m_TextExcessBackgroundColor As Integer
	
	''' <summary>
	''' Stored as Long while the MovingMouseButton property is Integer, so values are narrowed on
	''' every read.
	''' </summary>
	Private m_MovingMouseButton As Long 'RIGHT OR MIDDLE (1 RIGHT, 2 MIDDLE BUTTON )
	''' <summary>
	''' Overwritten on every read of GridMaskPen, so a value stored through the setter is replaced
	''' by the next read.
	''' </summary>
	Private m_GridMaskPen As Integer
	Private m_CancelMulti As Boolean
	
	Private m_xmlDoc As System.Xml.XmlDocument
	'EXPERIMENTAL. SHOULD BE THE OPPOSITE
	Public b_XPolylineOn As Boolean
	
	''' <summary>
	''' Default for TouchScreenOn, chosen at InitProperties time from IsTablet rather than fixed at
	''' compile time.
	''' </summary>
	Private Function D_TouchScreenOn() As Boolean
		If IsTablet() Then
			D_TouchScreenOn = True
		Else
			D_TouchScreenOn = False
		End If
	End Function
	''' <summary>
	''' Negative values fall back to 32; 0 and any positive value are stored as given.
	''' </summary>
	Public Property DimFractionalTick() As Integer
		Get
			DimFractionalTick = m_DimFractionalTick
		End Get
		Set(ByVal Value As Integer)
			If Value >= 0 Then
				m_DimFractionalTick = Value
			Else
				m_DimFractionalTick = D_DimFractionalTick
			End If
		End Set
	End Property
	Public Property DimUnitFormat() As Integer
		Get
			DimUnitFormat = m_DimUnitFormat
		End Get
		Set(ByVal Value As Integer)
			m_DimUnitFormat = Value
		End Set
	End Property
	Public Property DXFCurveArcOn() As Boolean
		Get
			DXFCurveArcOn = m_DXFCurveArcOn
		End Get
		Set(ByVal Value As Boolean)
			m_DXFCurveArcOn = Value
		End Set
	End Property
	Public Property DXFAttdefAsTextOn() As Boolean
		Get
			DXFAttdefAsTextOn = m_DXFAttdefAsTextOn
		End Get
		Set(ByVal Value As Boolean)
			m_DXFAttdefAsTextOn = Value
		End Set
	End Property
	Public Property DXFAttribAsTextOn() As Boolean
		Get
			DXFAttribAsTextOn = m_DXFAttribAsTextOn
		End Get
		Set(ByVal Value As Boolean)
			m_DXFAttribAsTextOn = Value
		End Set
	End Property
	Public Property ZoomMemoryOn() As Boolean
		Get
			ZoomMemoryOn = m_ZoomMemoryOn
		End Get
		Set(ByVal Value As Boolean)
			m_ZoomMemoryOn = Value
		End Set
	End Property
	''' <summary>
	''' Values outside 0 to 100 are replaced by 0 before storing, so 150 becomes 0 and 100 is kept.
	''' </summary>
	Public Property JPGCompressQuality() As Short
		Get
			JPGCompressQuality = m_JPGCompressQuality
		End Get
		Set(ByVal Value As Short)
			If Value < 0 Or Value > 100 Then
				Value = 0
			End If
			m_JPGCompressQuality = Value
		End Set
	End Property
	Public Property MouseIsBlocked() As Boolean
		Get
			MouseIsBlocked = m_MouseIsBlocked
		End Get
		Set(ByVal Value As Boolean)
			m_MouseIsBlocked = Value
		End Set
	End Property
	Public Property DimAngularUnitFormat() As Integer
		Get
			DimAngularUnitFormat = m_DimAngularUnitFormat
		End Get
		Set(ByVal Value As Integer)
			m_DimAngularUnitFormat = Value
		End Set
	End Property
	
	Public Property ComplexLineTypesSupport() As Boolean
		Get
			ComplexLineTypesSupport = m_ComplexLineTypesSupport
		End Get
		Set(ByVal Value As Boolean)
			m_ComplexLineTypesSupport = Value
		End Set
		
	End Property
	
	Public Property XMLDoc() As System.Xml.XmlDocument
		Get
			On Error Resume Next
			
			XMLDoc = m_xmlDoc
		End Get
		Set(ByVal Value As System.Xml.XmlDocument)
			On Error Resume Next
			
			m_xmlDoc = Value
		End Set
	End Property
	Public Property MouseDrawingLen() As Integer
		Get
			MouseDrawingLen = m_MouseDrawingLen
		End Get
		Set(ByVal Value As Integer)
			m_MouseDrawingLen = Value
		End Set
	End Property
	''' <summary>
	''' Stores the value and sets MouseDrawingLen to its upper bound, so an array indexed 0 to 9
	''' gives 9; On Error Resume Next skips the UBound step for a value that is not an array,
	''' leaving the previous length in place.
	''' </summary>
	Public Property MouseDrawing() As Object
		Get
			MouseDrawing = m_MouseDrawing
			
			
		End Get
		Set(ByVal Value As Object)
			On Error Resume Next
			
			m_MouseDrawing = Value
			m_MouseDrawingLen = UBound(Value)
		End Set
	End Property
	Public Property CancelMulti() As Boolean
		Get
			CancelMulti = m_CancelMulti
		End Get
		Set(ByVal Value As Boolean)
			m_CancelMulti = Value
		End Set
	End Property
	Public Property SelectContinuousOn() As Boolean
		Get
			SelectContinuousOn = m_SelectContinuousOn
		End Get
		Set(ByVal Value As Boolean)
			m_SelectContinuousOn = Value
		End Set
	End Property
	''' <summary>
	''' Derived from BackColor on every read: 9 when the background equals white as an OLE colour,
	''' 15 for any other background.
	''' </summary>
	Public Property GridMaskPen() As Integer
		Get
			If BackColor = System.Drawing.ColorTranslator.ToOle(Color.White) Then
				m_GridMaskPen = 9
			Else
				m_GridMaskPen = 15
			End If
			GridMaskPen = m_GridMaskPen
		End Get
		Set(ByVal Value As Integer)
			m_GridMaskPen = Value
		End Set
	End Property
	Public Property CrossHairRGBColor() As Integer
		Get
			CrossHairRGBColor = m_CrossHairRGBColor
		End Get
		Set(ByVal Value As Integer)
			m_CrossHairRGBColor = Value
		End Set
	End Property
	
	Public Property GridRGBColor() As Integer
		Get
			GridRGBColor = m_GridRGBColor
		End Get
		Set(ByVal Value As Integer)
			m_GridRGBColor = Value
		End Set
	End Property
	Public Property BackColor() As Integer
		Get
			BackColor = m_Backcolor
		End Get
		Set(ByVal Value As Integer)
			m_Backcolor = Value
		End Set
	End Property
	Public Property UndoRedoOn() As Boolean
		Get
			UndoRedoOn = m_UndoRedoOn
		End Get
		Set(ByVal Value As Boolean)
			m_UndoRedoOn = Value
		End Set
	End Property
	
	''' <summary>
	''' Negative widths are stored as 0; the assignment only runs when the value differs from the
	''' current one.
	''' </summary>
	Public Property PixelWidth_MM() As Single
		Get
			PixelWidth_MM = m_PixelWidth_MM
		End Get
		Set(ByVal Value As Single)
			If Value <> m_PixelWidth_MM Then
				If Value < 0 Then
					Value = 0
				End If
				m_PixelWidth_MM = Value
			End If
		End Set
	End Property
	
	''' <summary>
	''' Only 0, 1 and 2 are kept; any other size becomes 1.
	''' </summary>
	Public Property MagnifyLensSize() As Short
		Get
			MagnifyLensSize = m_MagnifyLensSize
		End Get
		Set(ByVal Value As Short)
			If Value < 0 Or Value > 2 Then
				m_MagnifyLensSize = 1
			Else
				m_MagnifyLensSize = Value
			End If
		End Set
	End Property
	''' <summary>
	''' Zero or negative scales fall back to the 1.5 default.
	''' </summary>
	Public Property MagnifyScale() As Single
		Get
			MagnifyScale = m_MagnifyScale
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_MagnifyScale = D_MagnifyScale
			Else
				m_MagnifyScale = Value
			End If
		End Set
	End Property
	''' <summary>
	''' Zero or negative values fall back to 1.
	''' </summary>
	Public Property MagnifyQualityScale() As Single
		Get
			MagnifyQualityScale = m_MagnifyQualityScale
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_MagnifyQualityScale = 1
			Else
				m_MagnifyQualityScale = Value
			End If
		End Set
	End Property
	Public Property ShowRealPixelWidth() As Boolean
		Get
			ShowRealPixelWidth = m_ShowRealPixelWidth
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_ShowRealPixelWidth Then
				m_ShowRealPixelWidth = Value
			End If
		End Set
	End Property
	
	Public Property ACADPaperSpaceOn() As Boolean
		Get
			ACADPaperSpaceOn = m_ACADPaperSpaceOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_ACADPaperSpaceOn Then
				m_ACADPaperSpaceOn = Value
			End If
		End Set
	End Property
	Public Property PltVectorTextOn() As Boolean
		Get
			PltVectorTextOn = m_PltVectorTextOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_PltVectorTextOn Then
				m_PltVectorTextOn = Value
			End If
		End Set
	End Property
	Public Property SelectTextDitherOn() As Boolean
		Get
			SelectTextDitherOn = m_SelectTextDitherOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_SelectTextDitherOn Then
				m_SelectTextDitherOn = Value
			End If
		End Set
	End Property
	
	Public Property PrintAllBlackOn() As Boolean
		Get
			PrintAllBlackOn = m_PrintAllBlackOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_PrintAllBlackOn Then
				m_PrintAllBlackOn = Value
			End If
		End Set
	End Property
	Public Property OnLoadAutoLimitsOn() As Boolean
		Get
			OnLoadAutoLimitsOn = m_OnLoadAutoLimitsOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_OnLoadAutoLimitsOn Then
				m_OnLoadAutoLimitsOn = Value
			End If
		End Set
	End Property
	Public Property VectorTextExportOn() As Boolean
		Get
			VectorTextExportOn = m_VectorTextExportOn
		End Get
		Set(ByVal Value As Boolean)
			m_VectorTextExportOn = Value
		End Set
	End Property
	Public Property CrossHairOff() As Boolean
		Get
			CrossHairOff = m_CrossHairOff
		End Get
		Set(ByVal Value As Boolean)
			m_CrossHairOff = Value
		End Set
	End Property
	Public Property OnlyLinesACADExportOn() As Boolean
		Get
			OnlyLinesACADExportOn = m_OnlyLinesACADExportOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_OnlyLinesACADExportOn Then
				m_OnlyLinesACADExportOn = Value
			End If
		End Set
	End Property
	Public Property RoundEndCapOn() As Boolean
		Get
			RoundEndCapOn = m_RoundEndCapOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_RoundEndCapOn Then
				m_RoundEndCapOn = Value
			End If
		End Set
	End Property
	Public Property TransparentPicOn() As Boolean
		Get
			TransparentPicOn = m_TransparentPicOn
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_TransparentPicOn Then
				m_TransparentPicOn = Value
			End If
		End Set
	End Property
	''' <summary>
	''' ResetScreen runs only on an actual change, so assigning the current value again does not
	''' reset the screen.
	''' </summary>
	Public Property OriginTopLeft() As Boolean
		Get
			OriginTopLeft = m_OriginTopLeft
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_OriginTopLeft Then
				m_OriginTopLeft = Value
				oModSxd(avIndex).ResetScreen()
			End If
		End Set
	End Property
	
	
	
	Public Property XMLencoding() As String
		Get
			XMLencoding = m_XMLencoding
		End Get
		Set(ByVal Value As String)
			m_XMLencoding = Value
		End Set
	End Property
	Public Property SelectCursorFile() As String
		Get
			SelectCursorFile = m_SelectCursorFile
		End Get
		Set(ByVal Value As String)
			m_SelectCursorFile = Value
		End Set
	End Property
	Public Property SelectCursorMousePointer() As System.Windows.Forms.Cursor
		Get
			SelectCursorMousePointer = m_SelectCursorMousePointer
		End Get
		Set(ByVal Value As System.Windows.Forms.Cursor)
			m_SelectCursorMousePointer = Value
		End Set
	End Property
	Public Property SelectCursorMousePointerNum() As Integer
		Get
			SelectCursorMousePointerNum = m_SelectCursorMousePointerNum
		End Get
		Set(ByVal Value As Integer)
			m_SelectCursorMousePointerNum = Value
		End Set
	End Property
	Public Property SelectCursorHideOn() As Boolean
		Get
			SelectCursorHideOn = m_SelectCursorHideOn
		End Get
		Set(ByVal Value As Boolean)
			m_SelectCursorHideOn = Value
		End Set
	End Property
	Public Property FixedSizeText() As Integer
		Get
			FixedSizeText = m_FixedSizeText
		End Get
		Set(ByVal Value As Integer)
			m_FixedSizeText = Value
		End Set
	End Property
	Public Property MinTextSize() As Integer
		Get
			MinTextSize = m_MinTextSize
		End Get
		Set(ByVal Value As Integer)
			m_MinTextSize = Value
		End Set
	End Property
	Public Property MinPointSize() As Integer
		Get
			MinPointSize = m_MinPointSize
		End Get
		Set(ByVal Value As Integer)
			m_MinPointSize = Value
		End Set
	End Property
	Public Property FixedSizePoint() As Integer
		Get
			FixedSizePoint = m_FixedSizePoint
		End Get
		Set(ByVal Value As Integer)
			m_FixedSizePoint = Value
		End Set
	End Property
	Public Property CheckBackColorOn() As Boolean
		Get
			CheckBackColorOn = m_CheckBackColorOn
		End Get
		Set(ByVal Value As Boolean)
			m_CheckBackColorOn = Value
		End Set
	End Property
	Public Property PatternsOn() As Boolean
		Get
			PatternsOn = m_PatternsOn
		End Get
		Set(ByVal Value As Boolean)
			m_PatternsOn = Value
		End Set
	End Property
	Public Property AnimationInterVal() As Integer
		Get
			AnimationInterVal = m_AnimationInterVal
		End Get
		Set(ByVal Value As Integer)
			m_AnimationInterVal = Value
		End Set
	End Property
	Public Property TilePictureFile() As String
		Get
			TilePictureFile = m_TilePictureFile
		End Get
		Set(ByVal Value As String)
			m_TilePictureFile = Value
		End Set
	End Property
	
	Public Property AnimationOn() As Boolean
		Get
			AnimationOn = m_AnimationOn
		End Get
		Set(ByVal Value As Boolean)
			m_AnimationOn = Value
		End Set
	End Property
	
	Public Property BackgroundPictureFile() As String
		Get
			BackgroundPictureFile = m_BackgroundPictureFile
		End Get
		Set(ByVal Value As String)
			m_BackgroundPictureFile = Value
		End Set
	End Property
	
	Public Property BackgroundPictureAlignment() As Integer
		Get
			BackgroundPictureAlignment = m_BackgroundPictureAlignment
		End Get
		Set(ByVal Value As Integer)
			m_BackgroundPictureAlignment = Value
		End Set
	End Property
	''' <summary>
	''' Reading it while m_Index is 0 copies o_index into m_Index first, so after the first read the
	''' object keeps that index even if o_index changes later.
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
	Public Property RegionBoundingBoxOn() As Boolean
		Get
			RegionBoundingBoxOn = m_RegionBoundingBoxOn
		End Get
		Set(ByVal Value As Boolean)
			m_RegionBoundingBoxOn = Value
		End Set
	End Property
	
	Public Property RegionRGBColor() As Integer
		Get
			RegionRGBColor = m_RegionRGBColor
		End Get
		Set(ByVal Value As Integer)
			m_RegionRGBColor = Value
		End Set
	End Property
	
	Public Property RegionMarkWidth() As Integer
		Get
			RegionMarkWidth = m_RegionMarkWidth
		End Get
		Set(ByVal Value As Integer)
			m_RegionMarkWidth = Value
		End Set
	End Property
	Public Property SelectInsideShapeOn() As Boolean
		Get
			SelectInsideShapeOn = m_SelectInsideShapeOn
		End Get
		Set(ByVal Value As Boolean)
			m_SelectInsideShapeOn = Value
		End Set
	End Property
	
	Public Property RegionDragDisable() As Boolean
		Get
			RegionDragDisable = m_RegionDragDisable
		End Get
		Set(ByVal Value As Boolean)
			m_RegionDragDisable = Value
		End Set
	End Property
	
	Public Property SelectRegionOn() As Boolean
		Get
			SelectRegionOn = m_SelectRegionOn
		End Get
		Set(ByVal Value As Boolean)
			m_SelectRegionOn = Value
		End Set
	End Property
	
	Public Property ShapeZorderOn() As Boolean
		Get
			ShapeZorderOn = m_ShapeZorderOn
		End Get
		Set(ByVal Value As Boolean)
			m_ShapeZorderOn = Value
		End Set
	End Property
	Public Property ScaleWidth() As Integer
		Get
			ScaleWidth = m_ScaleWidth
		End Get
		Set(ByVal Value As Integer)
			m_ScaleWidth = Value
		End Set
	End Property
	Public Property ScaleHeight() As Integer
		Get
			ScaleHeight = m_ScaleHeight
		End Get
		Set(ByVal Value As Integer)
			m_ScaleHeight = Value
		End Set
	End Property
	Public Property WinFontsEnabled() As Boolean
		Get
			WinFontsEnabled = m_WinFontsEnabled
		End Get
		Set(ByVal Value As Boolean)
			m_WinFontsEnabled = Value
		End Set
	End Property
	Public Property FontSize() As Integer
		Get
			FontSize = m_FontSize
		End Get
		Set(ByVal Value As Integer)
			m_FontSize = Value
		End Set
	End Property
	
	Public Property AutoOSnapApproachInPixels() As Short
		Get
			AutoOSnapApproachInPixels = m_AutoOSnapApproachInPixels
		End Get
		Set(ByVal Value As Short)
			m_AutoOSnapApproachInPixels = Value
		End Set
	End Property
	Public Property AutoOSnapCircleRadiusInPixels() As Short
		Get
			AutoOSnapCircleRadiusInPixels = m_AutoOSnapCircleRadiusInPixels
		End Get
		Set(ByVal Value As Short)
			m_AutoOSnapCircleRadiusInPixels = Value
		End Set
	End Property
	Public Property AutoOSnap() As Integer
		Get
			AutoOSnap = m_AutoOSnap
		End Get
		Set(ByVal Value As Integer)
			m_AutoOSnap = Value
		End Set
	End Property
	
	Public Property FontCharset() As Integer
		Get
			FontCharset = m_FontCharset
		End Get
		Set(ByVal Value As Integer)
			m_FontCharset = Value
		End Set
	End Property
	
	
	Public Property FontName() As String
		Get
			FontName = m_FontName
		End Get
		Set(ByVal Value As String)
			m_FontName = Value
		End Set
	End Property
	
	Public Property FontUnderline() As Boolean
		Get
			FontUnderline = m_FontUnderline
		End Get
		Set(ByVal Value As Boolean)
			m_FontUnderline = Value
		End Set
	End Property
	Public Property FontStrikethrough() As Boolean
		Get
			FontStrikethrough = m_FontStrikethrough
		End Get
		Set(ByVal Value As Boolean)
			m_FontStrikethrough = Value
		End Set
	End Property
	Public Property FontItalic() As Boolean
		Get
			FontItalic = m_FontItalic
		End Get
		Set(ByVal Value As Boolean)
			m_FontItalic = Value
		End Set
	End Property
	Public Property FontBold() As Boolean
		Get
			FontBold = m_FontBold
		End Get
		Set(ByVal Value As Boolean)
			m_FontBold = Value
		End Set
	End Property
	''' <summary>
	''' ResetMessage runs on every assignment, even when the language number is unchanged.
	''' </summary>
	Public Property Language() As Integer
		Get
			Language = m_Language
		End Get
		Set(ByVal Value As Integer)
			m_Language = Value
			ResetMessage(avIndex)
		End Set
	End Property
	
	Public Property PrintPaperRGBColor() As Integer
		Get
			PrintPaperRGBColor = m_PrintPaperRGBColor
		End Get
		Set(ByVal Value As Integer)
			m_PrintPaperRGBColor = Value
		End Set
	End Property
	
	
	''' <summary>
	''' Layers outside 0 to 255 are replaced by layer 0, then fStyleChanged is raised.
	''' </summary>
	Public Property LayerPen() As Short
		Get
			LayerPen = m_LayerPen
		End Get
		Set(ByVal Value As Short)
			If Value > D_MaxLayers Or Value < 0 Then
				Value = 0
			End If
			m_LayerPen = Value
			fStyleChanged = True
		End Set
	End Property
	
	Public Property DialogEnabled() As Boolean
		Get
			DialogEnabled = m_DialogEnabled
		End Get
		Set(ByVal Value As Boolean)
			m_DialogEnabled = Value
		End Set
	End Property
	
	Public Property SelectEnabled() As Boolean
		Get
			SelectEnabled = m_SelectEnabled
		End Get
		Set(ByVal Value As Boolean)
			m_SelectEnabled = Value
		End Set
	End Property
	
	''' <summary>
	''' Switching it on refreshes the controls through oAvControls, but only when that object exists
	''' and the zoom bitmap is not already drawing controls; switching it off only stores the flag.
	''' </summary>
	Public Property AutoRedraw() As Boolean
		Get
			AutoRedraw = m_AutoRedraw
		End Get
		Set(ByVal Value As Boolean)
			m_AutoRedraw = Value
			If (Value) Then
				If oAvControls(avIndex) Is Nothing = False Then
					If oBmpScreen(avIndex).oZoomBitmap.fDrawControls = False Then
						oAvControls(avIndex).RefreshControls(0)
					End If
				End If
			End If
		End Set
	End Property
	
	''' <summary>
	''' Zero or negative units fall back to 0.025.
	''' </summary>
	Public Property PltUnit() As Single
		Get
			PltUnit = m_PltUnit
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PltUnit = D_PltUnit
				
			Else
				m_PltUnit = Value
			End If
		End Set
	End Property
	''' <summary>
	''' Negative margins become 5 mm; a margin of 0 is kept.
	''' </summary>
	Public Property PrintPaperMarginXY_MM() As Single
		Get
			PrintPaperMarginXY_MM = m_PrintPaperMarginXY_MM
		End Get
		Set(ByVal Value As Single)
			If Value < 0 Then
				m_PrintPaperMarginXY_MM = 5.0#
			Else
				m_PrintPaperMarginXY_MM = Value
			End If
		End Set
	End Property
	''' <summary>
	''' Zero or negative widths fall back to the 210 mm default; PrintPaperY_MM does the same with
	''' 297 mm.
	''' </summary>
	Public Property PrintPaperX_MM() As Single
		Get
			PrintPaperX_MM = m_PrintPaperX_MM
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PrintPaperX_MM = D_PrintPaperX_MM
			Else
				m_PrintPaperX_MM = Value
			End If
		End Set
	End Property
	
	Public Property PrintPaperY_MM() As Single
		Get
			PrintPaperY_MM = m_PrintPaperY_MM
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PrintPaperY_MM = D_PrintPaperY_MM
			Else
				m_PrintPaperY_MM = Value
			End If
		End Set
	End Property
	Public Property PrintAllOn() As Boolean
		Get
			PrintAllOn = m_PrintAllOn
		End Get
		Set(ByVal Value As Boolean)
			m_PrintAllOn = Value
		End Set
	End Property
	Public Property PrintExtendsOn() As Boolean
		Get
			PrintExtendsOn = m_PrintExtendsOn
		End Get
		Set(ByVal Value As Boolean)
			m_PrintExtendsOn = Value
		End Set
	End Property
	
	''' <summary>
	''' Zero or negative factors become 1, the same rule as PrintFactorX.
	''' </summary>
	Public Property PrintFactorY() As Single
		Get
			PrintFactorY = m_PrintFactorY
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PrintFactorY = 1
			Else
				m_PrintFactorY = Value
			End If
		End Set
	End Property
	
	Public Property PrintFactorX() As Single
		Get
			PrintFactorX = m_PrintFactorX
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PrintFactorX = 1
			Else
				m_PrintFactorX = Value
			End If
		End Set
	End Property
	Public Property PrintLandScapeOn() As Boolean
		Get
			PrintLandScapeOn = m_PrintLandScapeOn
		End Get
		Set(ByVal Value As Boolean)
			m_PrintLandScapeOn = Value
		End Set
	End Property
	''' <summary>
	''' Zero or negative units fall back to the 10 mm default.
	''' </summary>
	Public Property PrintUnit_MM() As Single
		Get
			PrintUnit_MM = m_PrintUnit_MM
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PrintUnit_MM = D_PrintUnit_MM
			Else
				m_PrintUnit_MM = Value
			End If
		End Set
	End Property
	
	''' <summary>
	''' Only the arrow types 0, 1 and 2 are kept; anything else becomes 0.
	''' </summary>
	Public Property DimArrowType() As Short
		Get
			DimArrowType = m_DimArrowType
		End Get
		Set(ByVal Value As Short)
			If Value < 0 Or Value > 2 Then
				m_DimArrowType = 0
			Else
				m_DimArrowType = Value
			End If
		End Set
	End Property
	
	Public Property AngleFactor() As Single
		Get
			AngleFactor = m_AngleFactor
		End Get
		Set(ByVal Value As Single)
			m_AngleFactor = Value
		End Set
	End Property
	
	Public Property AngleDefText() As String
		Get
			AngleDefText = m_AngleDefText
		End Get
		Set(ByVal Value As String)
			m_AngleDefText = Value
		End Set
	End Property
	
	
	Public Property DimFactor() As Single
		Get
			DimFactor = m_DimFactor
		End Get
		Set(ByVal Value As Single)
			m_DimFactor = Value
		End Set
	End Property
	Public Property DimDefText() As String
		Get
			DimDefText = m_DimDefText
		End Get
		Set(ByVal Value As String)
			m_DimDefText = Value
		End Set
	End Property
	
	Public Property DimDecimal() As Short
		Get
			DimDecimal = m_DimDecimal
		End Get
		Set(ByVal Value As Short)
			m_DimDecimal = Value
		End Set
	End Property
	Public Property DimTextScale() As Single
		Get
			DimTextScale = m_DimTextScale
		End Get
		Set(ByVal Value As Single)
			m_DimTextScale = Value
		End Set
	End Property
	
	Public Property DimTextFont() As Short
		Get
			DimTextFont = m_DimTextFont
		End Get
		Set(ByVal Value As Short)
			m_DimTextFont = Value
		End Set
	End Property
	
	
	Public Property DimInExtLines() As Single
		Get
			DimInExtLines = m_DimInExtLines
		End Get
		Set(ByVal Value As Single)
			m_DimInExtLines = Value
		End Set
	End Property
	
	Public Property DimOutExtLines() As Single
		Get
			DimOutExtLines = m_DimOutExtLines
		End Get
		Set(ByVal Value As Single)
			m_DimOutExtLines = Value
		End Set
	End Property
	Public Property DimTickSize() As Single
		Get
			DimTickSize = m_DimTickSize
		End Get
		Set(ByVal Value As Single)
			m_DimTickSize = Value
		End Set
	End Property
	
	Public Property DimArrowSize() As Single
		Get
			DimArrowSize = m_DimArrowSize
		End Get
		Set(ByVal Value As Single)
			m_DimArrowSize = Value
		End Set
	End Property
	Public Property DimTextVerticalToLine() As Boolean
		Get
			DimTextVerticalToLine = m_DimTextVerticalToLine
		End Get
		Set(ByVal Value As Boolean)
			m_DimTextVerticalToLine = Value
		End Set
	End Property
	
	Public Property DimTextHorizontal() As Boolean
		Get
			DimTextHorizontal = m_DimTextHorizontal
		End Get
		Set(ByVal Value As Boolean)
			m_DimTextHorizontal = Value
		End Set
	End Property
	
	Public Property DimTextAbove() As Boolean
		Get
			DimTextAbove = m_DimTextAbove
		End Get
		Set(ByVal Value As Boolean)
			m_DimTextAbove = Value
		End Set
	End Property
	Public Property DimDist() As Single
		Get
			DimDist = m_DimDist
		End Get
		Set(ByVal Value As Single)
			m_DimDist = Value
		End Set
	End Property
	
	Public Property DimScale() As Single
		Get
			DimScale = m_DimScale
		End Get
		Set(ByVal Value As Single)
			m_DimScale = Value
		End Set
	End Property
	Public Property SaveOnExit() As Boolean
		Get
			SaveOnExit = m_SaveOnExit
		End Get
		Set(ByVal Value As Boolean)
			m_SaveOnExit = Value
		End Set
	End Property
	
	''' <summary>
	''' Backing property for the flag that GetPropertyChange reads and clears.
	''' </summary>
	Public Property PropertyChange() As Boolean
		Get
			PropertyChange = m_PropertyChange
		End Get
		Set(ByVal Value As Boolean)
			m_PropertyChange = Value
		End Set
	End Property
	'LineStyle and Pen Properties
	
	'LineStyleScale
	Public Property LineStyleScale() As Single
		Get
			LineStyleScale = m_LineStyleScale
		End Get
		Set(ByVal Value As Single)
			' Only exactly 0 is replaced by 1; negative scales are stored unchanged.
			If Value = 0 Then
				m_LineStyleScale = 1
			Else
				m_LineStyleScale = Value
			End If
		End Set
	End Property
	
	Public Property TextScale() As Single
		Get
			TextScale = m_TextScale
		End Get
		Set(ByVal Value As Single)
			' Same rule as LineStyleScale, 0 becomes 1, followed by raising fStyleChanged.
			If Value = 0 Then
				m_TextScale = 1
			Else
				m_TextScale = Value
			End If
			fStyleChanged = True
		End Set
	End Property
	
	Public Property FontNumber() As Short
		Get
			FontNumber = m_FontNumber
		End Get
		Set(ByVal Value As Short)
			' Font numbers outside 0 to 255 become 1; the bound is D_MaxLayers, not the font
			' count.
			If Value > D_MaxLayers Or Value < 0 Then
				Value = 1
			End If
			m_FontNumber = Value
			fStyleChanged = True
		End Set
	End Property
	
	Public Property CopyInOutWidth() As Single
		Get
			CopyInOutWidth = m_CopyInOutWidth
		End Get
		Set(ByVal Value As Single)
			' Only exactly 0 is replaced by 0.2; WallWidth follows the same rule.
			If Value = 0 Then
				m_CopyInOutWidth = 0.2
			Else
				m_CopyInOutWidth = Value
			End If
		End Set
	End Property
	Public Property WallWidth() As Single
		Get
			WallWidth = m_WallWidth
		End Get
		Set(ByVal Value As Single)
			If Value = 0 Then
				m_WallWidth = 0.2
			Else
				m_WallWidth = Value
			End If
		End Set
	End Property
	Public Property DownLeftFactor() As Single
		Get
			DownLeftFactor = m_DownLeftFactor
		End Get
		Set(ByVal Value As Single)
			m_DownLeftFactor = Value
		End Set
	End Property
	
	Public Property UpRightFactor() As Single
		Get
			UpRightFactor = m_UpRightFactor
		End Get
		Set(ByVal Value As Single)
			m_UpRightFactor = Value
		End Set
	End Property
	
	'Unit limits
	Public Property xMin() As Single
		Get
			xMin = m_xMin
		End Get
		Set(ByVal Value As Single)
			m_xMin = Value
		End Set
	End Property
	Public Property yMin() As Single
		Get
			yMin = m_yMin
		End Get
		Set(ByVal Value As Single)
			m_yMin = Value
		End Set
	End Property
	Public Property zMin() As Single
		Get
			zMin = m_zMin
		End Get
		Set(ByVal Value As Single)
			m_zMin = Value
		End Set
	End Property
	
	Public Property xMax() As Single
		Get
			xMax = m_xMax
		End Get
		Set(ByVal Value As Single)
			m_xMax = Value
		End Set
	End Property
	Public Property yMax() As Single
		Get
			yMax = m_yMax
		End Get
		Set(ByVal Value As Single)
			m_yMax = Value
		End Set
	End Property
	Public Property zMax() As Single
		Get
			zMax = m_zMax
		End Get
		Set(ByVal Value As Single)
			m_zMax = Value
		End Set
	End Property
	Public Property CircleSectors() As Short
		Get
			' Reading the sector count also runs CheckCrossCircleSize, so after
			' ReadCyrazoProperties has set fStart a read can shrink the crosshair circle as a side
			' effect.
			CheckCrossCircleSize()
			CircleSectors = m_CircleSectors
		End Get
		Set(ByVal Value As Short)
			Dim iSectors As Short
			iSectors = Value
			' Counts outside 12 to 1800 become 72, so 6 and 2000 both give 72.
			If iSectors < 12 Or iSectors > 1800 Then
				iSectors = 72
			End If
			m_CircleSectors = iSectors
		End Set
	End Property
	
	Public Property CrossCircleSize() As Short
		Get
			CrossCircleSize = m_CrossCircleSize
		End Get
		Set(ByVal Value As Short)
			Dim iSize As Integer
			iSize = Value
			' Sizes outside 3 to 32 become 3, with the upper bound taken from D_DimFractionalTick;
			' CheckCrossCircleSize then limits the result to half the smaller screen side once
			' fStart is True.
			If iSize < 3 Or iSize > D_DimFractionalTick Then
				iSize = 3
			End If
			m_CrossCircleSize = iSize
			CheckCrossCircleSize()
		End Set
	End Property
	Public Property SelectCursorSize() As Short
		Get
			CheckSelectCursorSize()
			SelectCursorSize = m_SelectCursorSize
		End Get
		Set(ByVal Value As Short)
			Dim iSize As Integer
			iSize = Value
			' Sizes outside 6 to 64 become 5; CheckSelectCursorSize then limits the result against
			' the screen once fStart is True.
			If iSize < 6 Or iSize > 64 Then
				iSize = 5
			End If
			m_SelectCursorSize = iSize
			CheckSelectCursorSize()
			' The crosshair circle follows the cursor at half its size: 10 gives 5, 7 gives 3.5
			' which the Short assignment rounds to 4, and the default 5 gives 2.5 rounded to 2,
			' which the CrossCircleSize setter then raises to 3.
			CrossCircleSize = m_SelectCursorSize / 2
		End Set
	End Property
	
	
	Public Property RotateStay() As Boolean
		Get
			RotateStay = m_RotateStay
		End Get
		Set(ByVal Value As Boolean)
			m_RotateStay = Value
		End Set
	End Property
	Public Property ScaleStay() As Boolean
		Get
			ScaleStay = m_ScaleStay
		End Get
		Set(ByVal Value As Boolean)
			m_ScaleStay = Value
		End Set
	End Property
	Public Property ScaleEqual() As Boolean
		Get
			ScaleEqual = m_ScaleEqual
		End Get
		Set(ByVal Value As Boolean)
			m_ScaleEqual = Value
		End Set
	End Property
	Public Property MirrorStay() As Boolean
		Get
			MirrorStay = m_MirrorStay
		End Get
		Set(ByVal Value As Boolean)
			m_MirrorStay = Value
		End Set
	End Property
	
	Public Property SelectStay() As Boolean
		Get
			SelectStay = m_SelectStay
		End Get
		Set(ByVal Value As Boolean)
			m_SelectStay = Value
		End Set
	End Property
	Public Property HatchMask() As String
		Get
			HatchMask = m_HatchMask
		End Get
		Set(ByVal Value As String)
			m_HatchMask = Value
		End Set
	End Property
	
	
	Public Property HatchBorder() As Boolean
		Get
			HatchBorder = m_HatchBorder
		End Get
		Set(ByVal Value As Boolean)
			m_HatchBorder = Value
		End Set
	End Property
	Public Property HatchInside() As Boolean
		Get
			HatchInside = m_HatchInside
		End Get
		Set(ByVal Value As Boolean)
			m_HatchInside = Value
		End Set
	End Property
	Public Property HatchAngle() As Single
		Get
			HatchAngle = m_HatchAngle
		End Get
		Set(ByVal Value As Single)
			m_HatchAngle = Value
		End Set
	End Property
	
	Public Property ScreenXFactor() As Single
		Get
			ScreenXFactor = m_ScreenXFactor
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_ScreenXFactor = 1
			Else
				m_ScreenXFactor = Value
			End If
		End Set
	End Property
	
	Public Property HatchDistance() As Single
		Get
			HatchDistance = m_HatchDistance
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_HatchDistance = D_HatchDistance
			Else
				m_HatchDistance = Value
			End If
		End Set
	End Property
	''' <summary>
	''' A real change erases the cached zoom files first; turning the grid on with a zero step fills
	''' in a step of 1 through the GridStepX and GridStepY setters, which can erase the zoom files
	''' again.
	''' </summary>
	Public Property GridOn() As Boolean
		Get
			GridOn = m_GridOn
		End Get
		Set(ByVal Value As Boolean)
			If m_GridOn <> Value Then
				If oModSxd(avIndex) Is Nothing = False Then
					oModSxd(avIndex).EraseAllZoomFiles()
				End If
			End If
			
			m_GridOn = Value
			If (Value) Then
				If (GridStepX = 0) Then
					GridStepX = 1
				End If
				If (GridStepY = 0) Then
					GridStepY = 1
				End If
			End If
		End Set
	End Property
	
	''' <summary>
	''' Erases the cached zoom files only when the value actually changes.
	''' </summary>
	Public Property GridLinesOn() As Boolean
		Get
			GridLinesOn = m_GridLinesOn
		End Get
		Set(ByVal Value As Boolean)
			If m_GridLinesOn <> Value Then
				If oModSxd(avIndex) Is Nothing = False Then
					oModSxd(avIndex).EraseAllZoomFiles()
				End If
			End If
			m_GridLinesOn = Value
		End Set
	End Property
	
	''' <summary>
	''' A different step makes existing zoom files stale, so they are erased before the new step is
	''' stored; GridStepY below does the same.
	''' </summary>
	Public Property GridStepX() As Single
		Get
			GridStepX = m_GridStepX
		End Get
		Set(ByVal Value As Single)
			
			If m_GridStepX <> Value Then
				If oModSxd(avIndex) Is Nothing = False Then
					oModSxd(avIndex).EraseAllZoomFiles()
				End If
			End If
			m_GridStepX = Value
			
		End Set
	End Property
	Public Property GridStepY() As Single
		Get
			GridStepY = m_GridStepY
		End Get
		Set(ByVal Value As Single)
			
			If m_GridStepY <> Value Then
				If oModSxd(avIndex) Is Nothing = False Then
					oModSxd(avIndex).EraseAllZoomFiles()
				End If
			End If
			m_GridStepY = Value
			
		End Set
	End Property
	''' <summary>
	''' Unlike GridOn, this erases nothing; turning snapping on with a zero step fills in a step of
	''' 1 on that axis.
	''' </summary>
	Public Property SnapOn() As Boolean
		Get
			SnapOn = m_SnapOn
		End Get
		Set(ByVal Value As Boolean)
			m_SnapOn = Value
			If (Value) Then
				If (SnapStepX = 0) Then
					SnapStepX = 1
				End If
				If (SnapStepY = 0) Then
					SnapStepY = 1
				End If
			End If
		End Set
	End Property
	
	Public Property SnapStepX() As Single
		Get
			SnapStepX = m_SnapStepX
		End Get
		Set(ByVal Value As Single)
			m_SnapStepX = Value
		End Set
	End Property
	Public Property SnapStepY() As Single
		Get
			SnapStepY = m_SnapStepY
		End Get
		Set(ByVal Value As Single)
			m_SnapStepY = Value
		End Set
	End Property
	
	Public Property Height3D() As Single
		Get
			Height3D = m_Height3D
		End Get
		Set(ByVal Value As Single)
			m_Height3D = Value
			fStyleChanged = True
		End Set
	End Property
	''' <summary>
	''' Negative factors fall back to 10; 0 is kept.
	''' </summary>
	Public Property ZoomFactor() As Single
		Get
			ZoomFactor = m_ZoomFactor
		End Get
		Set(ByVal Value As Single)
			If Value < 0 Then
				m_ZoomFactor = D_ZoomFactor
			Else
				m_ZoomFactor = Value
			End If
		End Set
	End Property
	
	''' <summary>
	''' Negative widths fall back to 21; 0 is kept.
	''' </summary>
	Public Property TextAlignWidth() As Single
		Get
			TextAlignWidth = m_TextAlignWidth
		End Get
		Set(ByVal Value As Single)
			If Value < 0 Then
				m_TextAlignWidth = D_TextAlignWidth
			Else
				m_TextAlignWidth = Value
			End If
		End Set
	End Property
	
	Public Property ScaleSensitivity() As Single
		Get
			ScaleSensitivity = m_ScaleSensitivity
		End Get
		Set(ByVal Value As Single)
		
		
			' Whenever Fnzero returns 1 for the value, the sensitivity is set to 1 instead.
			If Fnzero(Value) = 1 Then
				m_ScaleSensitivity = 1
			Else
				m_ScaleSensitivity = Value
			End If
		End Set
	End Property
	
	''' <summary>
	''' Every assignment, changed or not, has oDim delete all vector text files and all document
	''' files so they are rebuilt under the new setting.
	''' </summary>
	Public Property VectorTextPresentationOn() As Boolean
		Get
			VectorTextPresentationOn = m_VectorTextPresentationOn
		End Get
		Set(ByVal Value As Boolean)
			
			m_VectorTextPresentationOn = Value
			oDim(avIndex).KillAllVectorTextFiles()
			oDim(avIndex).KillAllDocumentFiles()
		End Set
	End Property
	Public Property TransparentSelectBoxOn() As Boolean
		Get
			
			TransparentSelectBoxOn = m_TransparentSelectBoxOn
			' On a touch screen the getter always reports False, whatever value was stored.
			If TouchScreenOn Then
				TransparentSelectBoxOn = False
			End If
		End Get
		Set(ByVal Value As Boolean)
			
			m_TransparentSelectBoxOn = Value
		End Set
	End Property
	
	Public Property CyrazoControlShrinkInvisibleOn() As Boolean
		Get
			CyrazoControlShrinkInvisibleOn = m_CyrazoControlShrinkInvisibleOn
		End Get
		Set(ByVal Value As Boolean)
			m_CyrazoControlShrinkInvisibleOn = Value
		End Set
	End Property
	Public Property MinCircleSectors() As Short
		Get
			MinCircleSectors = m_MinCircleSectors
		End Get
		Set(ByVal Value As Short)
			m_MinCircleSectors = Value
		End Set
	End Property
	Public Property MaxCircleSectors() As Short
		Get
			MaxCircleSectors = m_MaxCircleSectors
		End Get
		Set(ByVal Value As Short)
			m_MaxCircleSectors = Value
		End Set
	End Property
	
	Public Property ArcSegmentsLength() As Single
		Get
			ArcSegmentsLength = m_ArcSegmentsLength
		End Get
		Set(ByVal Value As Single)
			m_ArcSegmentsLength = Value
		End Set
	End Property
	
	Public Property TextExcessBackgroundColor() As Integer
		Get
			TextExcessBackgroundColor = m_TextExcessBackgroundColor
		End Get
		Set(ByVal Value As Integer)
			m_TextExcessBackgroundColor = Value
		End Set
	End Property
	Public Property TextExcessSpaceFactor() As Single
		Get
			TextExcessSpaceFactor = m_TextExcessSpaceFactor
		End Get
		Set(ByVal Value As Single)
			m_TextExcessSpaceFactor = Value
		End Set
	End Property
	
	Public Property FitOnResize() As Boolean
		Get
			FitOnResize = m_FitOnResize
		End Get
		Set(ByVal Value As Boolean)
			m_FitOnResize = Value
		End Set
	End Property
	
	Public Property OpenGL() As Boolean
		Get
			OpenGL = m_OpenGL
		End Get
		Set(ByVal Value As Boolean)
			m_OpenGL = Value
		End Set
	End Property
	
	Public Property AntiAliasingOn() As Boolean
		Get
			AntiAliasingOn = m_AntiAliasingOn
		End Get
		Set(ByVal Value As Boolean)
			m_AntiAliasingOn = Value
		End Set
	End Property
	
	
	Public Property CurveArcOn() As Boolean
		Get
			CurveArcOn = m_CurveArcOn
		End Get
		Set(ByVal Value As Boolean)
			m_CurveArcOn = Value
		End Set
	End Property
	Public Property SilenceOn() As Boolean
		Get
			SilenceOn = m_SilenceOn
		End Get
		Set(ByVal Value As Boolean)
			m_SilenceOn = Value
		End Set
	End Property
	Public Property TouchScreenOn() As Boolean
		Get
			TouchScreenOn = m_TouchScreenOn
		End Get
		Set(ByVal Value As Boolean)
			m_TouchScreenOn = Value
		End Set
	End Property
	Public Property MovingMouseButton() As Integer
		Get
			MovingMouseButton = m_MovingMouseButton
		End Get
		Set(ByVal Value As Integer)
			m_MovingMouseButton = Value
		End Set
	End Property
	Public Property TransparentSelectBoxRGB() As Integer
		Get
			TransparentSelectBoxRGB = m_TransparentSelectBoxRGB
		End Get
		Set(ByVal Value As Integer)
			m_TransparentSelectBoxRGB = Value
		End Set
	End Property
	Public Property TransparentSelectBoxOpacityPercentage() As Single
		Get
			TransparentSelectBoxOpacityPercentage = m_TransparentSelectBoxOpacityPercentage
		End Get
		Set(ByVal Value As Single)
			m_TransparentSelectBoxOpacityPercentage = Value
			' Values outside 0 to 100 percent are replaced by 25 after storing.
			If m_TransparentSelectBoxOpacityPercentage < 0 Or m_TransparentSelectBoxOpacityPercentage > 100 Then
				m_TransparentSelectBoxOpacityPercentage = D_TransparentSelectBoxOpacityPercentage
			End If
			
		End Set
	End Property
	Public Property BackBitmapDrawingOn() As Boolean
		Get
			BackBitmapDrawingOn = m_BackBitmapDrawingOn
		End Get
		Set(ByVal Value As Boolean)
			m_BackBitmapDrawingOn = Value
			' Switching it off deletes the zoom bitmap through oBmpScreen; switching it on only
			' stores the flag.
			If Value = False Then
				oBmpScreen(avIndex).DeleteZoomBitmap()
			End If
		End Set
	End Property
	Public Property BackBitmapSize() As Integer
		Get
			BackBitmapSize = m_BackBitmapSize
		End Get
		Set(ByVal Value As Integer)
			m_BackBitmapSize = Value
			' A size of 0 also deletes the zoom bitmap; any other size is only stored.
			If Value = 0 Then
				oBmpScreen(avIndex).DeleteZoomBitmap()
			End If
		End Set
	End Property
	
	Public Property FixedDocumentTextSizeOn() As Boolean
		Get
			FixedDocumentTextSizeOn = m_FixedDocumentTextSizeOn
		End Get
		Set(ByVal Value As Boolean)
			m_FixedDocumentTextSizeOn = Value
		End Set
	End Property
	
	Public Property TextWidthToHeightFactor() As Single
		Get
			TextWidthToHeightFactor = m_TextWidthToHeightFactor
		End Get
		Set(ByVal Value As Single)
			' Negative factors fall back to 0; 0 and positive values are kept.
			If Value < 0 Then
				m_TextWidthToHeightFactor = D_TextWidthToHeightFactor
			Else
				m_TextWidthToHeightFactor = Value
			End If
		End Set
	End Property
	Public Property TextInitWidth() As Single
		Get
			TextInitWidth = m_TextInitWidth
		End Get
		Set(ByVal Value As Single)
			' Zero or negative values fall back to the 0.2 default; TextInitHeight and PointRadius
			' below follow the same rule with their own defaults.
			If Value <= 0 Then
				m_TextInitWidth = D_TextInitWidth
			Else
				m_TextInitWidth = Value
			End If
		End Set
	End Property
	Public Property TextInitHeight() As Single
		Get
			TextInitHeight = m_TextInitHeight
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_TextInitHeight = D_TextInitHeight
			Else
				m_TextInitHeight = Value
			End If
		End Set
	End Property
	Public Property PointRadius() As Single
		Get
			PointRadius = m_PointRadius
		End Get
		Set(ByVal Value As Single)
			If Value <= 0 Then
				m_PointRadius = D_PointRadius
			Else
				m_PointRadius = Value
			End If
		End Set
	End Property
	
	Public Property Elevation3D() As Single
		Get
			Elevation3D = m_Elevation3D
		End Get
		Set(ByVal Value As Single)
			m_Elevation3D = Value
			fStyleChanged = True
		End Set
	End Property
	Public Property LineStyle() As Short
		Get
			LineStyle = m_LineStyle
		End Get
		Set(ByVal Value As Short)
			Dim index As Short
			index = Value
			' Indexes above 255 wrap modulo 256, so 300 becomes 44; negatives then become 0, and
			' fStyleChanged is raised.
			If index > D_MaxLayers Then
				index = index Mod (D_MaxLayers + 1)
			End If
			If index < 0 Then
				index = 0
			End If
			
			m_LineStyle = index
			fStyleChanged = True
		End Set
	End Property
	
	Public Property PointStyle() As Short
		Get
			PointStyle = m_PointStyle
		End Get
		Set(ByVal Value As Short)
			Dim index As Short
			index = Value
			' Same wrapping as LineStyle: 260 becomes 4, negatives become 0.
			If index > D_MaxLayers Then
				index = index Mod (D_MaxLayers + 1)
			End If
			If index < 0 Then
				index = 0
			End If
			m_PointStyle = index
			fStyleChanged = True
		End Set
	End Property
	Public Property DividePointType() As Short
		Get
			DividePointType = m_DividePointType
		End Get
		Set(ByVal Value As Short)
			Dim index As Short
			index = Value
			If index > D_MaxLayers Then
				index = index Mod (D_MaxLayers + 1)
			End If
			' Unlike LineStyle, a negative type falls back to the default 1 instead of 0.
			If index < 0 Then
				index = D_DividePointType
			End If
			m_DividePointType = index
		End Set
	End Property
	
	Public Property WidthPen() As Short
		Get
			WidthPen = m_WidthPen
		End Get
		Set(ByVal Value As Short)
			Dim iWidth As Short
			
			iWidth = Value
			' Widths above 255 wrap modulo 256 first, so 300 becomes 44 while 256 wraps to 0; that
			' 0, like any negative width, is then replaced by the default width 1.
			If iWidth > D_MaxLayers Then
				iWidth = iWidth Mod (D_MaxLayers + 1)
			End If
			
			If iWidth <= 0 Then
				iWidth = D_WidthPen
			End If
			
			m_WidthPen = iWidth
			fStyleChanged = True
		End Set
	End Property
	
	'CrossHair Property
	
	Public Property CrossHairStyle() As Integer
		Get
			CrossHairStyle = m_CrossHairStyle
		End Get
		Set(ByVal Value As Integer)
			m_CrossHairStyle = Value
		End Set
	End Property
	
	Public Property PltTextQuality() As Short
		Get
			PltTextQuality = m_PltTextQuality
		End Get
		Set(ByVal Value As Short)
			m_PltTextQuality = Value
			' Only the quality modes -1 to 2 are kept; any other mode becomes 1 after storing.
			If m_PltTextQuality < -1 Or m_PltTextQuality > 2 Then
				m_PltTextQuality = 1
			End If
		End Set
	End Property
	Public Property pFastTextOn() As Short
		Get
			pFastTextOn = m_pFastTextOn
		End Get
		Set(ByVal Value As Short)
			m_pFastTextOn = Value
		End Set
	End Property
	Public Property ColorCrossHairIndex() As Short
		Get
			ColorCrossHairIndex = m_ColorCrossHairIndex
		End Get
		Set(ByVal Value As Short)
			m_ColorCrossHairIndex = Value
		End Set
	End Property
	
	Public Property ColorSelectionIndex() As Short
		Get
			ColorSelectionIndex = m_ColorSelectionIndex
		End Get
		Set(ByVal Value As Short)
			m_ColorSelectionIndex = Value
		End Set
	End Property
	
	Public Property ACADVersion() As Short
		Get
			ACADVersion = m_ACADVersion
		End Get
		Set(ByVal Value As Short)
			m_ACADVersion = Value
		End Set
	End Property
	Public Property ColorBackgroundIndex() As Short
		Get
			ColorBackgroundIndex = m_ColorBackgroundIndex
		End Get
		Set(ByVal Value As Short)
			m_ColorBackgroundIndex = Value
		End Set
	End Property
	
	Public Property ColorPenIndex() As Short
		Get
			ColorPenIndex = m_ColorPenIndex
		End Get
		Set(ByVal Value As Short)
			Dim index As Short
			index = Value
			' Indexes above the last palette entry wrap modulo the palette size, so with m_MaxClr
			' at 15 the value 20 becomes 4; negatives become 0.
			If index > m_MaxClr Then
				index = index Mod (m_MaxClr + 1)
			End If
			If index < 0 Then
				index = 0
			End If
			
			m_ColorPenIndex = index
			fStyleChanged = True
		End Set
	End Property
	
	Public Property ColorGridIndex() As Short
		Get
			ColorGridIndex = m_ColorGridIndex
		End Get
		Set(ByVal Value As Short)
			m_ColorGridIndex = Value
		End Set
	End Property
	
	Public Property SVGImportConvertToShapeOn() As Boolean
		Get
			SVGImportConvertToShapeOn = m_SVGImportConvertToShapeOn
		End Get
		Set(ByVal Value As Boolean)
			m_SVGImportConvertToShapeOn = Value
		End Set
	End Property
	
	''' <summary>
	''' Each Def_ function returns the factory default of the property it is named after, either
	''' from its D_ field or as a literal with the same value.
	''' </summary>
	Public Function Def_CrossHairRGBColor() As Integer
		Def_CrossHairRGBColor = 0
	End Function
	
	Public Function Def_GridRGBColor() As Integer
		Def_GridRGBColor = D_GridRGBColor
	End Function
	Public Function Def_FixedSizeText() As Integer
		Def_FixedSizeText = 0
	End Function
	
	Public Function Def_MinTextSize() As Integer
		Def_MinTextSize = 0
	End Function
	Public Function Def_MinPointSize() As Integer
		Def_MinPointSize = 0
	End Function
	
	Public Function Def_FixedSizePoint() As Integer
		Def_FixedSizePoint = 0
	End Function
	
	Public Function Def_CheckBackColorOn() As Boolean
		Def_CheckBackColorOn = True
	End Function
	
	Public Function Def_PatternsOn() As Boolean
		Def_PatternsOn = True
	End Function
	
	Public Function Def_AnimationInterVal() As Integer
		Def_AnimationInterVal = D_AnimationInterVal
	End Function
	
	Public Function Def_TilePictureFile() As String
		Def_TilePictureFile = Nothing
	End Function
	
	Public Function Def_AnimationOn() As Boolean
		Def_AnimationOn = True
	End Function
	Public Function Def_RegionBoundingBoxOn() As Boolean
		Def_RegionBoundingBoxOn = True
	End Function
	Public Function Def_RegionRGBColor() As Integer
		Def_RegionRGBColor = D_RegionRGBColor
	End Function
	Public Function Def_RegionMarkWidth() As Integer
		Def_RegionMarkWidth = 5
	End Function
	Public Function Def_SelectInsideShapeOn() As Boolean
		Def_SelectInsideShapeOn = False
	End Function
	Public Function Def_RegionDragDisable() As Boolean
		Def_RegionDragDisable = False
	End Function
	
	Public Function Def_SelectRegionOn() As Boolean
		Def_SelectRegionOn = True
	End Function
	
	Public Function Def_ShapeZorderOn() As Boolean
		Def_ShapeZorderOn = True
	End Function
	
	''' <summary>
	''' Copies the seven values into m_FillType, with the hatch switch stored in iType; GetFillType
	''' hands back exactly these values.
	''' </summary>
	Public Sub SetFillType(ByRef iHatchOn As Short, ByRef iFillColor As Short, ByRef iBackColor As Short, ByRef lHatchIndex As Integer, ByRef vsPattern As String, ByRef vzOrder As Integer, ByRef vlFlags As Integer)
		m_FillType.iType = iHatchOn
		m_FillType.iInForeColor = iFillColor
		m_FillType.iInBackColor = iBackColor
		m_FillType.lHatchIndex = lHatchIndex
		m_FillType.sPattern = vsPattern
		m_FillType.zOrder = vzOrder
		m_FillType.lFlags = vlFlags
	End Sub
	Public Sub GetFillType(ByRef iHatchOn As Short, ByRef iFillColor As Short, ByRef iBackColor As Short, ByRef lHatchIndex As Integer, ByRef vsPattern As String, ByRef vzOrder As Integer, ByRef vlFlags As Integer)
		iHatchOn = m_FillType.iType
		iFillColor = m_FillType.iInForeColor
		iBackColor = m_FillType.iInBackColor
		lHatchIndex = m_FillType.lHatchIndex
		vsPattern = m_FillType.sPattern
		vzOrder = m_FillType.zOrder
		vlFlags = m_FillType.lFlags
	End Sub
	''' <summary>
	''' Reads D_FillType as set by InitProperties and turns its iType into a Boolean, so any nonzero
	''' type reports True.
	''' </summary>
	Public Sub GetDefFillType(ByRef vHatchOn As Boolean, ByRef iFillColor As Short, ByRef iBackColor As Short, ByRef lHatchIndex As Integer, ByRef vsPattern As String, ByRef vzOrder As Integer, ByRef vlFlags As Integer)
		vHatchOn = D_FillType.iType <> 0
		iFillColor = D_FillType.iInForeColor
		iBackColor = D_FillType.iInBackColor
		lHatchIndex = D_FillType.lHatchIndex
		vsPattern = D_FillType.sPattern
		vzOrder = D_FillType.zOrder
		vlFlags = D_FillType.lFlags
	End Sub
	
	Public Function Def_WinFontsEnabled() As Boolean
		Def_WinFontsEnabled = True
	End Function
	Public Function Def_FontSize() As Integer
		Def_FontSize = 8
	End Function
	
	Public Function Def_FontCharset() As Integer
		Def_FontCharset = D_FontCharset
	End Function
	Public Function Def_FontName() As String
		Def_FontName = D_FontName
	End Function
	
	Public Function Def_FontUnderline() As Boolean
		Def_FontUnderline = False
	End Function
	
	Public Function Def_FontStrikethrough() As Boolean
		Def_FontStrikethrough = False
	End Function
	
	Public Function Def_FontItalic() As Boolean
		Def_FontItalic = False
	End Function
	
	Public Function Def_FontBold() As Boolean
		Def_FontBold = False
	End Function
	Public Function Def_Language() As Integer
		Def_Language = 1
	End Function
	
	Public Function Def_PrintPaperRGBColor() As Integer
		Def_PrintPaperRGBColor = D_PrintPaperRGBColor
	End Function
	
	Public Function Def_LayerPen() As Short
		Def_LayerPen = 0
	End Function
	
	Public Function Def_DialogEnabled() As Boolean
		Def_DialogEnabled = True
	End Function
	
	Public Function Def_SelectEnabled() As Boolean
		Def_SelectEnabled = True
	End Function
	
	Public Function Def_AutoRedraw() As Boolean
		Def_AutoRedraw = True
	End Function
	Public Function Def_PrintPaperMarginXY_MM() As Single
		Def_PrintPaperMarginXY_MM = 5.0#
	End Function
	Public Function Def_PrintPaperX_MM() As Single
		Def_PrintPaperX_MM = D_PrintPaperX_MM
	End Function
	
	Public Function Def_PrintPaperY_MM() As Single
		Def_PrintPaperY_MM = D_PrintPaperY_MM
	End Function
	
	Public Function Def_PrintAllOn() As Boolean
		Def_PrintAllOn = False
	End Function
	Public Function Def_PrintExtendsOn() As Boolean
		Def_PrintExtendsOn = False
	End Function
	
	Public Function Def_PrintFactorY() As Single
		Def_PrintFactorY = 1
	End Function
	
	Public Function Def_PrintFactorX() As Single
		Def_PrintFactorX = 1
	End Function
	
	Public Function Def_PrintLandScapeOn() As Boolean
		Def_PrintLandScapeOn = False
	End Function
	
	Public Function Def_PrintUnit_MM() As Single
		Def_PrintUnit_MM = D_PrintUnit_MM
	End Function
	
	Public Function Def_DimArrowType() As Short
		Def_DimArrowType = 0
	End Function
	
	Public Function Def_AngleFactor() As Single
		Def_AngleFactor = 1
	End Function
	
	Public Function Def_AngleDefText() As String
		Def_AngleDefText = Nothing
	End Function
	
	
	Public Function Def_DimFactor() As Single
		Def_DimFactor = 1
	End Function
	Public Function Def_DimDefText() As String
		Def_DimDefText = Nothing
	End Function
	Public Function Def_DimDecimal() As Short
		Def_DimDecimal = 2
	End Function
	
	Public Function Def_DimTextScale() As Single
		Def_DimTextScale = 1
	End Function
	
	Public Function Def_DimTextFont() As Short
		Def_DimTextFont = 1
	End Function
	
	Public Function Def_DimInExtLines() As Single
		Def_DimInExtLines = 0.2!
	End Function
	Public Function Def_DimOutExtLines() As Single
		Def_DimOutExtLines = 0.1!
	End Function
	
	Public Function Def_DimTickSize() As Single
		Def_DimTickSize = 0.1!
	End Function
	
	Public Function Def_DimArrowSize() As Single
		Def_DimArrowSize = 0.2!
	End Function
	
	Public Function Def_DimTextVerticalToLine() As Boolean
		Def_DimTextVerticalToLine = False
	End Function
	
	Public Function Def_DimTextHorizontal() As Boolean
		Def_DimTextHorizontal = False
	End Function
	Public Function Def_DimTextAbove() As Boolean
		Def_DimTextAbove = False
	End Function
	Public Function Def_DimDist() As Single
		Def_DimDist = 1
	End Function
	
	Public Function Def_DimScale() As Single
		Def_DimScale = 1
	End Function
	
	Public Function Def_SaveOnExit() As Boolean
		Def_SaveOnExit = False
	End Function
	
	''' <summary>
	''' Returns the change flag and clears it, so a second call returns False until something sets
	''' PropertyChange again.
	''' </summary>
	Public Function GetPropertyChange() As Boolean
		GetPropertyChange = PropertyChange
		PropertyChange = False
	End Function
	
	''' <summary>
	''' Does nothing until fStart is True; then, when the circle exceeds half of either screen side,
	''' it becomes half the smaller side but at least 2; for example width 10 and height 6 shrink a
	''' size of 5 to 3.
	''' </summary>
	Public Sub CheckCrossCircleSize()
		Dim iSize As Integer
		If fStart Then
			If m_CrossCircleSize > m_ScaleWidth / 2 Or m_CrossCircleSize > m_ScaleHeight / 2 Then
				If m_ScaleWidth > m_ScaleHeight Then
					iSize = m_ScaleHeight
				Else
					iSize = m_ScaleWidth
				End If
				' Halving an odd side gives a .5 value that the Integer assignment rounds to even,
				' so a height of 3 gives 2 and a height of 5 also gives 2.
				iSize = iSize / 2
				If iSize < 2 Then
					iSize = 2
				End If
				m_CrossCircleSize = iSize
			End If
		End If
	End Sub
	''' <summary>
	''' Same clamp as CheckCrossCircleSize, applied to the select cursor; for example width 800 and
	''' height 20 shrink a size of 64 to 10.
	''' </summary>
	Public Sub CheckSelectCursorSize()
		Dim iSize As Integer
		If fStart Then
			If m_SelectCursorSize > m_ScaleWidth / 2 Or m_SelectCursorSize > m_ScaleHeight / 2 Then
				If m_ScaleWidth > m_ScaleHeight Then
					iSize = m_ScaleHeight
				Else
					iSize = m_ScaleWidth
				End If
				iSize = iSize / 2
				If iSize < 2 Then
					iSize = 2
				End If
				m_SelectCursorSize = iSize
			End If
		End If
	End Sub
	
	''' <summary>
	''' The index must be set before InitProperties, because setters it reaches can use avIndex;
	''' oAutoOSnap is created last.
	''' </summary>
	Public Sub New()
		avIndex = o_index
		InitProperties()
		oAutoOSnap = New cAutoOSnap
	End Sub
	
	''' <summary>
	''' Builds the caller's array from index 1 to m_MaxLineStyles, leaving element 0 and any entry
	''' GetLineStyleName rejects as Nothing, and returns m_MaxLineStyles.
	''' </summary>
	Public Function GetLineStyleNames(ByRef sLineStyleNames() As String) As Short
		Dim index As Short
		Dim sLinetypeName As String
		Dim sLinetypeComments As String
		
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		
		'UPGRADE_WARNING: Couldn't resolve default property of object sLineStyleNames. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-6D88-4445-BDEA-EE5A3EC51B98"'
		ReDim sLineStyleNames(m_MaxLineStyles)
		
		'sLineStylesSet(1..m_MaxLineStyles) initialized
		'12345678901234567890
		'*ACAD               ---------
		'          ----      ---------
		For index = 1 To m_MaxLineStyles
			If GetLineStyleName(sLineStylesSet(index), sLinetypeName, sLinetypeComments) = True Then
				sLineStyleNames(index) = sLinetypeName
			End If
		Next 
		GetLineStyleNames = m_MaxLineStyles
		
	End Function
	''' <summary>
	''' Compares trimmed, upper-cased names, so " dashed " matches "DASHED"; the first matching
	''' index is returned, and 0 when no style matches.
	''' </summary>
	Public Function LineStyleIndexByName(ByVal sLineStyleName As String) As Short
		
		Dim index As Short
		Dim slinetypeName_t As String
		Dim slinetypeName As String
		Dim sLinetypeComments As String
		
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		
		sLineStyleName = UCase(Trim(sLineStyleName))
		For index = 1 To m_MaxLineStyles
			If GetLineStyleName(sLineStylesSet(index), slinetypeName, sLinetypeComments) Then
				slinetypeName_t = UCase(Trim(slinetypeName))
				If sLineStyleName = slinetypeName_t Then
					LineStyleIndexByName = index
					Exit For
				End If
			End If
		Next 
	End Function
	
	''' <summary>
	''' Leaves everything unchanged and returns False when aLen reports the flag array as empty,
	''' when the index is outside 1 to m_MaxLineStyles, or when isValidLineStyle rejects the text;
	''' on success it re-flags that entry and pushes the table through RefreshLineStylesData.
	''' </summary>
	Public Function SetLineStyle(ByVal Index As Short, ByVal sLineStyle As String) As Boolean
		
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		
		If aLen(fIsComplexLineStyle, -1) = 0 Then
		ElseIf Index <= 0 Or Index > m_MaxLineStyles Then
		ElseIf Not isValidLineStyle(sLineStyle) Then
		Else
			sLineStylesSet(Index) = sLineStyle
			' InStr returns the position of "[" or 0, and storing it in a Boolean turns any
			' position into True, so a "[" at position 12 marks the style complex.
			fIsComplexLineStyle(Index) = InStr(sLineStyle, "[")
			SetLineStyle = True
			RefreshLineStylesData()
		End If
	End Function
	''' <summary>
	''' Indexes outside 1 to m_MaxLineStyles return Nothing.
	''' </summary>
	Public Function GetLineStyle(ByVal Index As Short) As String
		
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		
		If Index <= 0 Or Index > m_MaxLineStyles Then
		Else
			GetLineStyle = sLineStylesSet(Index)
		End If
	End Function
	
	Public Function SetLineStyles(ByRef sLineStyles() As String) As Boolean
		Dim dMax As Integer
		Dim index As Integer
		
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		
		' Tables with an upper bound outside 1 to 255 reload the default styles and return False
		' without calling RefreshLineStylesData; otherwise the upper bound becomes the new style
		' count.
		dMax = UboundStrX(sLineStyles)
		If dMax < 1 Or dMax > 255 Then
			InitLineStyles()
		Else
			m_MaxLineStyles = dMax
			'UPGRADE_WARNING: Lower bound of array sLineStylesSet was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim sLineStylesSet(dMax)
			' The whole caller array is copied, element 0 included, although only entries 1 to
			' dMax are used.
			sLineStylesSet = VB6.CopyArray(sLineStyles)
			
			'update realfont info
			'UPGRADE_WARNING: Lower bound of array fIsComplexLineStyle was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim fIsComplexLineStyle(dMax)
			
			For index = 1 To dMax
				fIsComplexLineStyle(index) = InStr(sLineStyles(index), "[")
			Next 
			' Reaching here means the new table and its complex flags are both in place, so the
			' shared line style data can be refreshed.
			SetLineStyles = True
			RefreshLineStylesData()
		End If
	End Function
	
	
	Public Function GetLineStyles(ByRef sLineStyles() As String) As Integer
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		
		'UPGRADE_WARNING: Couldn't resolve default property of object sLineStyles(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-6D88-4445-BDEA-EE5A3EC51B98"'
		ReDim sLineStyles(m_MaxLineStyles)
		' Hands the caller a copy, so changing the returned array does not change the stored
		' styles; the return value is the highest used index.
		sLineStyles = VB6.CopyArray(sLineStylesSet)
		GetLineStyles = m_MaxLineStyles
	End Function
	
	''' <summary>
	''' Writes a Short style count, then for each style a Short length followed by the text when the
	''' length is nonzero; LoadLineStyles reads the same layout, and any file error returns False.
	''' </summary>
	Public Function SaveLineStyles(ByRef iFr As Short) As Boolean
		Dim index As Integer
		Dim iLen As Short
		
		On Error GoTo gaba
		
		
		If m_MaxLineStyles = 0 Then
			InitLineStyles()
		End If
		FilePut(iFr, m_MaxLineStyles)
		If m_MaxLineStyles Then
			For index = 1 To m_MaxLineStyles
				iLen = Len(sLineStylesSet(index))
				FilePut(iFr, iLen)
				If iLen Then
					FilePut(iFr, sLineStylesSet(index))
				End If
			Next 
		End If
		SaveLineStyles = True
		Exit Function
gaba: 
	End Function
	
	
	''' <summary>
	''' Returns False when aLen reports no flag array or when the index is outside 1 to
	''' m_MaxLineStyles.
	''' </summary>
	Public Function IsComplexLineStyle(ByRef Index As Short) As Boolean
		If aLen(fIsComplexLineStyle, -1) Then
			If m_MaxLineStyles = 0 Then
				InitLineStyles()
			End If
			If Index <= 0 Or Index > m_MaxLineStyles Then
			Else
				IsComplexLineStyle = fIsComplexLineStyle(Index)
			End If
		End If
	End Function
	
	''' <summary>
	''' Reads the layout SaveLineStyles writes; a stored count of 0 keeps the current styles but
	''' still returns True and refreshes the shared data, and any read error returns False.
	''' </summary>
	Public Function LoadLineStyles(ByRef iFr As Short) As Boolean
		Dim index As Short
		Dim iLen As Short
		Dim iMaxLineStyles As Short
		
		On Error GoTo gaba
		
		
		FileGet(iFr, iMaxLineStyles)
		If iMaxLineStyles Then
			m_MaxLineStyles = iMaxLineStyles
			'UPGRADE_WARNING: Lower bound of array sLineStylesSet was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim sLineStylesSet(m_MaxLineStyles)
			'UPGRADE_WARNING: Lower bound of array fIsComplexLineStyle was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim fIsComplexLineStyle(m_MaxLineStyles)
			For index = 1 To m_MaxLineStyles
				FileGet(iFr, iLen)
				' Space(iLen) sizes the target string to the stored length before FileGet reads
				' into it; a zero length leaves an empty string.
				sLineStylesSet(index) = Space(iLen)
				If iLen Then
					'UPGRADE_WARNING: Get was upgraded to FileGet and has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DDEF2AB7544"'
					FileGet(iFr, sLineStylesSet(index))
				End If
				fIsComplexLineStyle(index) = InStr(sLineStylesSet(index), "[")
			Next 
		End If
		LoadLineStyles = True
		RefreshLineStylesData()
		Exit Function
gaba: 
	End Function
	
	''' <summary>
	''' Loads the default definitions and their count through GetDefaultLineStyles; every complex
	''' flag starts False here and RefreshLineStylesData is not called.
	''' </summary>
	Public Sub InitLineStyles()
		m_MaxLineStyles = GetDefaultLineStyles(sLineStylesSet)
		'UPGRADE_WARNING: Lower bound of array fIsComplexLineStyle was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim fIsComplexLineStyle(m_MaxLineStyles)
	End Sub
	
	
	''' <summary>
	''' Splits every stored definition into name, comment and dash lengths with GetLineStyleName and
	''' AnalyzeLineStyle and hands the resulting tables to oModSxd2.SetLineStylesData for this
	''' instance.
	''' </summary>
	Public Sub RefreshLineStylesData()
		
		'LineStylesData: Look cModSxd.cls
		
		Dim iLineStyleOK() As Short
		Dim fLineStyleDataOK(,) As Single
		Dim fLineStyleDataSumOK() As Single
		Dim sLineStyleDataOK(,) As String
		Dim iNo1 As Short
		Dim iNoMax As Short
		Dim iNoMax1 As Short
		Dim iNo2 As Short
		Dim sNameOK As String
		Dim sCommentOK As String
		Dim fLen() As Single
		Dim sLineStylesSetOK() As String
		Dim iComplex As Short
		
		' The rows follow the style indexes 1 to iNoMax, and the columns start at 1 and grow to
		' the longest dash list found.
		iNoMax = m_MaxLineStyles
		iNoMax1 = 1
		'UPGRADE_WARNING: Lower bound of array iLineStyleOK was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim iLineStyleOK(iNoMax)
		'UPGRADE_WARNING: Lower bound of array fLineStyleDataOK was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim fLineStyleDataOK(iNoMax, iNoMax1)
		'UPGRADE_WARNING: Lower bound of array fLineStyleDataSumOK was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim fLineStyleDataSumOK(iNoMax)
		'linestylesdata
		'UPGRADE_WARNING: Lower bound of array sLineStyleDataOK was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim sLineStyleDataOK(2, iNoMax)
		ReDim sLineStylesSetOK(iNoMax)
		For iNo1 = 1 To iNoMax
			If GetLineStyleName(sLineStylesSet(iNo1), sNameOK, sCommentOK) Then
				sLineStyleDataOK(1, iNo1) = sNameOK
				'UPGRADE_WARNING: Couldn't resolve default property of object sLineStylesSetOK(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-6D88-4445-BDEA-EE5A3EC51B98"'
				sLineStylesSetOK(iNo1) = sNameOK
				sLineStyleDataOK(2, iNo1) = sCommentOK
				iComplex = AnalyzeLineStyle(sLineStylesSet(iNo1), sNameOK, fLen)
				' ReDim Preserve may only widen the last dimension, which is why the dash count is
				' the second index of fLineStyleDataOK.
				If iNoMax1 < iComplex Then
					iNoMax1 = iComplex
					'UPGRADE_WARNING: Lower bound of array fLineStyleDataOK was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
					ReDim Preserve fLineStyleDataOK(iNoMax, iNoMax1)
				End If
				For iNo2 = 1 To iComplex
					fLineStyleDataOK(iNo1, iNo2) = fLen(iNo2)
					' The sum adds absolute lengths, so a pattern of 0.5 and -0.25 gives 0.75 as
					' one full repeat of the style.
					fLineStyleDataSumOK(iNo1) = fLineStyleDataSumOK(iNo1) + System.Math.Abs(fLineStyleDataOK(iNo1, iNo2))
				Next 
				' Styles that GetLineStyleName rejects keep a dash count of 0 and no name in the
				' tables passed on.
				iLineStyleOK(iNo1) = iComplex
			End If
		Next 
		
		'fLineStylesDefault
		'iLineStyleOK(iIndex)
		'fLineStylesDataOK(iIndex,iNo)
		'fLineStylesDataSummaryOK(iIndex)
		'sLineStylesDataOK(iIndex,iNo)
		'LineStylesSet(iIndex)
		oModSxd2(avIndex).SetLineStylesData(iNoMax, iNoMax1, sLineStyleDataOK, iLineStyleOK, fLineStyleDataOK, fLineStyleDataSumOK, sLineStylesSetOK)
	End Sub
	
	
	''' <summary>
	''' Reads the pen settings in exactly the order and types SaveProperties writes: five Shorts,
	''' two Singles, a Short and three Singles; each value goes through its property setter, so it
	''' is range-checked and raises fStyleChanged, and a read error returns False.
	''' </summary>
	Public Function LoadProperties(ByRef iFr As Short) As Boolean
		Dim iTemp As Short
		Dim fTemp As Single
		
		On Error GoTo gaba
		
		FileGet(iFr, iTemp)
		LayerPen = iTemp
		FileGet(iFr, iTemp)
		LineStyle = iTemp
		FileGet(iFr, iTemp)
		WidthPen = iTemp
		FileGet(iFr, iTemp)
		ColorPenIndex = iTemp
		FileGet(iFr, iTemp)
		PointStyle = iTemp
		FileGet(iFr, fTemp)
		Elevation3D = fTemp
		FileGet(iFr, fTemp)
		Height3D = fTemp
		
		FileGet(iFr, iTemp)
		FontNumber = iTemp
		
		FileGet(iFr, fTemp)
		TextScale = fTemp
		FileGet(iFr, fTemp)
		LineStyleScale = fTemp
		FileGet(iFr, fTemp)
		PointRadius = fTemp
		LoadProperties = True
		Exit Function
gaba: 
	End Function
	
	''' <summary>
	''' The field order must stay in step with LoadProperties, since the file carries no field
	''' names.
	''' </summary>
	Public Function SaveProperties(ByRef iFr As Short) As Boolean
		Dim iTemp As Short
		Dim fTemp As Single
		
		On Error GoTo gaba
		
		iTemp = LayerPen
		FilePut(iFr, iTemp)
		iTemp = LineStyle
		FilePut(iFr, iTemp)
		iTemp = WidthPen
		FilePut(iFr, iTemp)
		iTemp = ColorPenIndex
		FilePut(iFr, iTemp)
		iTemp = PointStyle
		FilePut(iFr, iTemp)
		fTemp = Elevation3D
		FilePut(iFr, fTemp)
		fTemp = Height3D
		FilePut(iFr, fTemp)
		
		iTemp = FontNumber
		FilePut(iFr, iTemp)
		
		fTemp = TextScale
		FilePut(iFr, fTemp)
		fTemp = LineStyleScale
		FilePut(iFr, fTemp)
		fTemp = PointRadius
		FilePut(iFr, fTemp)
		SaveProperties = True
		Exit Function
gaba: 
	End Function
	
	''' <summary>
	''' Loads the default palette through GetDefaultColors, takes its return value as the palette
	''' upper bound, and seeds the colour cache with an unchecked copy.
	''' </summary>
	Public Sub InitPalette()
		m_MaxClr = GetDefaultColors(ColorPalette)
		'UPGRADE_WARNING: Lower bound of array ColorPaletteHdc was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim ColorPaletteHdc(m_MaxClr)
		ColorPaletteHdc = VB6.CopyArray(ColorPalette)
	End Sub
	
	''' <summary>
	''' Returns the palette index for an RGB colour: an exact match wins, otherwise the colour is
	''' appended while the palette is below 256 entries, and a full palette yields the nearest
	''' entry.
	''' </summary>
	Public Function NearestPaletteIndexColor(ByRef RGBColor As Integer) As Short
		Dim index As Short
		Dim anIndex As Short
		Dim iRed As Short
		Dim iGreen As Short
		Dim iBlue As Short
		Dim iC1 As Short
		Dim iC2 As Short
		Dim iC3 As Short
		Dim iC4 As Short
		Dim lRed As Integer
		Dim lGreen As Integer
		Dim lBlue As Integer
		Dim lDiff As Integer
		Dim lTemp As Integer
		Dim anRed As Short
		Dim anGreen As Short
		Dim anBlue As Short
		Dim lMax As Integer
		Dim imax0 As Integer
		Const lMaxS As Integer = 16777216
		
		If m_MaxClr = 0 Then
			InitPalette()
		End If
		
		' The value -1 is not looked up and leaves the result at 0.
		If RGBColor = -1 Then
		Else
			lMax = UBound(ColorPalette)
			imax0 = lMax
			For index = 0 To imax0
				If ColorPalette(index) = RGBColor Then
					NearestPaletteIndexColor = index
					Exit Function
				End If
			Next 
			' The appended colour gets the next index and m_MaxClr moves up, but ColorPaletteHdc
			' keeps its old size, so GetPalColorHdc computes that entry through GetPalColor until
			' PrepareColors runs again.
			If lMax < 255 Then
				lMax = lMax + 1
				'UPGRADE_WARNING: Lower bound of array ColorPalette was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
				ReDim Preserve ColorPalette(lMax)
				ColorPalette(lMax) = RGBColor
				NearestPaletteIndexColor = lMax
				m_MaxClr = lMax
			Else
				' The target colour is split once with LongToBytes, and each palette entry is
				' split the same way inside the loop.
				LongToBytes(RGBColor, iRed, iGreen, iBlue, iC4)
				iC1 = iRed
				iC2 = iGreen
				iC3 = iBlue
				
				' Starts above any reachable distance, since three components of at most 255 each
				' stay below 442.
				lDiff = lMaxS
				anIndex = 0
				imax0 = m_MaxClr
				
				For index = 0 To imax0
					LongToBytes(ColorPalette(index), iRed, iGreen, iBlue, iC4)
					anRed = iRed
					anGreen = iGreen
					anBlue = iBlue
					lRed = anRed - iC1
					lGreen = anGreen - iC2
					lBlue = anBlue - iC3
					' Straight-line distance over the three components, rounded into an Integer:
					' differences of 10, 20 and 30 give the square root of 1400, stored as 37.
					lTemp = Math.Sqrt((lRed ^ 2) + (lGreen ^ 2) + (lBlue ^ 2))
					If lTemp < lDiff Then
						lDiff = lTemp
						anIndex = index
					End If
				Next 
				' A nearest match at index 0 leaves the result at its default, which is also 0.
				If anIndex Then
					NearestPaletteIndexColor = anIndex
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' Returns the number of colours, one more than the upper bound, so a palette indexed 0 to 15
	''' reports 16.
	''' </summary>
	Public Function GetPalette(ByRef ClrPalette0() As Integer) As Short
		
		If m_MaxClr = 0 Then
			InitPalette()
		End If
		'UPGRADE_WARNING: Lower bound of array ClrPalette0 was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim ClrPalette0(m_MaxClr)
		ClrPalette0 = VB6.CopyArray(ColorPalette)
		GetPalette = m_MaxClr + 1
	End Function
	
	Public Function SetPalette(ByRef ClrPalette0() As Integer) As Boolean
		Dim dMax As Integer
		
		dMax = UboundLngX(ClrPalette0)
		' An upper bound outside 15 to 255 restores the default palette and returns False.
		If dMax < D_MaxClr Or dMax > 255 Then
			InitPalette()
		Else
			m_MaxClr = UboundLngX(ClrPalette0)
			'UPGRADE_WARNING: Lower bound of array ColorPalette was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim ColorPalette(m_MaxClr)
			ColorPalette = VB6.CopyArray(ClrPalette0)
			SetPalette = True
			' Rebuilds the screen colour cache so GetPalColorHdc returns the new entries right
			' away.
			PrepareColors()
		End If
	End Function
	''' <summary>
	''' Rebuilds ColorPaletteHdc from GetPalColor, which already applies the background check; the
	''' cache therefore reflects BackColor as it was when this ran and must be rebuilt after
	''' BackColor or a palette entry changes.
	''' </summary>
	Public Function PrepareColors() As Boolean
		Dim index As Integer
		
		If m_MaxClr = 0 Then
			InitPalette()
		End If
		
		'UPGRADE_WARNING: Lower bound of array ColorPaletteHdc was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim ColorPaletteHdc(m_MaxClr)
		For index = 0 To m_MaxClr
			ColorPaletteHdc(index) = GetPalColor(index)
		Next 
		PrepareColors = True
	End Function
	
	''' <summary>
	''' While not printing, an index inside the cache returns the prepared colour directly; printing
	''' and out-of-range indexes, including the 256 to 259 pseudo indexes, are computed through
	''' GetPalColor.
	''' </summary>
	Public Function GetPalColorHdc(ByVal index0 As Short) As Integer
		If (Not oDim(avIndex).IsPrinting) And (index0 >= 0) And (index0 <= UBound(ColorPaletteHdc)) Then
			GetPalColorHdc = ColorPaletteHdc(index0)
		Else
			GetPalColorHdc = GetPalColor(index0)
		End If
	End Function
	
	''' <summary>
	''' Resolves a colour index to an RGB value: the pseudo indexes map to background, grid,
	''' selection and crosshair colours, and every other index is read from the palette.
	''' </summary>
	Public Function GetPalColor(ByVal index0 As Short) As Integer 'Return RGB Color
		Dim RGBColor As Integer
		Dim BackColor As Integer
		
		If m_MaxClr = 0 Then
			InitPalette()
		End If
		
		' While printing, the paper colour replaces the screen background in every comparison
		' below.
		If oDim(avIndex).IsPrinting = False Then
			BackColor = Me.BackColor
		Else
			BackColor = Me.PrintPaperRGBColor
		End If
		' Both -1 and the background index return the background itself, without the inversion
		' applied to other colours.
		If (index0 = -1) Or (index0 = Me.ColorBackgroundIndex) Then
			RGBColor = BackColor
		ElseIf index0 = ColorGridIndex Then
			RGBColor = cCheckWithBackground(GridRGBColor, True)
		ElseIf index0 = ColorSelectionIndex Then
			' With SelectionColorOn off, a selection is drawn in oDim's current colour when it is
			' a valid palette index; otherwise the selection RGB colour is used, always checked
			' against the background.
			If oDim(avIndex).SelectionColorOn = False Then
				If oDim(avIndex).CurrentColor <= m_MaxClr Then
					'This was usefull when zoom bitmap forced to draw on screen using xor.
					'In this case printer screen colors must be changed backwards to assure
					'correct paint
					RGBColor = ColorPalette(oDim(avIndex).CurrentColor)
					RGBColor = cCheckWithBackground(RGBColor, CheckBackColorOn)
				Else
					RGBColor = cCheckWithBackground(oDim(avIndex).SelectionRGBColor, True)
				End If
			Else
				RGBColor = cCheckWithBackground(oDim(avIndex).SelectionRGBColor, True)
			End If
		ElseIf index0 = ColorCrossHairIndex Then
			' A crosshair that matches the background is drawn in its 24-bit complement, so a
			' black crosshair on a black background becomes &HFFFFFF.
			If CrossHairRGBColor = BackColor Then
				RGBColor = (Not CrossHairRGBColor) And &HFFFFFF
				If RGBColor < 0 Then
					RGBColor = -RGBColor
				End If
			Else
				RGBColor = CrossHairRGBColor
			End If
		Else
			' Indexes outside the palette fall back to entry 0, so an index of 300 draws in the
			' colour of entry 0.
			If index0 < 0 Or index0 > m_MaxClr Then
				index0 = 0
				RGBColor = ColorPalette(0)
			Else
				RGBColor = ColorPalette(index0)
			End If
			RGBColor = cCheckWithBackground(RGBColor, CheckBackColorOn)
		End If
		GetPalColor = RGBColor
	End Function
	
	''' <summary>
	''' Returns the colour unchanged unless checking is on or printing is active and the colour
	''' equals the background; then black and white swap and any other colour becomes its 24-bit
	''' complement, for example &amp;H00FF00 on a &amp;H00FF00 background becomes &amp;HFF00FF.
	''' </summary>
	Private Function cCheckWithBackground(ByVal lClr As Integer, ByRef fCheckBackColor As Boolean) As Integer
		Dim BackColor As Integer
		If oDim(avIndex).IsPrinting = False Then
			BackColor = Me.BackColor
		Else
			BackColor = Me.PrintPaperRGBColor
		End If
		
		If fCheckBackColor = True Or (oDim(avIndex).IsPrinting) Then
			If lClr = BackColor Then
				If lClr = System.Drawing.ColorTranslator.ToOle(Color.Black) Then ' RGB(0, 0, 0)
					lClr = System.Drawing.ColorTranslator.ToOle(Color.White) 'RGB(255, 255, 255)
				ElseIf lClr = System.Drawing.ColorTranslator.ToOle(Color.White) Then ' RGB(255, 255, 255)
					lClr = System.Drawing.ColorTranslator.ToOle(Color.Black) ' RGB(0, 0, 0)
				Else
					lClr = (Not lClr) And &HFFFFFF
					If lClr < 0 Then
						lClr = -lClr
					End If
				End If
			End If
		End If
		cCheckWithBackground = lClr
	End Function
	
	''' <summary>
	''' Replaces one palette entry and returns True only for indexes 0 to m_MaxClr; ColorPaletteHdc
	''' is not touched, so screen lookups keep the old colour until PrepareColors runs.
	''' </summary>
	Public Function SetPalColor(ByVal index0 As Short, ByVal clr As Integer) As Boolean
		
		If m_MaxClr = 0 Then
			InitPalette()
		End If
		
		If index0 < 0 Or index0 > m_MaxClr Then
		Else
			ColorPalette(index0) = clr
			SetPalColor = True
		End If
	End Function
	
	''' <summary>
	''' Creates 256 empty layer names and passes an all-zero status array to oModSxd.SetLayerOff,
	''' which resets the status of every layer for this instance.
	''' </summary>
	Public Sub InitLayers()
		
		Dim iStatus() As Short
		
		m_MaxLayer = D_MaxLayers
		ReDim m_Layers(m_MaxLayer)
		'UPGRADE_WARNING: Lower bound of array iStatus was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim iStatus(m_MaxLayer)
		Call oModSxd(avIndex).SetLayerOff(iStatus)
		
	End Sub
	''' <summary>
	''' Returns copies of the layer names and the status values from oModSxd, and the layer count,
	''' which is m_MaxLayer plus 1; if the table was never built, InitLayers resets every status
	''' first.
	''' </summary>
	Public Function GetLayers(ByRef sLayers() As String, ByRef iStatusLayers() As Short) As Short
		
		If m_MaxLayer = 0 Then
			InitLayers()
		End If
		
		'UPGRADE_WARNING: Couldn't resolve default property of object sLayers. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-6D88-4445-BDEA-EE5A3EC51B98"'
		ReDim sLayers(m_MaxLayer)
		'UPGRADE_WARNING: Couldn't resolve default property of object iStatusLayers. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-6D88-4445-BDEA-EE5A3EC51B98"'
		ReDim iStatusLayers(m_MaxLayer)
		sLayers = VB6.CopyArray(m_Layers)
		Call oModSxd(avIndex).GetLayerOff(iStatusLayers)
		GetLayers = m_MaxLayer + 1
		
	End Function
	''' <summary>
	''' True as soon as any layer status has the value 4 bit set; the loop runs 1 to 256 and reads
	''' index minus 1, covering layers 0 to 255.
	''' </summary>
	Public Function HasNonPrintableLayer() As Boolean
		Dim index As Integer
		Dim sLayers() As String
		Dim iStatusLayers() As Short
		Dim lastIndex As Integer
		lastIndex = GetLayers(sLayers, iStatusLayers)
		For index = 1 To lastIndex
			If (iStatusLayers(index - 1) And 4) = 4 Then
				HasNonPrintableLayer = True
				Exit For
			End If
		Next 
	End Function
	''' <summary>
	''' Accepts only a names array whose upper bound is exactly 255; any other size leaves the
	''' layers unchanged and returns False.
	''' </summary>
	Public Function SetLayers(ByRef sLayers() As String, ByRef iStatusLayers() As Short) As Boolean
		
		Dim index As Integer
		Dim dMax As Integer
		Dim iStatusOff() As Short
		
		dMax = UboundStrX(sLayers)
		If dMax = D_MaxLayers Then
			' A status array whose upper bound UboundIntX reports as 0 is resized to 256 zeroed
			' entries, so every layer gets status 0.
			If UboundIntX(iStatusLayers) = 0 Then
				'UPGRADE_WARNING: Lower bound of array iStatusLayers was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
				ReDim iStatusLayers(D_MaxLayers)
			End If
			m_MaxLayer = D_MaxLayers
			ReDim m_Layers(m_MaxLayer)
			ReDim iStatusOff(m_MaxLayer)
			For index = 0 To dMax
				m_Layers(index) = sLayers(index)
				' Each copied name is passed to AllagiCha together with Chr(13) and a space.
				AllagiCha(m_Layers(index), Chr(13), " ")
				
				' Status values outside 0 to 7 are written back into the caller's array as 0
				' before the whole array goes to oModSxd.SetLayerOff.
				If iStatusLayers(index) < 0 Or iStatusLayers(index) > 7 Then
					iStatusLayers(index) = 0
				End If
				
			Next 
			Call oModSxd(avIndex).SetLayerOff(iStatusLayers)
			SetLayers = True
		End If
		
	End Function
	''' <summary>
	''' Reads the status from oModSxd for layers 0 to m_MaxLayer; other indexes return 0.
	''' </summary>
	Public Function GetLayerStatus(ByVal index0 As Short) As Short
		
		Dim iStatus As Short
		
		If m_MaxLayer = 0 Then
			InitLayers()
		End If
		
		If index0 < 0 Or index0 > m_MaxLayer Then
		Else
			iStatus = oModSxd(avIndex).LayerOffVal(index0)
			
			GetLayerStatus = iStatus
		End If
	End Function
	''' <summary>
	''' Right-trims the stored name and falls back to the number itself, so an unnamed layer 7 is
	''' reported as "7"; indexes out of range return Nothing.
	''' </summary>
	Public Function GetLayerName(ByVal index0 As Short) As String
		Dim sLayerName As String
		
		If m_MaxLayer = 0 Then
			InitLayers()
		End If
		
		If index0 < 0 Or index0 > m_MaxLayer Then
		Else
			sLayerName = RTrim(m_Layers(index0))
			If Len(sLayerName) = 0 Then
				sLayerName = VB6.Format(index0)
			End If
			GetLayerName = sLayerName
		End If
		
	End Function
	''' <summary>
	''' Creates eight font slots, 1 to 8, each with no name and charset -1, so every slot falls back
	''' to FontName and FontCharset until SetFontName or SetFonts fills it.
	''' </summary>
	Public Sub InitFonts()
		Dim index As Short
		
		m_MaxFont = D_MinFonts
		ReDim m_Fonts(m_MaxFont)
		ReDim m_FontsSet(m_MaxFont)
		For index = 1 To m_MaxFont
			m_Fonts(index) = Nothing
			m_FontsSet(index) = -1
		Next 
	End Sub
	''' <summary>
	''' Returns copies of both tables and the highest font number, building the default eight slots
	''' first if needed.
	''' </summary>
	Public Function GetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Short
		If m_MaxFont = 0 Then
			InitFonts()
		End If
		'UPGRADE_WARNING: Lower bound of array sFonts was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
		ReDim sFonts(m_MaxFont)
		sFonts = VB6.CopyArray(m_Fonts)
		lFontsSet = VB6.CopyArray(m_FontsSet)
		GetFonts = m_MaxFont
	End Function
	Public Function SetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Integer) As Boolean
		Dim dMax As Integer
		
		dMax = UboundStrX(sFonts)
		' Accepts tables with an upper bound from 1 to 247; anything else is ignored and returns
		' False, keeping the current fonts.
		If dMax <= 0 Or dMax > D_MaxFonts Then
		Else
			m_MaxFont = dMax
			'UPGRADE_WARNING: Lower bound of array m_Fonts was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim m_Fonts(m_MaxFont)
			'UPGRADE_WARNING: Lower bound of array m_FontsSet was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AFFD-4205-AB89-D77170449ACD"'
			ReDim m_FontsSet(m_MaxFont)
			m_Fonts = VB6.CopyArray(sFonts)
			m_FontsSet = VB6.CopyArray(lFontsSet)
			SetFonts = True
		End If
	End Function
	''' <summary>
	''' Font numbers outside 1 to m_MaxFont return the current FontName and FontCharset; a valid
	''' slot returns its own values, replacing charset -1 and a blank name with those current
	''' defaults.
	''' </summary>
	Public Sub GetFontName(ByVal Index As Short, ByRef sFontName As String, ByRef lFontSet As Integer)
		
		If m_MaxFont = 0 Then
			InitFonts()
		End If
		
		If Index <= 0 Or Index > m_MaxFont Then
			sFontName = Me.FontName
			lFontSet = Me.FontCharset
		Else
			sFontName = m_Fonts(Index)
			lFontSet = m_FontsSet(Index)
			If lFontSet = -1 Then
				lFontSet = Me.FontCharset
			End If
			If Len(Trim(sFontName)) = 0 Then
				sFontName = Me.FontName
			End If
		End If
	End Sub
	Public Sub SetFontName(ByVal Index As Short, ByVal sFontNm As String, ByVal lFontSet As Integer)
		
		
		If m_MaxFont = 0 Then
			InitFonts()
		End If
		
		If Index <= 0 Or Index > m_MaxFont Then
		Else
			' A name or charset equal to the current default is stored as Nothing or -1, so the
			' slot keeps following FontName and FontCharset if they change later; storing "Arial"
			' with charset 161 under the defaults leaves the slot fully unset.
			If sFontNm = FontName Then
				sFontNm = Nothing
			End If
			If lFontSet = FontCharset Then
				lFontSet = -1
			End If
			m_Fonts(Index) = sFontNm
			m_FontsSet(Index) = lFontSet
		End If
	End Sub
	''' <summary>
	''' Resets every setting to its default; most fields are written directly, but SelectCursorSize
	''' and CrossCircleSize go through their setters, which skip screen clamping while fStart is
	''' still False.
	''' </summary>
	Public Sub InitProperties()
		
		'Color pen properties
		m_ColorCrossHairIndex = D_ColorCrossHairIndex
		m_ColorSelectionIndex = D_ColorSelectionIndex
		m_ColorBackgroundIndex = D_ColorBackgroundIndex
		m_ColorPenIndex = D_ColorPenIndex
		m_ColorGridIndex = D_ColorGridIndex
		
		m_GridRGBColor = D_GridRGBColor
		
		'Properties
	
		'WidthPen
		m_WidthPen = D_WidthPen
		'LineStyle
		m_LineStyle = D_LineStyle
		'PointStyle
		m_PointStyle = D_PointStyle
		'DividePointType
		m_DividePointType = D_DividePointType
		'PointRadius
		m_PointRadius = D_PointRadius
		'Elevation3D
		m_Elevation3D = D_Elevation3D
		'Height3D
		m_Height3D = D_Height3D
		'SnapEnabled
		m_SnapOn = D_SnapOn
		'SnapStepX
		m_SnapStepX = D_SnapStepX
		'SnapStepY
		m_SnapStepY = D_SnapStepY
		'GridEnabled
		m_GridOn = D_GridOn
		'GridLinesOn
		m_GridLinesOn = D_GridLinesOn
		'GridStepX
		m_GridStepX = D_GridStepX
		'GridStepY
		m_GridStepY = D_GridStepY
		'Hatch properties ----------------------------------------------------------
		'Distance between hatchlines
		m_HatchDistance = D_HatchDistance
		'Hatch angle (in degree)
		m_HatchAngle = D_HatchAngle
		'Inside or outside hatching
		m_HatchInside = D_HatchInside
		'Border
		m_HatchBorder = D_HatchBorder
		'Hatch pattern mask
		' ( (0,1),(1),(1,1) )
		m_HatchMask = D_HatchMask
		'SymmetricLikeOriginalOn
		m_MirrorStay = D_MirrorStay
		'SelectStay
		m_SelectStay = D_SelectStay
		'ScaleStay
		m_ScaleStay = D_ScaleStay
		'ScaleEqual
		m_ScaleEqual = D_ScaleEqual
		'RotateStay
		m_RotateStay = D_RotateStay
		'SelectCursorSize
		SelectCursorSize = D_SelectCursorSize
		'CrossCircleSize
		CrossCircleSize = D_CrossCircleSize
		'ScreenXFactor
		m_ScreenXFactor = D_ScreenXFactor
		'CircleSectors
		m_CircleSectors = D_CircleSectors
		
		'Virtual document limits
		m_xMin = D_xMin
		m_yMin = D_yMin
		m_zMin = D_zMin
		m_xMax = D_xMax
		m_yMax = D_yMax
		m_zMax = D_zMax
		
		'Extent factors
		m_DownLeftFactor = D_DownLeftFactor
		m_UpRightFactor = D_UpRightFactor
		
		'WallWidth
		m_WallWidth = D_WallWidth
		'CopyInOutWidth
		m_CopyInOutWidth = D_CopyInOutWidth
		
		'Text properties -----------------------------------------------------------
		m_FontNumber = D_FontNumber
		m_TextScale = D_TextScale
		m_LineStyleScale = D_LineStyleScale
		
		'Cyrazo Exit property
		
		m_SaveOnExit = D_SaveOnExit
		
		'Dimension properties
		'Dimension on/off
		
		'Dimension sizes ( lines and arrows)
		m_DimScale = D_DimScale
		m_DimDist = D_DimDist
		'DimTextAbove
		m_DimTextAbove = D_DimTextAbove
		m_DimTextHorizontal = D_DimTextHorizontal
		m_DimTextVerticalToLine = D_DimTextVerticalToLine
		m_DimArrowSize = D_DimArrowSize
		m_DimTickSize = D_DimTickSize
		m_DimOutExtLines = D_DimOutExtLines
		m_DimInExtLines = D_DimInExtLines
		m_DimTextFont = D_DimTextFont
		m_DimTextScale = D_DimTextScale
		m_DimDecimal = D_DimDecimal
		m_DimDefText = D_DimDefText
		m_DimFactor = D_DimFactor
		m_DimArrowType = D_DimArrowType
		m_AngleDefText = D_AngleDefText
		m_AngleFactor = D_AngleFactor
		
		'Printer Properties
		
		m_PrintUnit_MM = D_PrintUnit_MM
		m_PrintLandScapeOn = D_PrintLandScapeOn
		m_PrintFactorX = D_PrintFactorX
		m_PrintFactorY = D_PrintFactorY
		m_PrintAllOn = D_PrintAllOn
		m_PrintExtendsOn = D_PrintExtendsOn
		'Page setup properties
		
		m_PrintPaperX_MM = D_PrintPaperX_MM
		m_PrintPaperY_MM = D_PrintPaperY_MM
		'Paper Margins (Xmin Ymin Xmax Ymax ->Same for all)
		m_PrintPaperMarginXY_MM = D_PrintPaperMarginXY_MM
		
		'Print Properties
		
		'Redraw draws only visible area.
		' 1 : Redraw all document
		' 0 : Redraw only visible area
		m_AutoRedraw = D_AutoRedraw
		
		'Select Enable property 1:select on   0: select disable
		
		m_SelectEnabled = D_SelectEnabled
		
		'Print Dialog Box Enable 1: enable  0: dialog disable
		
		m_DialogEnabled = D_DialogEnabled
		
		'Layer pen start from  0 - 255
		
		m_LayerPen = D_LayerPen
		
		'Language for menus and messages
		m_Language = D_Language '0 English 1 Greek
		
		
		'------------------------------------------------------------------------------
		
		'Font properties
		m_FontName = D_FontName
		m_FontBold = D_FontBold
		m_FontItalic = D_FontItalic
		m_FontStrikethrough = D_FontStrikethrough
		m_FontUnderline = D_FontUnderline
		
		m_FontCharset = D_FontCharset
		m_FontSize = D_FontSize
		m_WinFontsEnabled = D_WinFontsEnabled
		
		'Hatch
		
		D_FillType.iType = 0
		' The default fill takes the default pen colour index as its foreground and zero for every
		' other field.
		D_FillType.iInForeColor = D_ColorPenIndex
		D_FillType.iInBackColor = 0
		D_FillType.lHatchIndex = 0
		D_FillType.sPattern = Nothing
		D_FillType.zOrder = 0
		D_FillType.lFlags = 0
		
		
		m_ShapeZorderOn = D_ShapeZorderOn
		m_SelectRegionOn = D_SelectRegionOn
		m_SelectInsideShapeOn = D_SelectInsideShapeOn
		m_RegionMarkWidth = D_RegionMarkWidth
		m_RegionRGBColor = D_RegionRGBColor
		m_RegionBoundingBoxOn = D_RegionBoundingBoxOn
		m_AnimationOn = D_AnimationOn
		m_TilePictureFile = D_TilePictureFile
		m_AnimationInterVal = D_AnimationInterVal
		m_PatternsOn = D_PatternsOn
		m_CheckBackColorOn = D_CheckBackColorOn
		m_FixedSizeText = D_FixedSizeText
		m_CrossHairStyle = D_CrossHairStyle
		m_SelectCursorHideOn = D_SelectCursorHideOn
		m_SelectCursorMousePointer = D_SelectCursorMousePointer
		m_SelectCursorMousePointerNum = D_SelectCursorMousePointerNum
		m_SelectCursorFile = D_SelectCursorFile
		m_UndoRedoOn = D_UndoRedoOn
		m_SelectContinuousOn = D_SelectContinuousOn
		
		m_RegionDragDisable = D_RegionDragDisable
		
		m_FixedSizePoint = D_FixedSizePoint
		m_MinTextSize = D_MinTextSize
		m_MinPointSize = D_MinPointSize
		m_CrossHairRGBColor = D_CrossHairRGBColor
		m_GridRGBColor = D_GridRGBColor
		m_PrintPaperRGBColor = D_PrintPaperRGBColor
		'ACADVersion
		m_ACADVersion = D_ACADVersion
		'OriginTopLeft
		m_OriginTopLeft = D_OriginTopLeft
		'PltUnit
		m_PltUnit = D_PltUnit
		m_TransparentPicOn = D_TransparentPicOn
		m_PixelWidth_MM = D_PixelWidth_MM
		m_RoundEndCapOn = D_RoundEndCapOn
		m_OnlyLinesACADExportOn = D_OnlyLinesACADExportOn
		m_OnLoadAutoLimitsOn = D_OnLoadAutoLimitsOn
		'TextWidthToHeightFactor
		m_TextWidthToHeightFactor = D_TextWidthToHeightFactor
		m_TextInitWidth = D_TextInitWidth
		m_TextInitHeight = D_TextInitHeight
		m_XMLencoding = D_XMLencoding
		
		m_CrossHairOff = D_CrossHairOff
		m_ZoomFactor = D_ZoomFactor
		' Set from the literal 1, which has the same value as D_PltTextQuality.
		m_PltTextQuality = 1 ' 0 system font, -1 original font
		m_TextAlignWidth = D_TextAlignWidth
		m_VectorTextExportOn = D_VectorTextExportOn
		m_PrintAllBlackOn = D_PrintAllBlackOn
		m_ACADPaperSpaceOn = D_ACADPaperSpaceOn
		m_ShowRealPixelWidth = D_ShowRealPixelWidth
		m_MagnifyLensSize = D_MagnifyLensSize
		m_MagnifyScale = D_MagnifyScale
		m_MagnifyQualityScale = D_MagnifyQualityScale
		m_SelectTextDitherOn = D_SelectTextDitherOn
		m_CancelMulti = False
		m_PltVectorTextOn = D_PltVectorTextOn
		m_AutoOSnap = D_AutoOSnap
		m_AutoOSnapCircleRadiusInPixels = D_AutoOSnapCircleRadiusInPixels
		m_AutoOSnapApproachInPixels = D_AutoOSnapApproachInPixels
		m_DimUnitFormat = D_DimUnitFormat
		m_DimFractionalTick = D_DimFractionalTick
		m_DimAngularUnitFormat = D_DimAngularUnitFormat
		m_MouseIsBlocked = D_MouseIsBlocked
		m_DXFCurveArcOn = D_DXFCurveArcOn
		m_JPGCompressQuality = D_JPGCompressQuality
		m_ZoomMemoryOn = D_ZoomMemoryOn
		m_DXFAttribAsTextOn = D_DXFAttribAsTextOn
		m_DXFAttdefAsTextOn = D_DXFAttdefAsTextOn
		m_BackgroundPictureFile = D_BackgroundPictureFile
		m_BackgroundPictureAlignment = D_BackgroundPictureAlignment
		m_ComplexLineTypesSupport = D_ComplexLineTypesSupport
		m_ScaleSensitivity = D_ScaleSensitivity
		m_FixedDocumentTextSizeOn = D_FixedDocumentTextSizeOn
		m_VectorTextPresentationOn = D_VectorTextPresentationOn
		m_BackBitmapDrawingOn = D_BackBitmapDrawingOn
		m_TransparentSelectBoxOn = D_TransparentSelectBoxOn
		m_TransparentSelectBoxRGB = D_TransparentSelectBoxRGB
		m_TransparentSelectBoxOpacityPercentage = D_TransparentSelectBoxOpacityPercentage
		' Calls the D_TouchScreenOn function, so the default depends on the IsTablet result at
		' construction time.
		m_TouchScreenOn = D_TouchScreenOn
		m_SilenceOn = D_SilenceOn
		m_BackBitmapSize = D_BackBitmapSize
		m_CyrazoControlShrinkInvisibleOn = D_CyrazoControlShrinkInvisibleOn
		m_CurveArcOn = D_CurveArcOn
		m_AntiAliasingOn = D_AntiAliasingOn
		m_ArcSegmentsLength = D_ArcSegmentsLength
		m_MinCircleSectors = D_MinCircleSectors
		m_MaxCircleSectors = D_MaxCircleSectors
		
		CurveArcType = 2 ' 0: complex 1: control 2: multipage document
		m_FitOnResize = D_FitOnResize
		m_OpenGL = D_OpenGL
		
		m_TextExcessSpaceFactor = D_TextExcessSpaceFactor
		' The excess text background starts as the colour RGB builds from 255, 127 and 80; there
		' is no D_ constant or Def_ function for it.
		m_TextExcessBackgroundColor = RGB(255, 127, 80)
		m_SVGImportConvertToShapeOn = D_SVGImportConvertToShapeOn
		
		
		
		'Local arrays properties --------------------------------------------------------
		
		InitPalette()
		' The palette comes first so that later colour calls find m_MaxClr set; layers are not
		' built here and wait until a layer method first finds m_MaxLayer at 0.
		InitLineStyles()
		InitFonts()
	End Sub
	
	Public Function Def_LineStyleScale() As Single
		Def_LineStyleScale = 1
	End Function
	
	Public Function Def_TextScale() As Single
		Def_TextScale = 1
	End Function
	
	Public Function Def_FontNumber() As Short
		Def_FontNumber = 1
	End Function
	
	Public Function Def_PointRadius() As Single
		Def_PointRadius = 0.2
	End Function
	
	Public Function Def_ColorCrossHairIndex() As Short
		Def_ColorCrossHairIndex = D_ColorCrossHairIndex
	End Function
	
	Public Function Def_ColorSelectionIndex() As Short
		
		Def_ColorSelectionIndex = D_ColorSelectionIndex
	End Function
	
	Public Function Def_ColorBackgroundIndex() As Short
		Def_ColorBackgroundIndex = D_ColorBackgroundIndex
	End Function
	
	Public Function Def_ColorPenIndex() As Short
		Def_ColorPenIndex = D_ColorPenIndex
	End Function
	
	Public Function Def_ColorGridIndex() As Short
		Def_ColorGridIndex = D_ColorGridIndex
	End Function
	
	Public Function Def_WidthPen() As Short
		Def_WidthPen = D_WidthPen
	End Function
	
	Public Function Def_LineStyle() As Short
		Def_LineStyle = D_LineStyle
	End Function
	
	Public Function Def_PointStyle() As Short
		Def_PointStyle = D_PointStyle
	End Function
	
	Public Function Def_DividePointType() As Short
		Def_DividePointType = D_DividePointType
	End Function
	
	Public Function Def_Elevation3D() As Single
		Def_Elevation3D = D_Elevation3D
	End Function
	
	Public Function Def_Height3D() As Single
		Def_Height3D = D_Height3D
	End Function
	
	Public Function Def_SnapOn() As Boolean
		Def_SnapOn = D_SnapOn
	End Function
	
	Public Function Def_SnapStepX() As Single
		Def_SnapStepX = D_SnapStepX
	End Function
	
	Public Function Def_SnapStepY() As Single
		Def_SnapStepY = D_SnapStepY
	End Function
	
	Public Function Def_GridOn() As Boolean
		Def_GridOn = D_GridOn
	End Function
	
	Public Function Def_GridStepX() As Single
		Def_GridStepX = D_GridStepX
	End Function
	
	Public Function Def_GridStepY() As Single
		Def_GridStepY = D_GridStepY
	End Function
	
	Public Function Def_HatchDistance() As Single
		Def_HatchDistance = D_HatchDistance
	End Function
	
	Public Function Def_HatchAngle() As Single
		Def_HatchAngle = D_HatchAngle
	End Function
	
	Public Function Def_HatchInside() As Boolean
		Def_HatchInside = D_HatchInside
	End Function
	
	Public Function Def_HatchBorder() As Boolean
		Def_HatchBorder = D_HatchBorder
	End Function
	
	Public Function Def_HatchMask() As String
		Def_HatchMask = D_HatchMask
	End Function
	
	Public Function Def_MirrorStay() As Boolean
		Def_MirrorStay = D_MirrorStay
	End Function
	
	Public Function Def_SelectStay() As Boolean
		Def_SelectStay = D_SelectStay
	End Function
	
	Public Function Def_ScaleStay() As Boolean
		Def_ScaleStay = D_ScaleStay
	End Function
	
	Public Function Def_ScaleEqual() As Boolean
		Def_ScaleEqual = D_ScaleEqual
	End Function
	
	Public Function Def_RotateStay() As Boolean
		Def_RotateStay = D_RotateStay
	End Function
	
	Public Function Def_SelectCursorSize() As Short
		Def_SelectCursorSize = D_SelectCursorSize
	End Function
	
	Public Function Def_CrossCircleSize() As Short
		Def_CrossCircleSize = D_CrossCircleSize
	End Function
	
	Public Function Def_ScreenXFactor() As Single
		Def_ScreenXFactor = D_ScreenXFactor
	End Function
	
	Public Function Def_CircleSectors() As Short
		Def_CircleSectors = D_CircleSectors
	End Function
	
	Public Function Def_xMin() As Single
		Def_xMin = D_xMin
	End Function
	
	Public Function Def_yMin() As Single
		Def_yMin = D_yMin
	End Function
	
	Public Function Def_zMin() As Single
		Def_zMin = D_zMin
	End Function
	
	Public Function Def_xMax() As Single
		Def_xMax = D_xMax
	End Function
	
	Public Function Def_yMax() As Single
		Def_yMax = D_yMax
	End Function
	
	Public Function Def_zMax() As Single
		Def_zMax = D_zMax
	End Function
	
	Public Function Def_DownLeftFactor() As Single
		Def_DownLeftFactor = D_DownLeftFactor
	End Function
	
	Public Function Def_UpRightFactor() As Single
		Def_UpRightFactor = D_UpRightFactor
	End Function
	
	Public Function Def_WallWidth() As Single
		Def_WallWidth = D_WallWidth
	End Function
	
	Public Function Def_CopyInOutWidth() As Single
		Def_CopyInOutWidth = D_CopyInOutWidth
	End Function
	
	''' <summary>
	''' Copies the current pen settings into the caller's variables; every value is read through its
	''' property getter.
	''' </summary>
	Public Sub ReadPenProperties(ByRef GrClr As Short, ByRef GrPax As Short, ByRef GrStyle As Short, ByRef GrSthZ1 As Single, ByRef GrSthZ2 As Single, ByRef GrTxtSt As Short, ByRef GrtxtScl As Single, ByRef LtypeScl As Single, ByRef GrPtype As Short)
		
		GrClr = ColorPenIndex
		GrPax = WidthPen
		GrStyle = LineStyle
		GrSthZ1 = Elevation3D
		GrSthZ2 = Height3D
		GrTxtSt = FontNumber
		GrtxtScl = TextScale
		LtypeScl = LineStyleScale
		GrPtype = PointStyle
	End Sub
	
	''' <summary>
	''' Copies current settings into the caller's flat parameters, turning SnapOn, GridOn,
	''' HatchInside, HatchBorder, ScaleEqual and SelectStay into 1 or 0.
	''' </summary>
	Public Sub ReadCyrazoProperties(ByRef Stclr As Short, ByRef SelClr As Short, ByRef BakRnd As Short, ByRef GrClr As Short, ByRef viewcl As Short, ByRef GridClr As Short, ByRef GrPax As Short, ByRef GrStyle As Short, ByRef GrSthZ1 As Single, ByRef GrSthZ2 As Single, ByRef iSnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef iGridOn As Short, ByRef GridDX As Single, ByRef GridDY As Single, ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef DSclEqu As Short, ByRef DivGrStyle As Short, ByRef horind As Single, ByRef selectw As Short, ByRef ZoomUndoOn As Short, ByRef FastTextOn As Short, ByRef ArcPoints As Single, ByRef Arrdst As Single, ByRef CpWall As Single, ByRef kWallWidth As Single, ByRef GrTxtSt As Short, ByRef GrtxtScl As Single, ByRef LtypeScl As Single, ByRef GrPtype As Short, ByRef SlPointW As Single, ByRef SelStay As Short, ByRef IconExpain As Short)
		
		Stclr = ColorCrossHairIndex
		SelClr = ColorSelectionIndex
		BakRnd = ColorBackgroundIndex
		GrClr = ColorPenIndex
		GridClr = ColorGridIndex
		
		GrPax = WidthPen
		GrStyle = LineStyle
		GrSthZ1 = Elevation3D
		GrSthZ2 = Height3D
		If SnapOn Then
			iSnapOn = 1
		Else
			iSnapOn = 0
		End If
		GridMdx = SnapStepX
		GridMdy = SnapStepY
		
		If GridOn Then
			iGridOn = 1
		Else
			iGridOn = 0
		End If
		GridDX = GridStepX
		
		GridDY = GridStepY
		
		Hdist = HatchDistance
		Htheta = HatchAngle
		If HatchInside Then
			Hin = 1
		Else
			Hin = 0
		End If
		If HatchBorder Then
			Hbrd = 1
		Else
			Hbrd = 0
		End If
		HMask = HatchMask
		If ScaleEqual Then
			DSclEqu = 1
		Else
			DSclEqu = 0
		End If
		
		DivGrStyle = DividePointType
		
		
		horind = ScreenXFactor
		' The SelectCursorSize getter runs CheckSelectCursorSize, and the CircleSectors read below
		' runs CheckCrossCircleSize; on the first call both still do nothing because fStart is set
		' only at the end.
		selectw = SelectCursorSize
		
		If TouchScreenOn Then
			' On a touch screen the reported select width is doubled, so a cursor size of 10 is
			' returned as 20 while the stored size stays 10.
			selectw = selectw * 2
		End If
		
		ArcPoints = CircleSectors
		CpWall = CopyInOutWidth
		kWallWidth = WallWidth
		GrTxtSt = FontNumber
		GrtxtScl = TextScale
		LtypeScl = LineStyleScale
		GrPtype = PointStyle
		SlPointW = PointRadius
		Arrdst = DimDist
		If SelectStay Then
			SelStay = 1
		Else
			SelStay = 0
		End If
		
		' These three outputs are fixed values and do not come from any property.
		viewcl = 255
		
		IconExpain = 1
		ZoomUndoOn = 0
		FastTextOn = pFastTextOn
		
		' From here on CheckCrossCircleSize and CheckSelectCursorSize clamp against ScaleWidth and
		' ScaleHeight, and the change flag starts out cleared.
		fStart = True
		PropertyChange = False
	End Sub
	
	''' <summary>
	''' Stores a subset of the settings back through the property setters, so each value is
	''' range-checked and GridOn can erase zoom files; only the value 1 counts as on for the flag
	''' parameters.
	''' </summary>
	Public Sub WriteCyrazoProperties(ByRef iSnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef iGridOn As Short, ByRef GridDX As Single, ByRef GridDY As Single, ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef DSclEqu As Short, ByRef Arrdst As Single, ByRef CpWall As Single, ByRef kWallWidth As Single)
		
		If iSnapOn = 1 Then
			SnapOn = True
		Else
			SnapOn = False
		End If
		SnapStepX = GridMdx
		SnapStepY = GridMdy
		
		If iGridOn = 1 Then
			' GridOn is assigned before the steps, so GridDX and GridDY assigned afterwards
			' replace the step of 1 that GridOn fills in for a zero step; SnapOn and its steps
			' follow the same order.
			GridOn = True
		Else
			GridOn = False
		End If
		GridStepX = GridDX
		GridStepY = GridDY
		
		HatchDistance = Hdist
		HatchAngle = Htheta
		HatchMask = HMask
		If Hin = 1 Then
			HatchInside = True
		Else
			HatchInside = False
		End If
		If Hbrd = 1 Then
			HatchBorder = True
		Else
			HatchBorder = False
		End If
		
		If DSclEqu = 1 Then
			ScaleEqual = True
		Else
			ScaleEqual = False
		End If
		CopyInOutWidth = CpWall
		WallWidth = kWallWidth
		DimDist = Arrdst
	End Sub
End Class

' Holds one editor's drawing settings in memory: colors, pen and point styles, snap and grid,
' hatching, dimensioning, printing, fonts, cursor sizes, a color palette, a table of named line
' styles and a table of per-slot fonts. New computes the region-color and cursor defaults that
' cannot be constants, then InitProperties copies the D_ defaults into the m_ fields and rebuilds
' the palette, line-style and font tables. Most properties are plain get/set pairs, but numeric
' setters clamp, wrap or substitute defaults for out-of-range input, and the Def_ functions return
' those defaults so callers can reset single values. ReadCyrazoProperties and
' WriteCyrazoProperties exchange a subset of settings with a caller through ByRef parameters, and
' the first of them sets fStart, which arms the screen-size clamping in CheckCrossCircleSize and
' CheckSelectCursorSize. Line-style edits are pushed out through RefreshLineStylesData to
' SetLineStylesData, and each table is built lazily when its count is still zero.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Namespace avDxfIn
<System.Runtime.InteropServices.ProgId("cProp_NET.cProp")> _
Public Class cProp
    ''' <summary>
    ''' Smallest upper palette index that SetPalette accepts, so a palette it takes always has at
    ''' least D_MaxClr + 1 = 16 entries.
    ''' </summary>
    Const D_MaxClr As Short = 15
    Const D_MaxLineStyles As Short = 1
    ''' <summary>
    ''' Cached index returned by avIndex; zero counts as unset, and the avIndex getter then fills it
    ''' from o_index.
    ''' </summary>
    Private m_Index As Int32
    '=========================================================================
    ' Variables
    Private fStart As Boolean
    ''' <summary>
    ''' Highest valid index into ColorPalette, taken from GetDefaultColors or from the bound of an
    ''' array given to SetPalette. The color setters wrap indices above it modulo m_MaxClr + 1, and
    ''' a value of zero makes the palette functions call InitPalette before reading.
    ''' </summary>
    Private m_MaxClr As Short
    ''' <summary>
    ''' Number of styles in sLineStylesSet, which is used from slot 1 to this value. Zero is the
    ''' "not built" marker: the public line-style accessors check it and call InitLineStyles before
    ''' touching the table.
    ''' </summary>
    Private m_MaxLineStyles As Short
    Private m_CrossHairColor As Short
    Const D_CrossHairColor As Short = 14
    Private m_CrossHairStyle As Int32
    Const D_CrossHairStyle As Int32 = 0
    Private m_ColorSelectCursor As Short
    Const D_ColorSelectCursor As Short = 1
    Private m_ColorBackround As Short
    Const D_ColorBackround As Short = 15
    Private m_ColorPen As Short
    Const D_ColorPen As Short = 0
    Private m_ColorGrid As Short
    Const D_ColorGrid As Short = 7
    ''' <summary>
    ''' Line-style definition strings, one per slot from 1 to m_MaxLineStyles, with slot 0 skipped
    ''' by every loop here; each begins with the style name, as the built-in set in InitLineStyles
    ''' shows, and is split by GetLineStyleName and AnalyzeLineStyle.
    ''' </summary>
    Private sLineStylesSet() As String
    ''' <summary>
    ''' OLE color integers indexed 0 to m_MaxClr; GetPalColor and GetRealPalColor read it, and
    ''' SetPalColor and SetPalette write it.
    ''' </summary>
    Private ColorPalette() As Int32

    ''' <summary>
    ''' Slots 1 to m_MaxFont are used; a slot holding Nothing follows the current FontName when read
    ''' through GetFontName.
    ''' </summary>
    Private m_Fonts() As String 'Font names
    ''' <summary>
    ''' Charset per font slot, parallel to m_Fonts; -1 marks a slot that follows the current
    ''' FontCharset, as GetFontName and SetFontName treat it.
    ''' </summary>
    Private m_FontsSet() As Int32 'Font Set (charset)

    'Structure Properties
    Private m_WidthPen As Short 'середина неразрывной линии
    Const D_WidthPen As Short = 1
    Private m_LineType As Short 'стиль линии
    Const D_LineType As Short = 0
    Private m_PointType As Short 'стиль точки
    Const D_PointType As Short = 0
    Private m_DividePointType As Short 'стиль середины точки
    Const D_DividePointType As Short = 1
    Private m_PointRadius As Single   'полуш. делительных точек
    Const D_PointRadius As Single = 0.2
    Private m_Elevation3D As Single
    Const D_Elevation3D As Single = 0
    Private m_Height3D As Single
    Const D_Height3D As Single = 3.1
    Private m_SnapOn As Boolean
    Const D_SnapOn As Boolean = False
    Private m_SnapStepX As Single
    Const D_SnapStepX As Single = 0
    Private m_SnapStepY As Single
    Const D_SnapStepY As Single = 0
    Private m_GridOn As Boolean
    Const D_GridOn As Boolean = False
    Private m_GridStepX As Single
    Const D_GridStepX As Single = 0
    Private m_GridStepY As Single
    Const D_GridStepY As Single = 0
    Private m_GridLinesOn As Boolean
    Const D_GridLinesOn As Boolean = True
    Private m_HatchDistance As Single
    Const D_HatchDistance As Single = 0.25
    Private m_HatchAngle As Single
    Const D_HatchAngle As Single = 0
    Private m_HatchInside As Boolean
    Const D_HatchInside As Boolean = True
    Private m_HatchBorder As Boolean
    Const D_HatchBorder As Boolean = False
    Private m_HatchMask As String
    Const D_HatchMask As String = Nothing
    Private m_MirrorStay As Boolean
    Const D_MirrorStay As Boolean = True
    Private m_SelectStay As Boolean
    Const D_SelectStay As Boolean = True
    Private m_ScaleStay As Boolean
    Const D_ScaleStay As Boolean = False
    Private m_ScaleEqual As Boolean
    Const D_ScaleEqual As Boolean = True
    Private m_RotateStay As Boolean
    Const D_RotateStay As Boolean = False

    'Window's screen parameters
    Private m_SelectCursorSize As Short 'pixels
    ''' <summary>
    ''' The SelectCursorSize setter accepts only 6 to 64, so assigning this default of 5 falls
    ''' outside the range and is replaced by D_SelectCursorSize, which is 5 again; the default
    ''' therefore survives the check.
    ''' </summary>
    Const D_SelectCursorSize As Short = 5
    Private m_CrossCircleSize As Short 'pixels
    Const D_CrossCircleSize As Short = 3
    Private m_ScreenXFactor As Single
    Const D_ScreenXFactor As Single = 1
    Private m_CircleSectors As Short
    Const D_CircleSectors As Short = 72

    Private m_xMin As Single
    Const D_xMin As Single = -5
    Private m_yMin As Single
    Const D_yMin As Single = -5
    Private m_zMin As Single
    Const D_zMin As Single = 0

    Private m_xMax As Single
    Const D_xMax As Single = 20
    Private m_yMax As Single
    Const D_yMax As Single = 20
    Private m_zMax As Single
    Const D_zMax As Single = 0

    Private m_DownLeftFactor As Single
    Const D_DownLeftFactor As Single = 0.25
    Private m_UpRightFactor As Single
    Const D_UpRightFactor As Single = 0.25

    Private m_WallWidth As Single 'width of the default wall
    Const D_WallWidth As Single = 0.2
    Private m_CopyInOutWidth As Single 'default width of the copy-in copy-out wall
    Const D_CopyInOutWidth As Single = 0.2

    Private m_TextFont As Short   'Default font for generating text objects
    Const D_TextFont As Short = 1
    Private m_TextScale As Single    'Default font scale for generating text objects
    Const D_TextScale As Single = 1

    Private m_LineStyleScale As Single       'длина эл-та наружной линии
    Const D_LineStyleScale As Single = 1

    ''' <summary>
    ''' No setter in this class raises it; it is written only through PropertyChange.
    ''' GetPropertyChange and ReadCyrazoProperties clear it.
    ''' </summary>
    Private m_PropertyChange As Boolean                        'flag of the property's change state
    Private m_SaveOnExit As Boolean
    Const D_SaveOnExit As Boolean = False
    '---------------------------------
    'DimStyle:
    Private m_DimScale As Single
    Const D_DimScale As Single = 1.0
    Private m_DimDist As Single                'Dimension distance setting
    Const D_DimDist As Single = 1.0
    Private m_DimTextAbove As Boolean
    Const D_DimTextAbove As Boolean = False
    Private m_DimTextHorizontal As Boolean
    Const D_DimTextHorizontal As Boolean = False
    Private m_DimArrowSize As Single
    Const D_DimArrowSize As Single = 0.2
    Private m_DimTickSize As Single
    Const D_DimTickSize As Single = 0.1
    Private m_DimOutExtLines As Single
    Const D_DimOutExtLines As Single = 0.1
    Private m_DimInExtLines As Single
    Const D_DimInExtLines As Single = 0.2
    Private m_DimTextFont As Short
    Const D_DimTextFont As Short = 1
    Private m_DimTextScale As Single
    Const D_DimTextScale As Single = 1.0
    Private m_DimDecimal As Short
    Const D_DimDecimal As Short = 2
    Private m_DimDefText As String
    Const D_DimDefText As String = "m"
    Private m_DimFactor As Single
    Const D_DimFactor As Single = 1.0
    Private m_DimArrowType As Short
    Const D_DimArrowType As Short = 0
    Private m_AngleDefText As String
    Const D_AngleDefText As String = Nothing
    Private m_AngleFactor As Single
    Const D_AngleFactor As Single = 1.0
    '------------------------------------------------
    'PrintLayoutInfo:
    Private m_PrintUnit_MM As Single    'Print Equiv. of DrawingUnit, in mm
    Const D_PrintUnit_MM As Single = 1
    Private m_PrintLandScapeOn As Boolean 'Landscape or portrait page print
    Const D_PrintLandScapeOn As Boolean = False
    Private m_PrintFactorX As Single      'Printing area ratio along Screen X
    Const D_PrintFactorX As Single = 1
    Private m_PrintFactorY As Single      'Printing area ratio along Screen Y
    Const D_PrintFactorY As Single = 1
    Private m_PrintAllOn As Boolean       'Print Drawing area 1:1 or All sheet print
    Const D_PrintAllOn As Boolean = False
    Private m_PrintPaperX_MM As Single 'Target sheet width along X in mm
    Const D_PrintPaperX_MM As Single = 196
    Private m_PrintPaperY_MM As Single 'Target sheet length along Y in mm
    Const D_PrintPaperY_MM As Single = 274
    '------------------------------------------------
    Private m_PrintPaperMarginXY_MM As Single 'Default margin of the target sheet
    Const D_PrintPaperMarginXY_MM As Single = 5
    Private m_AutoRedraw As Boolean
    Const D_AutoRedraw As Boolean = True
    Private m_SelectEnabled As Boolean
    Const D_SelectEnabled As Boolean = True
    Private m_DialogEnabled As Boolean
    Const D_DialogEnabled As Boolean = True
    Private m_LayerPen As Short
    Const D_LayerPen As Short = 0
    'Editor Font params:
    Private m_Language As Int32
    Const D_Language As Int32 = 30
    Private m_FontBold As Boolean
    Const D_FontBold As Boolean = False
    Private m_FontItalic As Boolean
    Const D_FontItalic As Boolean = False
    Private m_FontStrikethrough As Boolean
    Const D_FontStrikethrough As Boolean = False
    Private m_FontUnderline As Boolean
    Const D_FontUnderline As Boolean = False
    Private m_FontName As String
    Const D_FontName As String = "Arial"
    Private m_FontCharset As Int32
    Const D_FontCharset As Int32 = 161 'default charset - Greek (161)
    Private m_FontSize As Int32
    Const D_FontSize As Int32 = 8
    Private m_WinFontsEnabled As Boolean
    Const D_WinFontsEnabled As Boolean = True
    Const D_MaxFonts As Short = 255
    ''' <summary>
    ''' Slot count InitFonts creates; SetFonts applies the same lower bound through the literal 8.
    ''' </summary>
    Const D_MinFonts As Short = 8
    ''' <summary>
    ''' Highest used slot in m_Fonts and m_FontsSet; it stays zero until InitFonts or SetFonts runs,
    ''' and the font accessors call InitFonts first when they find zero.
    ''' </summary>
    Private m_MaxFont As Short

    Private m_ScaleWidth As Int32
    Private m_ScaleHeight As Int32
    ''' <summary>
    ''' Stored as an OLE color integer that the BackColor property converts to and from
    ''' System.Drawing.Color. InitProperties does not set it, so until BackColor is assigned it
    ''' reads as OLE 0, which is black.
    ''' </summary>
    Private m_BackColor As Int32                     'Default background color
    ''' <summary>
    ''' Fill description passed as a unit by SetFillType, GetFillType and GetDefFillType. iType is a
    ''' Byte, so the Short handed to SetFillType must lie in 0 to 255 or the narrowing conversion
    ''' raises an overflow error.
    ''' </summary>
    Private Structure Fill_t
        Public iType As Byte              'тип заполнения
        Public lHatchIndex As Int32       'индекс штриховки
        Public iInForeColor As Short      'внутренний цвет
        Public iInBackColor As Short      'фоновый цвет
        Public sPattern As String         'имя шаблона сетки заполнения
        Public zOrder As Int32            'порядок отображения
        Public lFlags As Int32
    End Structure
    Private m_FillType As Fill_t         'вид заполнения контуров
    ''' <summary>
    ''' Default fill, held in a field because a Structure cannot be declared Const; InitProperties
    ''' zeroes each member and GetDefFillType reports it.
    ''' </summary>
    Private D_FillType As Fill_t         'вид заполнения контуров

    Private m_ShapeZorderOn As Boolean
    Const D_ShapeZorderOn As Boolean = True

    Private m_SelectInsideShapeOn As Boolean
    Const D_SelectInsideShapeOn As Boolean = False

    Private m_SelectRegionOn As Boolean
    Const D_SelectRegionOn As Boolean = True

    Private m_RegionMarkWidth As Int32
    Const D_RegionMarkWidth As Int32 = 5

    Private m_RegionColor As Int32
    ''' <summary>
    ''' Computed at run time rather than constant: New stores the OLE value of Color.Blue here
    ''' before InitProperties copies it into m_RegionColor, so that order in New must be kept.
    ''' </summary>
    Private D_RegionColor As Int32

    Private m_RegionBoundingBoxOn As Boolean
    Const D_RegionBoundingBoxOn As Boolean = True

    Private m_DXFExportFile As String
    Const D_DXFExportFile As String = Nothing

    Private m_AnimationOn As Boolean
    Const D_AnimationOn As Boolean = True

    Private m_AnimationInterVal As Int32
    Const D_AnimationInterVal As Int32 = 10

    Private m_CyrazoBackWMF As String
    Const D_CyrazoBackWMF As String = Nothing


    Private m_PatternsOn As Boolean
    Const D_PatternsOn As Boolean = True

    Private m_CheckBakColorOn As Boolean
    Const D_CheckBakColorOn As Boolean = True

    Private m_ShowFixedSizeText As Int32
    Const D_ShowFixedSizeText As Int32 = 0
    Private m_SelectCursorHideOn As Boolean
    Const D_SelectCursorHideOn As Boolean = False

    Private m_SelectCursorMousePointer As System.Windows.Forms.Cursor
    ''' <summary>
    ''' Set to Cursors.Default in New before InitProperties copies it into
    ''' m_SelectCursorMousePointer, like D_RegionColor.
    ''' </summary>
    Private D_SelectCursorMousePointer As System.Windows.Forms.Cursor

    Private m_SelectCursorFile As String
    Const D_SelectCursorFile As String = Nothing

    Property SelectCursorFile() As String
        Get
            SelectCursorFile = m_SelectCursorFile
        End Get
        Set(ByVal Value As String)
            m_SelectCursorFile = Value
        End Set
    End Property
    Property SelectCursorMousePointer() As System.Windows.Forms.Cursor
        Get
            SelectCursorMousePointer = m_SelectCursorMousePointer
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            m_SelectCursorMousePointer = Value
        End Set
    End Property

    Property SelectCursorHideOn() As Boolean
        Get
            SelectCursorHideOn = m_SelectCursorHideOn
        End Get
        Set(ByVal Value As Boolean)
            m_SelectCursorHideOn = Value
        End Set
    End Property

    Property ShowFixedSizeText() As Int32
        Get
            ShowFixedSizeText = m_ShowFixedSizeText
        End Get
        Set(ByVal Value As Int32)
            m_ShowFixedSizeText = Value
        End Set
    End Property

    Property CheckBakColorOn() As Boolean
        Get
            CheckBakColorOn = m_CheckBakColorOn
        End Get
        Set(ByVal Value As Boolean)
            m_CheckBakColorOn = Value
        End Set
    End Property

    Property PatternsOn() As Boolean
        Get
            PatternsOn = m_PatternsOn
        End Get
        Set(ByVal Value As Boolean)
            m_PatternsOn = Value
        End Set
    End Property

    Property AnimationInterVal() As Int32
        Get
            AnimationInterVal = m_AnimationInterVal
        End Get
        Set(ByVal Value As Int32)
            m_AnimationInterVal = Value
        End Set
    End Property

    Property CyrazoBackWMF() As String
        Get
            CyrazoBackWMF = m_CyrazoBackWMF
        End Get
        Set(ByVal Value As String)
            m_CyrazoBackWMF = Value
        End Set
    End Property

    Property AnimationOn() As Boolean
        Get
            AnimationOn = m_AnimationOn
        End Get
        Set(ByVal Value As Boolean)
            m_AnimationOn = Value
        End Set
    End Property

    Property DXFExportFile() As String
        Get
            DXFExportFile = m_DXFExportFile
        End Get
        Set(ByVal Value As String)
            m_DXFExportFile = Value
        End Set
    End Property

    Property avIndex() As Int32
        Get
            ' A stored 0 is treated as unset and replaced with o_index on the next read, so 0
            ' cannot be kept as an index unless o_index itself is 0.
            If m_Index = 0 Then
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Int32)
            m_Index = Value
        End Set
    End Property

    Property RegionBoundingBoxOn() As Boolean
        Get
            RegionBoundingBoxOn = m_RegionBoundingBoxOn
        End Get
        Set(ByVal Value As Boolean)
            m_RegionBoundingBoxOn = Value
        End Set
    End Property

    Property RegionColor() As Int32
        Get
            RegionColor = m_RegionColor
        End Get
        Set(ByVal Value As Int32)
            m_RegionColor = Value
        End Set
    End Property

    Property RegionMarkWidth() As Int32
        Get
            RegionMarkWidth = m_RegionMarkWidth
        End Get
        Set(ByVal Value As Int32)
            m_RegionMarkWidth = Value
        End Set
    End Property

    Property SelectInsideShapeOn() As Boolean
        Get
            SelectInsideShapeOn = m_SelectInsideShapeOn
        End Get
        Set(ByVal Value As Boolean)
            m_SelectInsideShapeOn = Value
        End Set
    End Property

    Property SelectRegionOn() As Boolean
        Get
            SelectRegionOn = m_SelectRegionOn
        End Get
        Set(ByVal Value As Boolean)
            m_SelectRegionOn = Value
        End Set
    End Property

    Property ShapeZorderOn() As Boolean 'shape zorder mode
        Get
            ShapeZorderOn = m_ShapeZorderOn
        End Get
        Set(ByVal Value As Boolean)
            m_ShapeZorderOn = Value
        End Set
    End Property

    Property BackColor() As System.Drawing.Color
        Get
            ' Both directions go through an OLE integer, so the alpha channel is not kept: a
            ' semi-transparent color assigned here reads back without its transparency.
            BackColor = System.Drawing.ColorTranslator.FromOle(m_BackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_BackColor = System.Drawing.ColorTranslator.ToOle(Value)
        End Set
    End Property
    'Screen Width(pixels) ***
    Property ScaleWidth() As Int32
        Get
            ScaleWidth = m_ScaleWidth
        End Get
        Set(ByVal Value As Int32)
            m_ScaleWidth = Value
        End Set
    End Property
    'Screen Height(pixels) ***
    Property ScaleHeight() As Int32
        Get
            ScaleHeight = m_ScaleHeight
        End Get
        Set(ByVal Value As Int32)
            m_ScaleHeight = Value
        End Set
    End Property
    'Windows fonts enabled
    Property WinFontsEnabled() As Boolean
        Get
            WinFontsEnabled = m_WinFontsEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_WinFontsEnabled = Value
        End Set
    End Property
    'FontSize
    Property FontSize() As Int32
        Get
            FontSize = m_FontSize
        End Get
        Set(ByVal Value As Int32)
            m_FontSize = Value
        End Set
    End Property
    'FontCharset
    Property FontCharset() As Int32
        Get
            FontCharset = m_FontCharset
        End Get
        Set(ByVal Value As Int32)
            m_FontCharset = Value
        End Set
    End Property
    'FontName
    Property FontName() As String
        Get
            FontName = m_FontName
        End Get
        Set(ByVal Value As String)
            m_FontName = Value
        End Set
    End Property
    'FontUnderline
    Property FontUnderline() As Boolean
        Get
            FontUnderline = m_FontUnderline
        End Get
        Set(ByVal Value As Boolean)
            m_FontUnderline = Value
        End Set
    End Property
    'FontStrikethrough
    Property FontStrikethrough() As Boolean
        Get
            FontStrikethrough = m_FontStrikethrough
        End Get
        Set(ByVal Value As Boolean)
            m_FontStrikethrough = Value
        End Set
    End Property
    'FontItalic
    Property FontItalic() As Boolean
        Get
            FontItalic = m_FontItalic
        End Get
        Set(ByVal Value As Boolean)
            m_FontItalic = Value
        End Set
    End Property
    'FontBold
    Property FontBold() As Boolean
        Get
            FontBold = m_FontBold
        End Get
        Set(ByVal Value As Boolean)
            m_FontBold = Value
        End Set
    End Property
    'Language
    Property Language() As Int32
        Get
            Language = m_Language
        End Get
        Set(ByVal Value As Int32)
            m_Language = Value
        End Set
    End Property
    'LayerPen
    Property LayerPen() As Short
        Get
            LayerPen = m_LayerPen
        End Get
        Set(ByVal Value As Short)
            m_LayerPen = Value
        End Set
    End Property
    'DialogEnabled
    Property DialogEnabled() As Boolean
        Get
            DialogEnabled = m_DialogEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_DialogEnabled = Value
        End Set
    End Property
    'SelectEnabled
    Property SelectEnabled() As Boolean
        Get
            SelectEnabled = m_SelectEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_SelectEnabled = Value
        End Set
    End Property
    'AutoRedraw
    Property AutoRedraw() As Boolean
        Get
            AutoRedraw = m_AutoRedraw
        End Get
        Set(ByVal Value As Boolean)
            m_AutoRedraw = Value
        End Set
    End Property

    'Default margin of the target sheet
    Property PrintPaperMarginXY_MM() As Single
        Get
            PrintPaperMarginXY_MM = m_PrintPaperMarginXY_MM
        End Get
        Set(ByVal Value As Single)
            ' Zero or negative margins are not stored; they fall back to the 5 mm default, so
            ' assigning -1 leaves 5.
            If Value <= 0 Then
                m_PrintPaperMarginXY_MM = D_PrintPaperMarginXY_MM
            Else
                m_PrintPaperMarginXY_MM = Value
            End If
        End Set
    End Property
    'Target sheet width along X in mm
    Property PrintPaperX_MM() As Single
        Get
            PrintPaperX_MM = m_PrintPaperX_MM
        End Get
        Set(ByVal Value As Single)
            ' A width of 0 or less falls back to D_PrintPaperX_MM, so assigning 0 stores 196.
            If Value <= 0 Then
                m_PrintPaperX_MM = D_PrintPaperX_MM
            Else
                m_PrintPaperX_MM = Value
            End If
        End Set
    End Property
    'Target sheet length along Y in mm
    Property PrintPaperY_MM() As Single
        Get
            PrintPaperY_MM = m_PrintPaperY_MM
        End Get
        Set(ByVal Value As Single)
            ' Same rule as the width: a length of 0 or less stores D_PrintPaperY_MM, 274.
            If Value <= 0 Then
                m_PrintPaperY_MM = D_PrintPaperY_MM
            Else
                m_PrintPaperY_MM = Value
            End If
        End Set
    End Property
    'Print Drawing area 1:1 (False) or All sheet print (True)
    Property PrintAllOn() As Boolean
        Get
            PrintAllOn = m_PrintAllOn
        End Get
        Set(ByVal Value As Boolean)
            m_PrintAllOn = Value
        End Set
    End Property
    'Printing area ratio along Screen Y
    Property PrintFactorY() As Single
        Get
            PrintFactorY = m_PrintFactorY
        End Get
        Set(ByVal Value As Single)
            ' A ratio of 0 or less would collapse or flip the print area, so it is replaced with
            ' 1.0, the same value as D_PrintFactorY.
            If Value <= 0 Then
                m_PrintFactorY = 1.0#
            Else
                m_PrintFactorY = Value
            End If
        End Set
    End Property
    'Printing area ratio along Screen X
    Property PrintFactorX() As Single
        Get
            PrintFactorX = m_PrintFactorX
        End Get
        Set(ByVal Value As Single)
            ' Same guard as PrintFactorY: 0 or less becomes 1.0.
            If Value <= 0 Then
                m_PrintFactorX = 1.0#
            Else
                m_PrintFactorX = Value
            End If
        End Set
    End Property
    'Landscape (True) or portrait (False) page print
    Property PrintLandScapeOn() As Boolean
        Get
            PrintLandScapeOn = m_PrintLandScapeOn
        End Get
        Set(ByVal Value As Boolean)
            m_PrintLandScapeOn = Value
        End Set
    End Property
    'Print Equivalent of DrawingUnit, in mm
    Property PrintUnit_MM() As Single
        Get
            PrintUnit_MM = m_PrintUnit_MM
        End Get
        Set(ByVal Value As Single)
            ' A unit of 0 or less becomes 1.0 mm, the same as D_PrintUnit_MM, so the unit used for
            ' printing is always positive.
            If Value <= 0 Then
                m_PrintUnit_MM = 1.0#
            Else
                m_PrintUnit_MM = Value
            End If
        End Set

    End Property
    'Dimension's setting
    'DimArrowType
    Property DimArrowType() As Short
        Get
            DimArrowType = m_DimArrowType
        End Get
        Set(ByVal Value As Short)
            ' Only 0, 1 and 2 are kept; any other value, for example 3 or -1, silently becomes 0,
            ' the default, rather than raising an error.
            If (Value < 0) Or (Value > 2) Then
                m_DimArrowType = 0
            Else
                m_DimArrowType = Value
            End If
        End Set
    End Property
    'angular factor
    Property AngleFactor() As Single
        Get
            AngleFactor = m_AngleFactor
        End Get
        Set(ByVal Value As Single)
            m_AngleFactor = Value
        End Set
    End Property
    'default text to display angular label
    Property AngleDefText() As String
        Get
            AngleDefText = m_AngleDefText
        End Get
        Set(ByVal Value As String)
            m_AngleDefText = Value
        End Set
    End Property
    'Dimension factor
    Property DimFactor() As Single
        Get
            DimFactor = m_DimFactor
        End Get
        Set(ByVal Value As Single)
            m_DimFactor = Value
        End Set
    End Property
    'Default settings for dimension
    Property DimDefText() As String
        Get
            DimDefText = m_DimDefText
        End Get
        Set(ByVal Value As String)
            m_DimDefText = Value
        End Set
    End Property
    'Default settings for dimension
    Property DimDecimal() As Short
        Get
            DimDecimal = m_DimDecimal
        End Get
        Set(ByVal Value As Short)
            m_DimDecimal = Value
        End Set
    End Property
    'Dimension's text scale
    Property DimTextScale() As Single
        Get
            DimTextScale = m_DimTextScale
        End Get
        Set(ByVal Value As Single)
            m_DimTextScale = Value
        End Set
    End Property
    'Dimension's text fonttype
    Property DimTextFont() As Short
        Get
            DimTextFont = m_DimTextFont
        End Get
        Set(ByVal Value As Short)
            m_DimTextFont = Value
        End Set
    End Property
    'DimInExtLines
    Property DimInExtLines() As Single
        Get
            DimInExtLines = m_DimInExtLines
        End Get
        Set(ByVal Value As Single)
            m_DimInExtLines = Value
        End Set
    End Property
    'DimOutExtLines
    Property DimOutExtLines() As Single
        Get
            DimOutExtLines = m_DimOutExtLines
        End Get
        Set(ByVal Value As Single)
            m_DimOutExtLines = Value
        End Set
    End Property
    'DimTickSize
    Property DimTickSize() As Single
        Get
            DimTickSize = m_DimTickSize
        End Get
        Set(ByVal Value As Single)
            m_DimTickSize = Value
        End Set
    End Property
    'DimArrowSize
    Property DimArrowSize() As Single
        Get
            DimArrowSize = m_DimArrowSize
        End Get
        Set(ByVal Value As Single)
            m_DimArrowSize = Value
        End Set
    End Property
    'Dimension's text orientation
    Property DimTextHorizontal() As Boolean
        Get
            DimTextHorizontal = m_DimTextHorizontal
        End Get
        Set(ByVal Value As Boolean)
            m_DimTextHorizontal = Value
        End Set
    End Property
    'Dimension's text alignment
    Property DimTextAbove() As Boolean
        Get
            DimTextAbove = m_DimTextAbove
        End Get
        Set(ByVal Value As Boolean)
            m_DimTextAbove = Value
        End Set
    End Property
    'default dimension distance setting
    Property DimDist() As Single
        Get
            DimDist = m_DimDist
        End Get
        Set(ByVal Value As Single)
            m_DimDist = Value
        End Set
    End Property
    'global DimScale
    Property DimScale() As Single
        Get
            DimScale = m_DimScale
        End Get
        Set(ByVal Value As Single)
            m_DimScale = Value
        End Set
    End Property
    'flag of the system's state
    Property SaveOnExit() As Boolean
        Get
            SaveOnExit = m_SaveOnExit
        End Get
        Set(ByVal Value As Boolean)
            m_SaveOnExit = Value
        End Set
    End Property
    'flag of the property's change state
    Property PropertyChange() As Boolean
        Get
            PropertyChange = m_PropertyChange
        End Get
        Set(ByVal Value As Boolean)
            m_PropertyChange = Value
        End Set
    End Property
    'line style's scale
    Property LineStyleScale() As Single
        Get
            LineStyleScale = m_LineStyleScale
        End Get
        Set(ByVal Value As Single)
            ' Only an exact 0 is replaced with 1; a negative scale such as -2 is stored unchanged.
            If Value = 0 Then
                m_LineStyleScale = 1
            Else
                m_LineStyleScale = Value
            End If
        End Set
    End Property
    'default font scale for generating text objects
    Property TextScale() As Single
        Get
            TextScale = m_TextScale
        End Get
        Set(ByVal Value As Single)
            ' As with LineStyleScale, only 0 becomes 1 and negative scales pass through.
            If Value = 0 Then
                m_TextScale = 1
            Else
                m_TextScale = Value
            End If
        End Set
    End Property
    'default font for generating text objects
    Property TextFont() As Short
        Get
            TextFont = m_TextFont
        End Get
        Set(ByVal Value As Short)
            m_TextFont = Value
        End Set
    End Property
    'default width of the copy-in copy-out wall
    Property CopyInOutWidth() As Single
        Get
            CopyInOutWidth = m_CopyInOutWidth
        End Get
        Set(ByVal Value As Single)
            ' Only 0 is swapped for the 0.2 default; negative widths are stored as given.
            If Value = 0 Then
                m_CopyInOutWidth = D_CopyInOutWidth
            Else
                m_CopyInOutWidth = Value
            End If
        End Set
    End Property
    'width of the default wall
    Property WallWidth() As Single
        Get
            WallWidth = m_WallWidth
        End Get
        Set(ByVal Value As Single)
            ' Same rule as CopyInOutWidth: 0 becomes D_WallWidth, anything else is kept.
            If Value = 0 Then
                m_WallWidth = D_WallWidth
            Else
                m_WallWidth = Value
            End If
        End Set
    End Property
    'default enables for extents of the window's drawing sheet
    'Left - Down
    Property DownLeftFactor() As Single
        Get
            DownLeftFactor = m_DownLeftFactor
        End Get
        Set(ByVal Value As Single)
            m_DownLeftFactor = Value
        End Set
    End Property
    'Right - Up
    Property UpRightFactor() As Single
        Get
            UpRightFactor = m_UpRightFactor
        End Get
        Set(ByVal Value As Single)
            m_UpRightFactor = Value
        End Set
    End Property
    'xMin
    Property xMin() As Single
        Get
            xMin = m_xMin
        End Get
        Set(ByVal Value As Single)
            m_xMin = Value
        End Set
    End Property
    'yMin
    Property yMin() As Single
        Get
            yMin = m_yMin
        End Get
        Set(ByVal Value As Single)
            m_yMin = Value
        End Set
    End Property
    'zMin
    Property zMin() As Single
        Get
            zMin = m_zMin
        End Get
        Set(ByVal Value As Single)
            m_zMin = Value
        End Set
    End Property
    'xMax
    Property xMax() As Single
        Get
            xMax = m_xMax
        End Get
        Set(ByVal Value As Single)
            m_xMax = Value
        End Set
    End Property
    'yMax
    Property yMax() As Single
        Get
            yMax = m_yMax
        End Get
        Set(ByVal Value As Single)
            m_yMax = Value
        End Set
    End Property
    'zMax
    Property zMax() As Single
        Get
            zMax = m_zMax
        End Get
        Set(ByVal Value As Single)
            m_zMax = Value
        End Set
    End Property
    'the number of sectors in the drawing circle image on the screen
    Property CircleSectors() As Short
        Get
            ' Reading the sector count also runs CheckCrossCircleSize, so once fStart is set this
            ' getter can shrink m_CrossCircleSize; the sector count itself is not changed by that
            ' call.
            CheckCrossCircleSize()
            CircleSectors = m_CircleSectors
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' RangerS is an Integer, so the test sees the whole Short value; counts below 12 or
            ' above 360, for example 8 or 400, become the default 72.
            If (RangerS < 12) Or (RangerS > 360) Then RangerS = D_CircleSectors
            m_CircleSectors = RangerS
        End Set
    End Property
    'the size of the cross's circle on the screen
    Property CrossCircleSize() As Short
        Get
            CrossCircleSize = m_CrossCircleSize
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Sizes outside 3 to 32 pixels become 3, so 40 gives 3; CheckCrossCircleSize may then
            ' cut the kept value further to fit the screen.
            If RangerS < 3 Or RangerS > 32 Then RangerS = D_CrossCircleSize
            m_CrossCircleSize = RangerS
            CheckCrossCircleSize() 'setting maximum available value
        End Set
    End Property
    'the size of the select cursor on the screen
    Property SelectCursorSize() As Short
        Get
            ' Like CircleSectors, reading this runs a check, CheckSelectCursorSize, that can lower
            ' the stored size once fStart is set.
            CheckSelectCursorSize()
            SelectCursorSize = m_SelectCursorSize
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Sizes outside 6 to 64 pixels become D_SelectCursorSize, so 100 gives 5.
            If RangerS < 6 Or RangerS > 64 Then RangerS = D_SelectCursorSize
            m_SelectCursorSize = RangerS
            CheckSelectCursorSize()
            ' Keeps the cross circle at half the cursor size through the CrossCircleSize setter,
            ' so that setter's 3 to 32 range applies: 10 gives 5, 7 gives 3.5 which rounds to 4,
            ' and 5 gives 2.5 which rounds to 2 under banker's rounding and is then raised to 3.
            CrossCircleSize = m_SelectCursorSize / 2
        End Set
    End Property
    'rotate stay mode
    Property RotateStay() As Boolean
        Get
            RotateStay = m_RotateStay
        End Get
        Set(ByVal Value As Boolean)
            m_RotateStay = Value
        End Set
    End Property
    'scale stay mode
    Property ScaleStay() As Boolean
        Get
            ScaleStay = m_ScaleStay
        End Get
        Set(ByVal Value As Boolean)
            m_ScaleStay = Value
        End Set
    End Property
    'scale equal mode
    Property ScaleEqual() As Boolean
        Get
            ScaleEqual = m_ScaleEqual
        End Get
        Set(ByVal Value As Boolean)
            m_ScaleEqual = Value
        End Set
    End Property
    'mirror stay mode
    Property MirrorStay() As Boolean
        Get
            MirrorStay = m_MirrorStay
        End Get
        Set(ByVal Value As Boolean)
            m_MirrorStay = Value
        End Set
    End Property
    'select stay mode
    Property SelectStay() As Boolean
        Get
            SelectStay = m_SelectStay
        End Get
        Set(ByVal Value As Boolean)
            m_SelectStay = Value
        End Set
    End Property
    'hatching mask
    Property HatchMask() As String
        Get
            HatchMask = m_HatchMask
        End Get
        Set(ByVal Value As String)
            m_HatchMask = Value
        End Set
    End Property
    'hatching border flag
    Property HatchBorder() As Boolean
        Get
            HatchBorder = m_HatchBorder
        End Get
        Set(ByVal Value As Boolean)
            m_HatchBorder = Value
        End Set
    End Property
    'hatching inside flag
    Property HatchInside() As Boolean
        Get
            HatchInside = m_HatchInside
        End Get
        Set(ByVal Value As Boolean)
            m_HatchInside = Value
        End Set
    End Property
    'the default hatching angle
    Property HatchAngle() As Single
        Get
            HatchAngle = m_HatchAngle
        End Get
        Set(ByVal Value As Single)
            m_HatchAngle = Value
        End Set
    End Property
    'the factor of multiplication along X - dist. of pixels on the screen
    Property ScreenXFactor() As Single
        Get
            ScreenXFactor = m_ScreenXFactor
        End Get
        Set(ByVal Value As Single)
            ' A factor of 0 or less becomes 1; positive factors are stored unchanged.
            If Value <= 0 Then
                m_ScreenXFactor = 1
            Else
                m_ScreenXFactor = Value
            End If
        End Set
    End Property
    'the default hatching distance
    Property HatchDistance() As Single
        Get
            HatchDistance = m_HatchDistance
        End Get
        Set(ByVal Value As Single)
            ' A distance of 0 or less falls back to the 0.25 default.
            If Value <= 0 Then
                m_HatchDistance = D_HatchDistance
            Else
                m_HatchDistance = Value
            End If
        End Set
    End Property
    'GridOn
    Property GridOn() As Boolean
        Get
            GridOn = m_GridOn
        End Get
        Set(ByVal Value As Boolean)
            m_GridOn = Value
            ' Turning the grid on makes both steps usable: a step of exactly 0 on either axis
            ' becomes 1.0, while a negative step is kept. Turning the grid off leaves both steps
            ' as they were.
            If Value Then
                If Me.GridStepX = 0 Then Me.GridStepX = 1.0#
                If Me.GridStepY = 0 Then Me.GridStepY = 1.0#
            End If
        End Set
    End Property
    Property GridLinesOn() As Boolean
        Get
            GridLinesOn = m_GridLinesOn
        End Get
        Set(ByVal Value As Boolean)
            m_GridLinesOn = Value
        End Set
    End Property
    'GridStepX
    Property GridStepX() As Single
        Get
            GridStepX = m_GridStepX
        End Get
        Set(ByVal Value As Single)
            m_GridStepX = Value
        End Set
    End Property
    'GridStepY
    Property GridStepY() As Single
        Get
            GridStepY = m_GridStepY
        End Get
        Set(ByVal Value As Single)
            m_GridStepY = Value
        End Set
    End Property
    'SnapOn
    Property SnapOn() As Boolean
        Get
            SnapOn = m_SnapOn
        End Get
        Set(ByVal Value As Boolean)
            m_SnapOn = Value
            ' Same rule as GridOn: enabling snap turns a zero step on either axis into 1.0.
            If Value Then
                If Me.SnapStepX = 0 Then Me.SnapStepX = 1.0#
                If Me.SnapStepY = 0 Then Me.SnapStepY = 1.0#
            End If
        End Set
    End Property
    'SnapStepX
    Property SnapStepX() As Single
        Get
            SnapStepX = m_SnapStepX
        End Get
        Set(ByVal Value As Single)
            m_SnapStepX = Value
        End Set
    End Property
    'SnapStepY
    Property SnapStepY() As Single
        Get
            SnapStepY = m_SnapStepY
        End Get
        Set(ByVal Value As Single)
            m_SnapStepY = Value
        End Set
    End Property
    'Height3D
    Property Height3D() As Single
        Get
            Height3D = m_Height3D
        End Get
        Set(ByVal Value As Single)
            m_Height3D = Value
        End Set
    End Property
    'диаметр делительной точки ЕСКД
    Property PointRadius() As Single
        Get
            PointRadius = m_PointRadius
        End Get
        Set(ByVal Value As Single)
            ' A radius of 0 or less falls back to D_PointRadius, 0.2.
            If Value <= 0 Then
                m_PointRadius = D_PointRadius
            Else
                m_PointRadius = Value
            End If
        End Set
    End Property
    'Elevation3D
    Property Elevation3D() As Single
        Get
            Elevation3D = m_Elevation3D
        End Get
        Set(ByVal Value As Single)
            m_Elevation3D = Value
        End Set
    End Property
    'стиль внешней линии
    Property LineType() As Short
        Get
            LineType = m_LineType
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Values above 255 wrap modulo 256 and negatives become 0, so the stored style is
            ' always in 0 to 255: 300 gives 44 and -5 gives 0.
            If RangerS > 255 Then RangerS = RangerS Mod 256
            If RangerS < 0 Then RangerS = 0
            m_LineType = RangerS
        End Set
    End Property
    'стиль точки
    Property PointType() As Short
        Get
            PointType = m_PointType
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Same wrap as LineType: above 255 wraps modulo 256, negatives become 0, so 513 gives
            ' 1.
            If RangerS > 255 Then RangerS = RangerS Mod 256
            If RangerS < 0 Then RangerS = 0
            m_PointType = RangerS
        End Set
    End Property
    'стиль делительной точки
    Property DividePointType() As Short
        Get
            DividePointType = m_DividePointType
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Negatives become the default 1, but a value that wraps to 0 keeps 0, because only
            ' negatives are replaced here: 256 gives 0 and 257 gives 1.
            If RangerS > 255 Then RangerS = RangerS Mod 256
            If RangerS < 0 Then RangerS = D_DividePointType
            m_DividePointType = RangerS
        End Set
    End Property
    'optional setting for Pen Width
    Property WidthPen() As Short
        Get
            WidthPen = m_WidthPen
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' The wrap runs before the zero test, so the stored width is always 1 to 255: 256
            ' wraps to 0 and is then raised to 1, 300 gives 44, and -3 gives 1.
            If RangerS > 255 Then RangerS = RangerS Mod 256
            If RangerS <= 0 Then RangerS = D_WidthPen
            m_WidthPen = RangerS
        End Set
    End Property
    'кресты есть разные
    'стиль "+"
    Property CrossHairStyle() As Int32
        Get
            CrossHairStyle = m_CrossHairStyle
        End Get
        Set(ByVal Value As Int32)
            m_CrossHairStyle = Value
        End Set
    End Property
    'цвет "+"
    Property CrossHairColor() As Short
        Get
            CrossHairColor = m_CrossHairColor
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Indices above m_MaxClr wrap modulo m_MaxClr + 1; with m_MaxClr at 15, 20 gives 4 and
            ' 16 gives 0. Negatives take the default 14. The check uses the palette size at the
            ' time of the call, and later palette changes do not recheck stored indices.
            If RangerS > m_MaxClr Then RangerS = RangerS Mod (m_MaxClr + 1)
            If RangerS < 0 Then RangerS = D_CrossHairColor
            m_CrossHairColor = RangerS
        End Set
    End Property
    'цвет курсора выбора
    Property ColorSelectCursor() As Short
        Get
            ColorSelectCursor = m_ColorSelectCursor
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Same wrap as CrossHairColor; a negative index becomes the default 1.
            If RangerS > m_MaxClr Then RangerS = RangerS Mod (m_MaxClr + 1)
            If RangerS < 0 Then RangerS = D_ColorSelectCursor
            m_ColorSelectCursor = RangerS
        End Set
    End Property
    'цвет фона
    Property ColorBackround() As Short
        Get
            ColorBackround = m_ColorBackround
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Same wrap; negatives become 15. GetPalColor compares palette indices with this value
            ' to decide which entry shows as BackColor.
            If RangerS > m_MaxClr Then RangerS = RangerS Mod (m_MaxClr + 1)
            If RangerS < 0 Then RangerS = D_ColorBackround
            m_ColorBackround = RangerS
        End Set
    End Property
    'цвет линии
    Property ColorPen() As Short
        Get
            ColorPen = m_ColorPen
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Same wrap; negatives become 0.
            If RangerS > m_MaxClr Then RangerS = RangerS Mod (m_MaxClr + 1)
            If RangerS < 0 Then RangerS = D_ColorPen
            m_ColorPen = RangerS
        End Set
    End Property
    'цвет координатной сетки
    Property ColorGrid() As Short
        Get
            ColorGrid = m_ColorGrid
        End Get
        Set(ByVal Value As Short)
            Dim RangerS As Integer
            RangerS = Value
            ' Same wrap; negatives become 7.
            If RangerS > m_MaxClr Then RangerS = RangerS Mod (m_MaxClr + 1)
            If RangerS < 0 Then RangerS = D_ColorGrid
            m_ColorGrid = RangerS
        End Set
    End Property
    ''' <summary>
    ''' Each Def_ function returns the default of the matching property without touching the current
    ''' value, so a caller can reset one setting by assigning the result back through the property,
    ''' whose setter then applies its usual checks.
    ''' </summary>
    Function Def_ShowFixedSizeText() As Int32
        Def_ShowFixedSizeText = D_ShowFixedSizeText
    End Function

    Function Def_CheckBakColorOn() As Boolean
        Def_CheckBakColorOn = D_CheckBakColorOn
    End Function

    Function Def_PatternsOn() As Boolean
        Def_PatternsOn = D_PatternsOn
    End Function

    Function Def_AnimationInterVal() As Int32
        Def_AnimationInterVal = D_AnimationInterVal
    End Function

    Function Def_CyrazoBackWMF() As String
        Def_CyrazoBackWMF = D_CyrazoBackWMF
    End Function

    Function Def_AnimationOn() As Boolean
        Def_AnimationOn = D_AnimationOn
    End Function

    Function Def_DXFExportFile() As String
        Def_DXFExportFile = D_DXFExportFile
    End Function

    Function Def_RegionBoundingBoxOn() As Boolean
        Def_RegionBoundingBoxOn = D_RegionBoundingBoxOn
    End Function

    ''' <summary>
    ''' Unlike the constant-backed Def_ functions, this returns the run-time value New computed from
    ''' Color.Blue.
    ''' </summary>
    Function Def_RegionColor() As Int32
        Def_RegionColor = D_RegionColor
    End Function

    Function Def_RegionMarkWidth() As Int32
        Def_RegionMarkWidth = D_RegionMarkWidth
    End Function

    Function Def_SelectInsideShapeOn() As Boolean
        Def_SelectInsideShapeOn = D_SelectInsideShapeOn
    End Function

    Function Def_SelectRegionOn() As Boolean
        Def_SelectRegionOn = D_SelectRegionOn
    End Function

    Function Def_ShapeZorderOn() As Boolean
        Def_ShapeZorderOn = D_ShapeZorderOn
    End Function

    ''' <summary>
    ''' The ByRef arguments are only read. iHatchOn is narrowed into the Byte iType, so it must be 0
    ''' to 255.
    ''' </summary>
    Sub SetFillType(ByRef iHatchOn As Short, ByRef iFillColor As Short, ByRef iBackColor As Short, ByRef lHatchIndex As Int32, ByRef vsPattern As String, ByRef vzOrder As Int32, ByRef vlFlags As Int32)
        m_FillType.iType = iHatchOn
        m_FillType.iInForeColor = iFillColor
        m_FillType.iInBackColor = iBackColor
        m_FillType.lHatchIndex = lHatchIndex
        m_FillType.sPattern = vsPattern
        m_FillType.zOrder = vzOrder
        m_FillType.lFlags = vlFlags
    End Sub

    ''' <summary>
    ''' Copies m_FillType out through the ByRef arguments; before any SetFillType call every member
    ''' is zero or Nothing, because m_FillType is never initialised elsewhere.
    ''' </summary>
    Sub GetFillType(ByRef iHatchOn As Short, ByRef iFillColor As Short, ByRef iBackColor As Short, ByRef lHatchIndex As Int32, ByRef vsPattern As String, ByRef vzOrder As Int32, ByRef vlFlags As Int32)
        iHatchOn = m_FillType.iType
        iFillColor = m_FillType.iInForeColor
        iBackColor = m_FillType.iInBackColor
        lHatchIndex = m_FillType.lHatchIndex
        vsPattern = m_FillType.sPattern
        vzOrder = m_FillType.zOrder
        vlFlags = m_FillType.lFlags
    End Sub

    Sub GetDefFillType(ByRef vHatchOn As Boolean, ByRef iFillColor As Short, ByRef iBackColor As Short, ByRef lHatchIndex As Int32, ByRef vsPattern As String, ByRef vzOrder As Int32, ByRef vlFlags As Int32)
        ' The Byte iType is reported as a Boolean: 0 gives False and any other value True; after
        ' InitProperties it is 0, so False.
        vHatchOn = (D_FillType.iType <> 0)
        iFillColor = D_FillType.iInForeColor
        iBackColor = D_FillType.iInBackColor
        lHatchIndex = D_FillType.lHatchIndex
        vsPattern = D_FillType.sPattern
        vzOrder = D_FillType.zOrder
        vlFlags = D_FillType.lFlags
    End Sub

    Function Def_WinFontsEnabled() As Boolean
        Def_WinFontsEnabled = D_WinFontsEnabled
    End Function

    Function Def_FontSize() As Int32
        Def_FontSize = D_FontSize
    End Function

    Function Def_FontCharset() As Int32
        Def_FontCharset = D_FontCharset
    End Function

    Function Def_FontName() As String
        Def_FontName = D_FontName
    End Function

    Function Def_FontUnderline() As Boolean
        Def_FontUnderline = D_FontUnderline
    End Function

    Function Def_FontStrikethrough() As Boolean
        Def_FontStrikethrough = D_FontStrikethrough
    End Function

    Function Def_FontItalic() As Boolean
        Def_FontItalic = D_FontItalic
    End Function

    Function Def_FontBold() As Boolean
        Def_FontBold = D_FontBold
    End Function

    Function Def_Language() As Int32
        Def_Language = D_Language
    End Function

    Function Def_LayerPen() As Short
        Def_LayerPen = D_LayerPen
    End Function

    Function Def_DialogEnabled() As Boolean
        Def_DialogEnabled = D_DialogEnabled
    End Function

    Function Def_SelectEnabled() As Boolean
        Def_SelectEnabled = D_SelectEnabled
    End Function

    Function Def_AutoRedraw() As Boolean
        Def_AutoRedraw = D_AutoRedraw
    End Function

    Function Def_PrintPaperMarginXY_MM() As Single
        Def_PrintPaperMarginXY_MM = D_PrintPaperMarginXY_MM
    End Function

    Function Def_PrintPaperX_MM() As Single
        Def_PrintPaperX_MM = D_PrintPaperX_MM
    End Function

    Function Def_PrintPaperY_MM() As Single
        Def_PrintPaperY_MM = D_PrintPaperY_MM
    End Function

    Function Def_PrintAllOn() As Boolean
        Def_PrintAllOn = D_PrintAllOn
    End Function

    Function Def_PrintFactorY() As Single
        Def_PrintFactorY = D_PrintFactorY
    End Function

    Function Def_PrintFactorX() As Single
        Def_PrintFactorX = D_PrintFactorX
    End Function

    Function Def_PrintLandScapeOn() As Boolean
        Def_PrintLandScapeOn = D_PrintLandScapeOn
    End Function

    Function Def_PrintUnit_MM() As Single
        Def_PrintUnit_MM = D_PrintUnit_MM
    End Function

    Function Def_DimArrowType() As Short
        Def_DimArrowType = D_DimArrowType
    End Function

    Function Def_AngleFactor() As Single
        Def_AngleFactor = D_AngleFactor
    End Function

    Function Def_AngleDefText() As String
        Def_AngleDefText = D_AngleDefText
    End Function

    Function Def_DimFactor() As Single
        Def_DimFactor = D_DimFactor
    End Function

    Function Def_DimDefText() As String
        Def_DimDefText = D_DimDefText
    End Function

    Function Def_DimDecimal() As Short
        Def_DimDecimal = D_DimDecimal
    End Function

    Function Def_DimTextScale() As Single
        Def_DimTextScale = D_DimTextScale
    End Function

    Function Def_DimTextFont() As Short
        Def_DimTextFont = D_DimTextFont
    End Function

    Function Def_DimInExtLines() As Single
        Def_DimInExtLines = D_DimInExtLines
    End Function

    Function Def_DimOutExtLines() As Single
        Def_DimOutExtLines = D_DimOutExtLines
    End Function

    Function Def_DimTickSize() As Single
        Def_DimTickSize = D_DimTickSize
    End Function

    Function Def_DimArrowSize() As Single
        Def_DimArrowSize = D_DimArrowSize
    End Function

    Function Def_DimTextHorizontal() As Boolean
        Def_DimTextHorizontal = D_DimTextHorizontal
    End Function

    Function Def_DimTextAbove() As Boolean
        Def_DimTextAbove = D_DimTextAbove
    End Function

    Function Def_DimDist() As Single
        Def_DimDist = D_DimDist
    End Function

    Function Def_DimScale() As Single
        Def_DimScale = D_DimScale
    End Function

    Function Def_SaveOnExit() As Boolean
        Def_SaveOnExit = D_SaveOnExit
    End Function

    'set PropertyChange:=False and gives previous value
    Function GetPropertyChange() As Boolean
        ' Read-and-clear: the previous flag is returned and then reset, so a second call in a row
        ' returns False unless PropertyChange was set to True in between.
        GetPropertyChange = PropertyChange
        PropertyChange = False
    End Function

    Sub CheckCrossCircleSize()
        ' Does nothing until fStart is set, which only ReadCyrazoProperties does; before that
        ' m_ScaleWidth and m_ScaleHeight, which start at 0, are ignored.
        If fStart Then
            ' When the circle exceeds half of either screen side, it is cut to half the smaller
            ' side. With an 800 by 600 screen a size of 5 stays; with width 6 and height 600, 5 is
            ' above 3, so it becomes 3. If the screen size was never set, both sides are 0 and any
            ' positive size drops to the floor of 2.
            If m_CrossCircleSize > m_ScaleWidth / 2 Or m_CrossCircleSize > m_ScaleHeight / 2 Then
                Dim iH As Integer
                If m_ScaleWidth > m_ScaleHeight Then
                    iH = m_ScaleHeight
                Else
                    iH = m_ScaleWidth
                End If
                Dim RangerS As Short
                ' Assigning iH / 2 to a Short rounds to even, so a side of 5 gives 2.5 and then 2,
                ' and a side of 7 gives 4.
                RangerS = iH / 2
                If RangerS < 2 Then RangerS = 2
                m_CrossCircleSize = RangerS
            End If
        End If
    End Sub

    Sub CheckSelectCursorSize()
        If fStart Then
            ' Same clamp for the select cursor; it can store values below the setter's 6 minimum,
            ' down to 2.
            If m_SelectCursorSize > m_ScaleWidth / 2 Or m_SelectCursorSize > m_ScaleHeight / 2 Then
                Dim iH As Integer
                If m_ScaleWidth > m_ScaleHeight Then
                    iH = m_ScaleHeight
                Else
                    iH = m_ScaleWidth
                End If
                Dim RangerS As Short
                RangerS = iH / 2
                If RangerS < 2 Then RangerS = 2
                m_SelectCursorSize = RangerS
            End If
        End If
    End Sub

    ' Procedure: cProp_Initialize
    ' Purpose: initial values Set method
    Public Sub New()
        ' Order matters: the two run-time defaults must exist before InitProperties copies them,
        ' and avIndex is set before the properties are initialised.
        D_RegionColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Blue)
        D_SelectCursorMousePointer = System.Windows.Forms.Cursors.Default
        avIndex = o_index
        InitProperties()
    End Sub

    Function GetLineStyleNames(ByRef sLineStyleNames() As String) As Short
        ' Returns the style count and fills slots 1 to m_MaxLineStyles with names; slot 0, and any
        ' slot whose string GetLineStyleName rejects, is left as Nothing.
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ReDim sLineStyleNames(m_MaxLineStyles)
        For i As Short = 1 To m_MaxLineStyles
            Dim slsname As String
            Dim slsdata As String
            If GetLineStyleName(sLineStylesSet(i), slsname, slsdata) Then
                sLineStyleNames(i) = slsname
            End If
        Next i
        GetLineStyleNames = m_MaxLineStyles
    End Function

    Function LineStyleIndexByName(ByVal sLineStyleName As String) As Short
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ' Matching is trimmed and case-insensitive and stops at the first hit; when no style
        ' matches, the function returns 0, the default of its Short result, which no valid slot
        ' uses.
        sLineStyleName = UCase(Trim(sLineStyleName))
        For i As Short = 1 To m_MaxLineStyles
            Dim s1 As String, s2 As String
            If GetLineStyleName(sLineStylesSet(i), s1, s2) Then
                If sLineStyleName = UCase(Trim(s1)) Then
                    LineStyleIndexByName = i
                    Exit For
                End If
            End If
        Next
    End Function

    Function SetLineStyle(ByVal Index As Short, ByVal sLineStyle As String) As Boolean
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ' Only slots 1 to m_MaxLineStyles can be replaced, and only with a string isValidLineStyle
        ' accepts; otherwise the table is untouched and False is returned.
        If Index > 0 And Index <= m_MaxLineStyles Then
            If isValidLineStyle(sLineStyle) Then
                sLineStylesSet(Index) = sLineStyle
                SetLineStyle = True
                ' Each accepted change republishes the whole table through RefreshLineStylesData.
                RefreshLineStylesData()
            End If
        End If
    End Function

    Function GetLineStyle(ByVal Index As Short) As String
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ' Slot 0, negative indices and indices past the end give Nothing.
        If Index <= 0 Or Index > m_MaxLineStyles Then
            GetLineStyle = Nothing
        Else
            GetLineStyle = sLineStylesSet(Index)
        End If
    End Function

    Function SetLineStyles(ByRef sLineStyles() As String) As Boolean
        If m_MaxLineStyles = 0 Then InitLineStyles()
        Dim MaxX As Integer
        MaxX = LibGen.UboundStrX(sLineStyles)
        ' The caller's array must report an upper bound of 1 to 255; otherwise the current table
        ' is kept and False is returned. The count becomes that bound, and slot 0 of the caller's
        ' array is carried along though no loop reads it.
        If MaxX < 1 Or MaxX > 255 Then
            If m_MaxLineStyles = 0 Then InitLineStyles()
            Exit Function
        End If
        m_MaxLineStyles = MaxX
        ReDim sLineStylesSet(MaxX)
        sLineStylesSet = CType(VB6.CopyArray(sLineStyles), String())
        SetLineStyles = True
        RefreshLineStylesData()
    End Function

    Function GetLineStyles(ByRef sLineStyles() As String) As Int32
        If m_MaxLineStyles = 0 Then InitLineStyles()
        ' Returns the count; the array handed back is indexed like the table, from slot 0 to the
        ' count.
        ReDim sLineStyles(m_MaxLineStyles)
        sLineStyles = CType(VB6.CopyArray(sLineStylesSet), String())
        GetLineStyles = m_MaxLineStyles
    End Function

    Function SaveLineStyles(ByRef iFr As Short) As Boolean
        ' Writes a Short count followed, for each style, by its Short length and then its text
        ' when the length is non-zero. Any file error jumps to L0 and returns False, possibly
        ' after part of the data was already written.
        On Error GoTo L0
        If m_MaxLineStyles = 0 Then InitLineStyles()
        FilePut(iFr, m_MaxLineStyles)
        ' Comparing a Short with Nothing compares it with 0, so this and the test on i0 below skip
        ' work for an empty count or an empty string.
        If m_MaxLineStyles <> Nothing Then
            For i As Integer = 1 To m_MaxLineStyles
                Dim i0 As Short
                i0 = Len(sLineStylesSet(i))
                FilePut(iFr, i0)
                If i0 <> Nothing Then
                    FilePut(iFr, sLineStylesSet(i), , False)
                End If
            Next i
        End If
        SaveLineStyles = True
        Exit Function
L0:
        SaveLineStyles = False
    End Function

    Function LoadLineStyles(ByRef iFr As Short) As Boolean
        ' Reads back the layout SaveLineStyles writes, so the file position must be at the start
        ' of that block.
        On Error GoTo L0
        Dim i0 As Short
        FileGet(iFr, i0)
        ' A stored count of 0 leaves the current table in place, yet the function still returns
        ' True and republishes it.
        If i0 <> Nothing Then
            m_MaxLineStyles = i0
            ReDim sLineStylesSet(m_MaxLineStyles)
            For i As Integer = 1 To m_MaxLineStyles
                Dim i1 As Short
                FileGet(iFr, i1)
                ' Space(i1) gives the target the stored length before FileGet fills it, which is
                ' how the string read picks up exactly i1 characters.
                sLineStylesSet(i) = Space(i1)
                If i1 <> Nothing Then
                    FileGet(iFr, sLineStylesSet(i), , False)
                End If
            Next i
        End If
        LoadLineStyles = True
        RefreshLineStylesData()
        Exit Function
L0:
        LoadLineStyles = False
    End Function

    Sub InitLineStyles()
        ' Restores the 24 built-in styles and discards any custom set. It does not call
        ' RefreshLineStylesData itself.
        m_MaxLineStyles = 24
        ReDim sLineStylesSet(m_MaxLineStyles)
        ' Each entry is the style name followed by comma-separated numbers. The X2 entries double
        ' the numbers of their base style, and the 2 entries halve them except for CENTER2, whose
        ' first value is 0.75.
        sLineStylesSet(1) = "BORDER, 0.5, -0.25, 0.5, -0.25, 0, -0.25"
        sLineStylesSet(2) = "BORDER2, 0.25, -0.125, 0.25, -0.125, 0, -0.125"
        sLineStylesSet(3) = "BORDERX2, 1, -0.5, 1, -0.5, 0, -0.5"
        sLineStylesSet(4) = "CENTER, 1.25, -0.25, 0.25, -0.25"
        sLineStylesSet(5) = "CENTER2, 0.75, -0.125, 0.125, -0.125"
        sLineStylesSet(6) = "CENTERX2, 2.5, -0.5, 0.5, -0.5"
        sLineStylesSet(7) = "DASHDOT, 0.5, -0.25, 0, -0.25"
        sLineStylesSet(8) = "DASHDOT2, 0.25, -0.125, 0, -0.125"
        sLineStylesSet(9) = "DASHDOTX2, 1, -0.5, 0, -0.5"
        sLineStylesSet(10) = "DASHED, 0.5, -0.25"
        sLineStylesSet(11) = "DASHED2, 0.25, -0.125"
        sLineStylesSet(12) = "DASHEDX2, 1, -0.5"
        sLineStylesSet(13) = "DIVIDE, 0.5, -0.25, 0, -0.25, 0, -0.25"
        sLineStylesSet(14) = "DIVIDE2, 0.25, -0.125, 0, -0.125, 0, -0.125"
        sLineStylesSet(15) = "DIVIDEX2, 1.0, -0.5, 0, -0.5, 0, -0.5"
        sLineStylesSet(16) = "DOT, 0, -0.25"
        sLineStylesSet(17) = "DOT2, 0, -0.125"
        sLineStylesSet(18) = "DOTX2, 0, -0.5"
        sLineStylesSet(19) = "HIDDEN, 0.25, -0.125"
        sLineStylesSet(20) = "HIDDEN2, 0.125, -0.0625"
        sLineStylesSet(21) = "HIDDENX2, 0.5, -0.25"
        sLineStylesSet(22) = "PHANTOM, 1.25, -0.25, 0.25, -0.25, 0.25, -0.25"
        sLineStylesSet(23) = "PHANTOM2, 0.625, -0.125, 0.125, -0.125, 0.125, -0.125"
        sLineStylesSet(24) = "PHANTOMX2, 2.5, -0.5, 0.5, -0.5, 0.5, -0.5"
    End Sub

    'refresh the data in Sxd3.dll if Lsh strings were changed
    Sub RefreshLineStylesData()
        ' Rebuilds the flat arrays SetLineStylesData takes from sLineStylesSet: Lsh holds name and
        ' data text, xSeg the numbers of each style by slot, NumSeg how many each has, and
        ' duration the sum of their absolute values.
        Dim MaxL As Short, MaxY As Short
        Dim NumSeg() As Short
        Dim xSeg(,) As Single
        Dim Lsh(,) As String
        Dim duration() As Single
        MaxL = m_MaxLineStyles
        MaxY = 1
        ' Lsh row 1 holds the name and row 2 the data text. xSeg starts one column wide and grows
        ' as longer styles are found.
        ReDim NumSeg(MaxL), xSeg(MaxL, MaxY), duration(MaxL), Lsh(2, MaxL)
        For i As Short = 1 To MaxL
            Dim slsname As String, slsdata As String, X As Single()
            If GetLineStyleName(sLineStylesSet(i), slsname, slsdata) Then
                Lsh(1, i) = slsname
                Lsh(2, i) = slsdata
                Dim j As Short = AnalyzeLineStyle(sLineStylesSet(i), slsname, X)
                ' ReDim Preserve may change only the last dimension, which here is the segment
                ' axis, so earlier rows keep their values while the width grows to the longest
                ' style.
                If MaxY < j Then
                    MaxY = j
                    ReDim Preserve xSeg(MaxL, MaxY)
                End If
                For k As Short = 1 To j
                    xSeg(i, k) = X(k)
                    ' If AnalyzeLineStyle yields 0.5 and -0.25 for a style, its duration is 0.5 +
                    ' 0.25 = 0.75. A slot whose string GetLineStyleName rejects keeps 0 segments
                    ' and 0 duration.
                    duration(i) = duration(i) + Abs(xSeg(i, k))
                Next
                NumSeg(i) = j
            End If
        Next i
        SetLineStylesData(MaxL, MaxY, Lsh, NumSeg, xSeg, duration)
    End Sub

    Sub InitPalette()
        ' Replaces the palette with the one GetDefaultColors fills and takes its return value as
        ' the new highest index.
        m_MaxClr = GetDefaultColors(ColorPalette)
    End Sub

    Function GetPalette(ByRef ClrPalette0() As Int32) As Short
        If m_MaxClr = 0 Then InitPalette()
        ReDim ClrPalette0(m_MaxClr)
        ClrPalette0 = CType(VB6.CopyArray(ColorPalette), Int32())
        ' Returns a count, not an upper bound: with m_MaxClr at 15 it returns 16.
        GetPalette = m_MaxClr + 1
    End Function

    Function SetPalette(ByRef ClrPalette0() As Int32) As Boolean
        Dim MaxX As Integer
        MaxX = LibGen.UboundLngX(ClrPalette0)
        ' An array whose upper bound is below 15 or above 255 is rejected, and the palette is then
        ' reset to the defaults rather than left as it was; the function returns False in that
        ' case.
        If MaxX < D_MaxClr Or MaxX > 255 Then
            InitPalette()
            Exit Function
        End If
        m_MaxClr = LibGen.UboundLngX(ClrPalette0)
        ReDim ColorPalette(m_MaxClr)
        ColorPalette = CType(VB6.CopyArray(ClrPalette0), Int32())
        SetPalette = True
    End Function

    Function GetPalColor(ByVal Index0 As Short) As Int32
        If m_MaxClr = 0 Then InitPalette()
        ' -1 is a special index meaning the current background color.
        If Index0 = -1 Then
            Return System.Drawing.ColorTranslator.ToOle(Me.BackColor)
        End If
        Dim Clr As System.Drawing.Color
        ' Any other out-of-range index, such as -2 or m_MaxClr + 1, falls back to entry 0.
        If Index0 < 0 Or Index0 > m_MaxClr Then
            Index0 = 0
            Clr = System.Drawing.ColorTranslator.FromOle(ColorPalette(0))
        Else
            Clr = System.Drawing.ColorTranslator.FromOle(ColorPalette(Index0))
        End If
        ' The entry whose index equals ColorBackround always shows as BackColor. For other
        ' entries, if CheckBakColorOn is set and the entry equals BackColor by Color.Equals, its
        ' ARGB bits are inverted so it stays visible.
        If Index0 = m_ColorBackround Then
            Clr = Me.BackColor
        ElseIf m_CheckBakColorOn Then
            ' Not flips every bit including alpha: opaque black, FF000000, becomes 00FFFFFF, whose
            ' RGB part is white; ToOle then returns that RGB value.
            If Clr.Equals(Me.BackColor) Then Clr = System.Drawing.Color.FromArgb(Not (Clr.ToArgb))
        End If
        Return System.Drawing.ColorTranslator.ToOle(Clr)
    End Function

    'get color from the palette taking it by it's index, do not change color
    'if background, black or white, there is the same color
    Function GetRealPalColor(ByVal Index0 As Short) As Int32
        If m_MaxClr = 0 Then InitPalette()
        Dim lClr As Int32
        ' Unlike GetPalColor, no background or contrast substitution is made; out-of-range indices
        ' still fall back to entry 0.
        If Index0 < 0 Or Index0 > m_MaxClr Then
            Index0 = 0
            lClr = ColorPalette(0)
        Else
            lClr = ColorPalette(Index0)
        End If
        GetRealPalColor = lClr
    End Function

    Function SetPalColor(ByVal Index0 As Short, ByVal clr As Int32) As Boolean

        If m_MaxClr = 0 Then InitPalette()

        ' An out-of-range index changes nothing and returns False.
        If Index0 < 0 Or Index0 > m_MaxClr Then Exit Function

        ColorPalette(Index0) = clr
        SetPalColor = True

    End Function


    'microsoft fonts initialization for cyrazo layers
    Sub InitFonts()
        ' Creates 8 empty slots: Nothing names and -1 charsets, so each slot follows the current
        ' FontName and FontCharset.
        m_MaxFont = D_MinFonts
        ReDim m_Fonts(m_MaxFont), m_FontsSet(m_MaxFont)
        For i As Short = 1 To m_MaxFont
            m_Fonts(i) = Nothing
            m_FontsSet(i) = -1
        Next i
    End Sub

    'extract array of the microsoft cyrazo fonts
    Function GetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Int32) As Short
        ' Returns the highest slot index and copies both arrays out; the charset array is passed
        ' back as copied, without a ReDim.
        If m_MaxFont = 0 Then InitFonts()
        ReDim sFonts(m_MaxFont)
        sFonts = CType(VB6.CopyArray(m_Fonts), String())
        lFontsSet = CType(VB6.CopyArray(m_FontsSet), Int32())
        GetFonts = m_MaxFont
    End Function

    'set array of the microsoft cyrazo fonts
    Function SetFonts(ByRef sFonts() As String, ByRef lFontsSet() As Int32) As Boolean

        Dim MaxX As Integer
        MaxX = LibGen.UboundStrX(sFonts)
        ' The name array must report an upper bound of 8 to 255; otherwise the current fonts are
        ' kept and False is returned. The charset array is not checked against that length.
        If MaxX < 8 Or MaxX > 255 Then
            If m_MaxFont = 0 Then InitFonts()
            Exit Function
        End If
        m_MaxFont = MaxX
        ReDim m_Fonts(m_MaxFont), m_FontsSet(m_MaxFont)
        m_Fonts = CType(VB6.CopyArray(sFonts), String())
        m_FontsSet = CType(VB6.CopyArray(lFontsSet), Int32())

        SetFonts = True
    End Function

    'get font name in sFontName by it's index
    Sub GetFontName(ByVal Index As Short, ByRef sFontName As String, ByRef lFontSet As Int32)
        If m_MaxFont = 0 Then InitFonts()
        ' Slot 0 and indices past the end give the current FontName and FontCharset instead of an
        ' error.
        If Index <= 0 Or Index > m_MaxFont Then
            sFontName = FontName
            lFontSet = FontCharset
            Exit Sub
        End If

        sFontName = m_Fonts(Index)
        lFontSet = m_FontsSet(Index)
        ' A slot with charset -1 or a blank name follows the current FontCharset or FontName.
        If lFontSet = -1 Then lFontSet = FontCharset
        If Trim(sFontName) = Nothing Then sFontName = FontName
    End Sub

    'set fontname by it's index
    Sub SetFontName(ByVal Index As Short, ByVal sFontNm As String, ByVal lFontSet As Int32)

        If m_MaxFont = 0 Then InitFonts()
        If Index <= 0 Or Index > m_MaxFont Then Exit Sub
        ' Values equal to the current defaults are stored as Nothing and -1, so the slot keeps
        ' following later default changes. With FontName "Arial", SetFontName(3, "Arial", 161)
        ' stores Nothing; if FontName later becomes "Tahoma", GetFontName(3) returns "Tahoma".
        If sFontNm = FontName Then sFontNm = Nothing
        If lFontSet = FontCharset Then lFontSet = -1
        m_Fonts(Index) = sFontNm
        m_FontsSet(Index) = lFontSet
    End Sub

    ''' <summary>
    ''' Resets nearly every setting to its D_ default and rebuilds the palette, line-style and font
    ''' tables. Most values go straight into the fields, bypassing the setters; m_BackColor,
    ''' m_ScaleWidth, m_ScaleHeight and m_FillType are left as they are.
    ''' </summary>
    Sub InitProperties()
        m_CrossHairColor = D_CrossHairColor
        m_ColorSelectCursor = D_ColorSelectCursor
        m_ColorBackround = D_ColorBackround
        m_ColorPen = D_ColorPen
        m_ColorGrid = D_ColorGrid
        m_WidthPen = D_WidthPen
        m_LineType = D_LineType
        m_PointType = D_PointType
        m_DividePointType = D_DividePointType
        m_PointRadius = D_PointRadius
        m_Elevation3D = D_Elevation3D
        m_Height3D = D_Height3D
        m_SnapOn = D_SnapOn
        m_SnapStepX = D_SnapStepX
        m_SnapStepY = D_SnapStepY
        m_GridOn = D_GridOn
        m_GridLinesOn = D_GridLinesOn
        m_GridStepX = D_GridStepX
        m_GridStepY = D_GridStepY
        m_HatchDistance = D_HatchDistance
        m_HatchAngle = D_HatchAngle
        m_HatchInside = D_HatchInside
        m_HatchBorder = D_HatchBorder
        m_HatchMask = D_HatchMask
        m_MirrorStay = D_MirrorStay
        m_SelectStay = D_SelectStay
        m_ScaleStay = D_ScaleStay
        m_ScaleEqual = D_ScaleEqual
        m_RotateStay = D_RotateStay
        ' These two go through their setters, so the cursor setter's CrossCircleSize update also
        ' runs; the next line then sets the circle back to its own default.
        SelectCursorSize = D_SelectCursorSize
        CrossCircleSize = D_CrossCircleSize
        m_ScreenXFactor = D_ScreenXFactor
        m_CircleSectors = D_CircleSectors
        m_xMin = D_xMin
        m_yMin = D_yMin
        m_zMin = D_zMin
        m_xMax = D_xMax
        m_yMax = D_yMax
        m_zMax = D_zMax
        m_DownLeftFactor = D_DownLeftFactor
        m_UpRightFactor = D_UpRightFactor
        m_WallWidth = D_WallWidth
        m_CopyInOutWidth = D_CopyInOutWidth
        m_TextFont = D_TextFont
        m_TextScale = D_TextScale
        m_LineStyleScale = D_LineStyleScale
        m_SaveOnExit = D_SaveOnExit
        m_DimScale = D_DimScale
        m_DimDist = D_DimDist
        m_DimTextAbove = D_DimTextAbove
        m_DimTextHorizontal = D_DimTextHorizontal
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
        m_PrintUnit_MM = D_PrintUnit_MM
        m_PrintLandScapeOn = D_PrintLandScapeOn
        m_PrintFactorX = D_PrintFactorX
        m_PrintFactorY = D_PrintFactorY
        m_PrintAllOn = D_PrintAllOn
        m_PrintPaperX_MM = D_PrintPaperX_MM
        m_PrintPaperY_MM = D_PrintPaperY_MM
        m_PrintPaperMarginXY_MM = D_PrintPaperMarginXY_MM
        m_AutoRedraw = D_AutoRedraw
        m_SelectEnabled = D_SelectEnabled
        m_DialogEnabled = D_DialogEnabled
        m_LayerPen = D_LayerPen
        m_Language = D_Language
        m_FontName = D_FontName
        m_FontBold = D_FontBold
        m_FontItalic = D_FontItalic
        m_FontStrikethrough = D_FontStrikethrough
        m_FontUnderline = D_FontUnderline
        m_FontCharset = D_FontCharset
        m_FontSize = D_FontSize
        m_WinFontsEnabled = D_WinFontsEnabled
        'm_BackColor has no value, see Property BackColor Set statement
        D_FillType.iType = 0
        D_FillType.iInForeColor = 0
        D_FillType.iInBackColor = 0
        D_FillType.lHatchIndex = 0
        D_FillType.sPattern = Nothing
        D_FillType.zOrder = 0
        D_FillType.lFlags = 0
        'm_ScaleWidth has no value
        'm_ScaleHeight has no value
        m_ShapeZorderOn = D_ShapeZorderOn
        m_SelectRegionOn = D_SelectRegionOn
        m_SelectInsideShapeOn = D_SelectInsideShapeOn
        m_RegionMarkWidth = D_RegionMarkWidth
        m_RegionColor = D_RegionColor
        m_RegionBoundingBoxOn = D_RegionBoundingBoxOn
        m_DXFExportFile = D_DXFExportFile
        m_AnimationOn = D_AnimationOn
        m_CyrazoBackWMF = D_CyrazoBackWMF
        m_AnimationInterVal = D_AnimationInterVal
        m_PatternsOn = D_PatternsOn
        m_CheckBakColorOn = D_CheckBakColorOn
        m_ShowFixedSizeText = D_ShowFixedSizeText
        m_CrossHairStyle = D_CrossHairStyle
        m_SelectCursorHideOn = D_SelectCursorHideOn
        m_SelectCursorMousePointer = D_SelectCursorMousePointer
        m_SelectCursorFile = D_SelectCursorFile
        ' The tables are rebuilt last, so a call after start-up also discards any custom palette,
        ' line styles and fonts; InitLineStyles does not republish the line-style data.
        InitPalette()
        InitLineStyles()
        InitFonts()
    End Sub

    Function Def_LineStyleScale() As Single
        Def_LineStyleScale = D_LineStyleScale
    End Function

    Function Def_TextScale() As Single
        Def_TextScale = D_TextScale
    End Function

    Function Def_TextFont() As Short
        Def_TextFont = D_TextFont
    End Function

    Function Def_PointRadius() As Single
        Def_PointRadius = D_PointRadius
    End Function

    Function Def_CrossHairColor() As Short
        Def_CrossHairColor = D_CrossHairColor
    End Function


    Function Def_ColorSelectCursor() As Short
        Def_ColorSelectCursor = D_ColorSelectCursor
    End Function

    Function Def_ColorBackround() As Short
        Def_ColorBackround = D_ColorBackround
    End Function

    Function Def_ColorPen() As Short
        Def_ColorPen = D_ColorPen
    End Function

    Function Def_ColorGrid() As Short
        Def_ColorGrid = D_ColorGrid
    End Function

    Function Def_WidthPen() As Short
        Def_WidthPen = D_WidthPen
    End Function

    Function Def_LineType() As Short
        Def_LineType = D_LineType
    End Function

    Function Def_PointType() As Short
        Def_PointType = D_PointType
    End Function

    Function Def_DividePointType() As Short
        Def_DividePointType = D_DividePointType
    End Function

    Function Def_Elevation3D() As Single
        Def_Elevation3D = D_Elevation3D
    End Function

    Function Def_Height3D() As Single
        Def_Height3D = D_Height3D
    End Function

    Function Def_SnapOn() As Boolean
        Def_SnapOn = D_SnapOn
    End Function

    Function Def_SnapStepX() As Single
        Def_SnapStepX = D_SnapStepX
    End Function

    Function Def_SnapStepY() As Single
        Def_SnapStepY = D_SnapStepY
    End Function

    Function Def_GridOn() As Boolean
        Def_GridOn = D_GridOn
    End Function

    Function Def_GridStepX() As Single
        Def_GridStepX = D_GridStepX
    End Function

    Function Def_GridStepY() As Single
        Def_GridStepY = D_GridStepY
    End Function

    Function Def_HatchDistance() As Single
        Def_HatchDistance = D_HatchDistance
    End Function

    Function Def_HatchAngle() As Single
        Def_HatchAngle = D_HatchAngle
    End Function

    Function Def_HatchInside() As Boolean
        Def_HatchInside = D_HatchInside
    End Function

    Function Def_HatchBorder() As Boolean
        Def_HatchBorder = D_HatchBorder
    End Function

    Function Def_HatchMask() As String
        Def_HatchMask = D_HatchMask
    End Function

    Function Def_MirrorStay() As Boolean
        Def_MirrorStay = D_MirrorStay
    End Function

    Function Def_SelectStay() As Boolean
        Def_SelectStay = D_SelectStay
    End Function

    Function Def_ScaleStay() As Boolean
        Def_ScaleStay = D_ScaleStay
    End Function

    Function Def_ScaleEqual() As Boolean
        Def_ScaleEqual = D_ScaleEqual
    End Function

    Function Def_RotateStay() As Boolean
        Def_RotateStay = D_RotateStay
    End Function

    ''' <summary>
    ''' Returns 5, below the 6 to 64 range the setter accepts; assigning it back through
    ''' SelectCursorSize still stores 5 through the setter's fallback.
    ''' </summary>
    Function Def_SelectCursorSize() As Short
        Def_SelectCursorSize = D_SelectCursorSize
    End Function

    ''' <summary>
    ''' Returns 3, the lowest size the CrossCircleSize setter accepts.
    ''' </summary>
    Function Def_CrossCircleSize() As Short
        Def_CrossCircleSize = D_CrossCircleSize
    End Function

    Function Def_ScreenXFactor() As Single
        Def_ScreenXFactor = D_ScreenXFactor
    End Function

    ''' <summary>
    ''' Returns 72, which the CircleSectors setter also uses for any count outside 12 to 360.
    ''' </summary>
    Function Def_CircleSectors() As Short
        Def_CircleSectors = D_CircleSectors
    End Function

    Function Def_xMin() As Single
        Def_xMin = D_xMin
    End Function

    Function Def_yMin() As Single
        Def_yMin = D_yMin
    End Function

    Function Def_zMin() As Single
        Def_zMin = D_zMin
    End Function

    Function Def_xMax() As Single
        Def_xMax = D_xMax
    End Function

    Function Def_yMax() As Single
        Def_yMax = D_yMax
    End Function

    Function Def_zMax() As Single
        Def_zMax = D_zMax
    End Function

    Function Def_DownLeftFactor() As Single
        Def_DownLeftFactor = D_DownLeftFactor
    End Function

    Function Def_UpRightFactor() As Single
        Def_UpRightFactor = D_UpRightFactor
    End Function

    Function Def_WallWidth() As Single
        Def_WallWidth = D_WallWidth
    End Function

    Function Def_CopyInOutWidth() As Single
        Def_CopyInOutWidth = D_CopyInOutWidth
    End Function

    Sub ReadCyrazoProperties(ByRef Stclr As Short, ByRef SelClr As Short, ByRef BakRnd As Short, ByRef GrClr As Short, ByRef viewcl As Short, ByRef GridClr As Short, ByRef GrPax As Short, ByRef GrStyle As Short, ByRef GrSthZ1 As Single, ByRef GrSthZ2 As Single, ByRef iSnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef iGridOn As Short, ByRef GridDX As Single, ByRef GridDY As Single, ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef DSclEqu As Short, ByRef DivGrStyle As Short, ByRef horind As Single, ByRef selectw As Short, ByRef ZoomUndoOn As Short, ByRef FastTextOn As Short, ByRef ArcPoints As Single, ByRef Arrdst As Single, ByRef CpWall As Single, ByRef kWallWidth As Single, ByRef GrTxtSt As Short, ByRef GrtxtScl As Single, ByRef LtypeScl As Single, ByRef GrPtype As Short, ByRef SlPointW As Single, ByRef SelStay As Short, ByRef IconExpain As Short)
        ' Reads through the properties rather than the fields, so getter side effects apply.
        ' Booleans are handed out as 1 or 0, and the caller receives fixed values for viewcl,
        ' IconExpain, ZoomUndoOn and FastTextOn.
        Stclr = CrossHairColor
        SelClr = ColorSelectCursor
        BakRnd = ColorBackround
        GrClr = ColorPen
        GridClr = ColorGrid
        GrPax = WidthPen
        GrStyle = LineType
        GrSthZ1 = Elevation3D
        GrSthZ2 = Height3D
        If SnapOn Then iSnapOn = 1 Else iSnapOn = 0
        GridMdx = SnapStepX
        GridMdy = SnapStepY
        If GridOn Then iGridOn = 1 Else iGridOn = 0
        GridDX = GridStepX
        GridDY = GridStepY
        Hdist = HatchDistance
        Htheta = HatchAngle
        If HatchInside Then Hin = 1 Else Hin = 0
        If HatchBorder Then Hbrd = 1 Else Hbrd = 0
        HMask = HatchMask
        If ScaleEqual Then DSclEqu = 1 Else DSclEqu = 0
        DivGrStyle = DividePointType
        horind = ScreenXFactor
        ' The SelectCursorSize and CircleSectors getters run their screen checks here, but on the
        ' first call fStart is still False, so they change nothing until a later read.
        selectw = SelectCursorSize
        ArcPoints = CircleSectors
        CpWall = CopyInOutWidth
        kWallWidth = WallWidth
        GrTxtSt = TextFont
        GrtxtScl = TextScale
        LtypeScl = LineStyleScale
        GrPtype = PointType
        SlPointW = PointRadius
        Arrdst = DimDist
        If SelectStay Then SelStay = 1 Else SelStay = 0
        viewcl = 255
        IconExpain = 1
        ZoomUndoOn = 0
        FastTextOn = 0
        ' From here on CheckCrossCircleSize and CheckSelectCursorSize clamp sizes to the screen,
        ' so m_ScaleWidth and m_ScaleHeight should be set by now.
        fStart = True
        PropertyChange = False
    End Sub

    ''' <summary>
    ''' Writes a subset back through the setters, so their rules apply: HatchDistance of 0 or less
    ''' becomes 0.25 and zero wall widths become 0.2. Only the value 1 counts as True for the Short
    ''' flags.
    ''' </summary>
    Sub WriteCyrazoProperties(ByRef iSnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef iGridOn As Short, ByRef GridDX As Single, ByRef GridDY As Single, ByRef Hdist As Single, ByRef Htheta As Single, ByRef Hin As Short, ByRef Hbrd As Short, ByRef HMask As String, ByRef DSclEqu As Short, ByRef Arrdst As Single, ByRef CpWall As Single, ByRef kWallWidth As Single)
        If iSnapOn = 1 Then SnapOn = True Else SnapOn = False
        SnapStepX = GridMdx
        SnapStepY = GridMdy
        ' GridOn and SnapOn are assigned before their steps, so the 1.0 their setters put in for a
        ' zero step is overwritten by GridDX and GridDY, or GridMdx and GridMdy; a zero step
        ' passed in stays zero.
        If iGridOn = 1 Then GridOn = True Else GridOn = False
        GridStepX = GridDX
        GridStepY = GridDY
        HatchDistance = Hdist
        HatchAngle = Htheta
        HatchMask = HMask
        If Hin = 1 Then HatchInside = True Else HatchInside = False
        If Hbrd = 1 Then HatchBorder = True Else HatchBorder = False
        If DSclEqu = 1 Then ScaleEqual = True Else ScaleEqual = False
        CopyInOutWidth = CpWall
        WallWidth = kWallWidth
        DimDist = Arrdst
    End Sub
End Class
End Namespace

' Holds program-wide state as Public fields of a Module, so any code can read or replace them and
' values set at startup are seen by every form afterwards. The fields cover file and folder paths,
' the translator, dimension, print and hatch defaults, cursor sizes, drawing colors, the active
' and temporary drawing objects, and command lists. Fields without initializers start as Nothing,
' zero, False or an empty string reference until other code assigns them. Constants fix shared
' limits and index positions.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports Cyrazo
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports AVAXCAD.GAD

Module modGlobals

    ''' <summary>
    ''' Stays Nothing until assigned, so it must be created before any code calls through it.
    ''' </summary>
    Public g_oTranslator As cTranslator
    Public g_bDefaultTranslation As Boolean
    Public g_sPaletteFile As String
    Public g_sFontsFile As String
    Public g_sLineStyles As String
    Public g_sCyrazoCommandFile As String        '(6/19/97)
    Public g_sCyrazoOptionsFile As String        '(6/19/97)
    Public g_sCyrazoXMLOptions As String
    '
    Public g_AppDataPath As String
    Public g_ValidationFile As String
    Public g_sIniFilePath As String
    'for gad data
    Public g_sfileXMLPath As String
    Public g_AddOnsDir As String
    '
    'PICTURE BOXES As IMAGE-LISTS:
    Public g_picLineStyles As System.Windows.Forms.ImageList '(5/20/97)
    Public g_picPointStyles As System.Windows.Forms.ImageList ' -> do not Translate
    '
    Public g_sFonts() As String          '(5/13/97)
    Public g_sOptDir As String

    '
    Public g_bPrompt As Boolean
    Public g_iChild As Short
    Public g_FileToOpen As String

    Public g_Language As String
    Public g_Font As String
    ''' <summary>
    ''' Also unbounded at declaration and must be dimensioned before its elements are read or
    ''' written.
    ''' </summary>
    Public g_RecentFiles() As String

    'Number of Forms
    Public g_FormCyrazoCnt As Integer

    Public g_FileLabel As String 'Untitled sFile
    ''' <summary>
    ''' Holds a reference only, so replacing it does not copy the object and every reader sees the
    ''' newly assigned instance.
    ''' </summary>
    Public g_Cyrazo As Cyrazo.cCyrazo

    'DimStyle:
    'Default Values in Layer Defaults (8/8/97)
    Public g_DimArrowSize As Single
    Public g_DimArrowType As Short
    Public g_DimDecimal As Short
    Public g_DimDist As Single
    Public g_DimFactor As Single
    Public g_DimInExtLines As Single
    Public g_DimOutExtLines As Single
    Public g_DimScale As Single
    Public g_DimTextAbove As Boolean
    Public g_DimTextFont As Short
    Public g_DimTextHorizontal As Boolean
    Public g_DimTextScale As Single
    Public g_DimTextVerticalToLine As Boolean
    Public g_DimTickSize As Single
    Public g_DimDefText As String

    Public g_PrintAllBlackOn As Boolean
    Public g_PrintAllOn As Boolean
    Public g_PrintExtendsOn As Boolean
    Public g_PrintLandScapeOn As Boolean
    Public g_PrintFactorX As Single
    Public g_PrintFactorY As Single
    Public g_PrintPaperMarginXY_MM As Single
    Public g_PrintPaperRGBColor As Integer
    Public g_PrintPaperX_MM As Single
    Public g_PrintPaperY_MM As Single
    Public g_PrintUnit_MM As Single

    'hatch-formats (12/24/97)
    Public g_HatchInside As Boolean
    Public g_HatchBorder As Boolean
    Public g_HatchAngle As Single
    Public g_HatchDistance As Single
    Public g_HatchMask As String

    'New Operation Commands default values:
    Public g_MirrorStay As Boolean
    Public g_ScaleStay As Boolean
    Public g_RotateStay As Boolean

    'TOUCH SCREEN OPTION
    Public g_TouchScreenOn As Boolean
    'The sizes of Select and Writes cursor
    Public g_SelectCursorSize As Short
    Public g_CrossCircleSize As Short
    Public g_CircleSectors As Short     'Number of polygon sectors

    'Colors (5/26/97)
    Public Const g_HighlightBackColor As Integer = 2496009
    ''' <summary>
    ''' Colors are kept as OLE color integers through ColorTranslator.ToOle. For example, Black
    ''' converts to 0 and White to 16777215 (&amp;HFFFFFF).
    ''' </summary>
    Public g_DefaultBackColorCYRAZO As Integer = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) ''CYRAZO Background
    Public g_BackColor1 As Integer = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)           'black/white
    Public g_ForeColor1 As Integer = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black)           'black/white
    Public g_HighlightForeColor As Integer = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)           'black/white
    '

    Public g_TempCyrazo As Cyrazo.cCyrazo

    'MULTI-DOCUMENT INTERFACE MDI variable (12/14/97)
    Public m_ActiveForm As System.Windows.Forms.Form
    '
    Public Const g_MaxRecentFiles As Integer = 9
    'Defines the array-index position
    Public Const g_UndoPosition As Short = 20
    Public Const g_OrthoPosition As Short = 28
    Public Const g_BoldPosition As Short = 35
    Public Const g_SelectSubPosition As Short = 98
    Public Const g_AutoOsnapPosition As Short = 107
    Public Const g_TouchScreenPosition As Short = 31
    '
    Public Const g_ClipboardTempFile As String = "~CyrazoClipboard.tmp"
    ''' <summary>
    ''' Paired minimum and maximum bounds for colors, fonts and line styles, declared as Short so
    ''' they compare directly with Short values.
    ''' </summary>
    Public Const c_MinCyrazoColors As Short = 15
    Public Const c_MaxCyrazoColors As Short = 255
    Public Const c_MinFonts As Short = 8
    Public Const c_MaxFonts As Short = 247
    Public Const c_MaxCyrazoLineStyles As Short = 255 '(5/20/97)
    ''' <summary>
    ''' Starts False and can be set by any code to mark that shutdown has begun.
    ''' </summary>
    Public fProgramIsTerminating As Boolean
    '

    Public g_TBButtonsDisabledID As Collection
    ''' <summary>
    ''' Unbounded string arrays that stay Nothing until they are dimensioned.
    ''' </summary>
    Public g_CYRAZOCommandCaption() As String
    Public g_CYRAZOCommandID() As String
    Public g_lMaxCommands As Integer
    '
    Public g_StopToLoadOtherForm As Boolean

    'These constants are needed to read and save the registry entries to HKEY_CURRENT_USER ' Start up Forms Size and Location for performance improvement
    Public Const c_key As String = "SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2" ''must be already defined before in installation
    ''' <summary>
    ''' The Win32 message number that asks a window to replace its text.
    ''' </summary>
    Public Const WM_SETTEXT As Integer = &HC
    '
    Public g_PhotoFile As String
    Public g_propText As String
    Public g_OS As String

End Module

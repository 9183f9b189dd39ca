' Holds the settings of one preview page: margins, paper and page sizes, orientation, border,
' guides and page number sit in private fields behind plain get/set properties, while the font and
' fore-color properties read and write straight through to the control held in PrinterObject.
' Those pass-through properties need PrinterObject assigned first, and any Page sharing that
' control sees the same font and color. The storage properties neither validate nor update one
' another, so callers must keep paper, page and margin values consistent themselves.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
''' <summary>
''' The ProgId attribute gives COM clients the name Page_NET.Page to create this class by.
''' </summary>
<System.Runtime.InteropServices.ProgId("Page_NET.Page")> Public Class Page
    ''' <summary>
    ''' These public fields are read and written directly, with no validation or change handling in
    ''' this class.
    ''' </summary>
    Public Picture As String
    Public PageW As Integer
    Public PageH As Integer
    Public PageXmin As Single
    Public PageYmin As Single
    Public PageXmax As Single
    Public PageYmax As Single
    Public PicX As Integer
    Public PicY As Integer
    Public PicW As Integer
    Public PicH As Integer

    ''' <summary>
    ''' All fields start at their zero values, so a new Page has zero margins, Landscape False,
    ''' ShowGuides sgHide and PaperSize 0, which matches no PaperSizeConstants member.
    ''' </summary>
    Private m_lng_MarginBottom As Integer
    Private m_lng_MarginFooter As Integer
    Private m_lng_MarginHeader As Integer
    Private m_lng_MarginLeft As Integer
    Private m_lng_MarginRight As Integer
    Private m_lng_MarginTop As Integer
    Private m_landscape As Boolean
    Private m_enum_PageBorder As Preview.PageBorderConstants
    Private m_lng_PageNumber As Integer
    Private m_lng_PageHeight As Integer
    Private m_lng_PageWidth As Integer
    Private m_lng_PaperHeight As Integer
    Private m_enum_PaperSize As Preview.PaperSizeConstants
    Private m_lng_PaperWidth As Integer
    Private m_enum_ShowGuides As Preview.ShowGuidesConstants

    ''' <summary>
    ''' Every font and color property works on this control; it stays Nothing until PrinterObject is
    ''' assigned, and those properties cannot be used before then.
    ''' </summary>
    Private m_obj_PrinterObject As System.Windows.Forms.Control

    '--- Printer Method Wrapper are not implemented. Use PrinterObject.

    '--- Printer Properties

    Public Property DrawStyle() As Preview.DrawStyleConstants
        Get

        End Get
        Set(ByVal Value As Preview.DrawStyleConstants)

        End Set
    End Property

    Public Property DrawWidth() As Short
        Get

        End Get
        Set(ByVal Value As Short)

        End Set
    End Property

    Public Property FillColor() As System.Drawing.Color
        Get

        End Get
        Set(ByVal value As System.Drawing.Color)

        End Set
    End Property

    Public Property FillStyle() As Preview.FillStyleConstants
        Get

        End Get
        Set(ByVal Value As Preview.FillStyleConstants)

        End Set
    End Property

    Public Property Font() As System.Drawing.Font
        Get
            Font = m_obj_PrinterObject.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            m_obj_PrinterObject.Font = value
        End Set
    End Property

    Public Property FontBold() As Boolean
        Get
            FontBold = m_obj_PrinterObject.Font.Bold
        End Get
        Set(ByVal value As Boolean)
            ' Font objects are immutable, so VB6.FontChangeBold builds a new Font from the current
            ' one with only the bold style changed and the control's Font is replaced; the other
            ' style setters below follow the same pattern and keep the remaining attributes.
            m_obj_PrinterObject.Font = VB6.FontChangeBold(m_obj_PrinterObject.Font, value)
        End Set
    End Property

    Public Property FontItalic() As Boolean
        Get
            FontItalic = m_obj_PrinterObject.Font.Italic
        End Get
        Set(ByVal value As Boolean)
            m_obj_PrinterObject.Font = VB6.FontChangeItalic(m_obj_PrinterObject.Font, value)
        End Set
    End Property

    Public Property FontName() As String
        Get
            FontName = m_obj_PrinterObject.Font.Name
        End Get
        Set(ByVal value As String)
            m_obj_PrinterObject.Font = VB6.FontChangeName(m_obj_PrinterObject.Font, value)
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            FontSize = m_obj_PrinterObject.Font.Size
        End Get
        Set(ByVal value As Single)
            m_obj_PrinterObject.Font = VB6.FontChangeSize(m_obj_PrinterObject.Font, value)
        End Set
    End Property

    Public Property FontStrikethru() As Boolean
        Get
            ' The property keeps the Strikethru name but reads and writes the Font's Strikeout
            ' style.
            FontStrikethru = m_obj_PrinterObject.Font.Strikeout
        End Get
        Set(ByVal value As Boolean)
            m_obj_PrinterObject.Font = VB6.FontChangeStrikeout(m_obj_PrinterObject.Font, value)
        End Set
    End Property

    Public Property FontTransparent() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Public Property FontUnderline() As Boolean
        Get
            FontUnderline = m_obj_PrinterObject.Font.Underline
        End Get
        Set(ByVal value As Boolean)
            m_obj_PrinterObject.Font = VB6.FontChangeUnderline(m_obj_PrinterObject.Font, value)
        End Set
    End Property

    Public Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = m_obj_PrinterObject.ForeColor()
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_obj_PrinterObject.ForeColor() = value
        End Set
    End Property

    '--- Printer Page Margins
    Public Property MarginBottom() As Integer
        Get
            ' Margins are stored exactly as given, with no check against the page or paper size
            ' and no rejection of negative values.
            MarginBottom = m_lng_MarginBottom
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginBottom = Value
        End Set
    End Property

    Public Property MarginLeft() As Integer
        Get
            MarginLeft = m_lng_MarginLeft
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginLeft = Value
        End Set
    End Property

    Public Property MarginRight() As Integer
        Get
            MarginRight = m_lng_MarginRight
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginRight = Value
        End Set
    End Property

    Public Property MarginTop() As Integer
        Get
            MarginTop = m_lng_MarginTop
        End Get
        Set(ByVal Value As Integer)
            m_lng_MarginTop = Value
        End Set
    End Property

    '--- Physical Page Size

    Public Property Landscape() As Boolean
        Get
            Landscape = m_landscape
        End Get
        Set(ByVal value As Boolean)
            ' Only the flag is stored; PaperWidth and PaperHeight are not swapped here, so layout
            ' code must apply orientation itself.
            m_landscape = value
        End Set
    End Property

    Public Property PageBorder() As Preview.PageBorderConstants
        Get
            PageBorder = m_enum_PageBorder
        End Get
        Set(ByVal Value As Preview.PageBorderConstants)
            m_enum_PageBorder = Value
        End Set
    End Property

    Public Property pageHeight() As Integer
        Get
            ' The page size is held apart from PaperHeight and PaperWidth; setting one pair never
            ' changes the other.
            pageHeight = m_lng_PageHeight
        End Get
        Set(ByVal value As Integer)
            m_lng_PageHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Friend, so only code in the same assembly can read or assign the page number.
    ''' </summary>
    Friend Property PageNumber() As Integer
        Get
            PageNumber = m_lng_PageNumber
        End Get
        Set(ByVal value As Integer)
            m_lng_PageNumber = value
        End Set
    End Property

    Public Property pageWidth() As Integer
        Get
            pageWidth = m_lng_PageWidth
        End Get
        Set(ByVal value As Integer)
            m_lng_PageWidth = value
        End Set
    End Property

    Public Property PaperHeight() As Integer
        Get
            PaperHeight = m_lng_PaperHeight
        End Get
        Set(ByVal Value As Integer)
            m_lng_PaperHeight = Value
        End Set
    End Property

    Public Property PaperSize() As Preview.PaperSizeConstants
        Get
            ' Only the enum is stored; PaperWidth and PaperHeight are not derived from it here.
            PaperSize = m_enum_PaperSize
        End Get
        Set(ByVal Value As Preview.PaperSizeConstants)
            m_enum_PaperSize = Value
        End Set
    End Property

    Public Property PaperWidth() As Integer
        Get
            PaperWidth = m_lng_PaperWidth
        End Get
        Set(ByVal Value As Integer)
            m_lng_PaperWidth = Value
        End Set
    End Property

    ' The PrinterObject property points to the control the page is drawn on.
    Friend Property PrinterObject() As System.Windows.Forms.Control
        Get
            PrinterObject = m_obj_PrinterObject
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            ' Friend, so the control can only be attached from inside the assembly; reassigning it
            ' makes all font and color properties act on the new control.
            m_obj_PrinterObject = Value
        End Set
    End Property

    Public Property ShowGuides() As Preview.ShowGuidesConstants
        Get
            ShowGuides = m_enum_ShowGuides
        End Get
        Set(ByVal Value As Preview.ShowGuidesConstants)
            m_enum_ShowGuides = Value
        End Set
    End Property

    Private Sub Class_Initialize()
    End Sub

    Public Sub New()
        MyBase.New()
        ' New calls Class_Initialize so that any setup written there runs at construction.
        Class_Initialize()
    End Sub

    Public Sub PrintPage()
        '--- Not implemented
    End Sub

End Class

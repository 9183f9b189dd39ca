' A Windows form class that declares its designer-generated components (a tooltip, a folder
' browser, open and save file dialogs, and a tab control with eight tab pages) alongside the
' private state the form keeps: two public Boolean flags, colour values held as integers, six
' caption strings, three file-name strings, a paper-size collection, an XML document and three
' initialisation flags.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form

#Region "Erstellt mit Windows Form-Designer"

    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' WithEvents lets procedures with Handles clauses receive events raised by the tab control and
    ''' each of its pages.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage

#End Region

    ''' <summary>
    ''' Both flags are Public, so code outside the form can read or set them.
    ''' </summary>
    Public m_fOk As Boolean, m_fReset As Boolean
    ''' <summary>
    ''' Colours are stored as Integer, not System.Drawing.Color, so they need converting before use
    ''' as control colours.
    ''' </summary>
    Private cCyrazo1_BackColor As Integer
    Private m_RulerBackColor As Integer
    Private m_RulerForeColor As Integer
    Private m_PromptBackColor As Integer
    Private m_PromptForeColor As Integer
    Private m_BMPBackColor As Integer
    Private m_ColorCaption1 As String
    Private m_ColorCaption2 As String
    Private m_ColorCaption3 As String
    Private m_ColorCaption4 As String
    Private m_ColorCaption5 As String
    Private m_ColorCaption6 As String
    Private m_File_PAL_ToCopy As String
    Private m_File_FNT_ToCopy As String
    Private m_File_LTP_ToCopy As String
    Private m_AutoOsnapStatus As Integer
    Private m_PaperSizes As Collection
    Private oXMLDocument As System.Xml.XmlDocument
    Private m_BackColor As Integer
    Private m_ColorindexCaption As String
    ''' <summary>
    ''' Dim at class level declares Private fields, and each of these Booleans starts as False.
    ''' </summary>
    Dim m_bInitTabPen As Boolean
    Dim m_bInitTabLocal As Boolean
    Dim m_bInitTabDimension As Boolean
End Class

Imports System
Imports System.Management
Imports Microsoft.win32

Partial Public Class Preview
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Preview))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picWorkspace = New System.Windows.Forms.Panel()
        Me.imgNoPrinters = New System.Windows.Forms.PictureBox()
        Me.lblNoPrinters = New System.Windows.Forms.Label()
        Me.picPage = New System.Windows.Forms.PictureBox()
        Me.picPrint = New System.Windows.Forms.PictureBox()
        Me.shpPaperBorder = New lanmeDor.Shape()
        Me.picPageShadow = New System.Windows.Forms.PictureBox()
        Me.picWorkspace.SuspendLayout()
        CType(Me.imgNoPrinters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.picPage.SuspendLayout()
        CType(Me.picPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPageShadow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picWorkspace
        '
        Me.picWorkspace.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.picWorkspace.Controls.Add(Me.imgNoPrinters)
        Me.picWorkspace.Controls.Add(Me.lblNoPrinters)
        Me.picWorkspace.Controls.Add(Me.picPage)
        Me.picWorkspace.Controls.Add(Me.picPageShadow)
        Me.picWorkspace.Cursor = System.Windows.Forms.Cursors.Default
        Me.picWorkspace.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picWorkspace.Location = New System.Drawing.Point(8, 8)
        Me.picWorkspace.Name = "picWorkspace"
        Me.picWorkspace.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picWorkspace.Size = New System.Drawing.Size(385, 313)
        Me.picWorkspace.TabIndex = 0
        Me.picWorkspace.TabStop = True
        '
        'imgNoPrinters
        '
        Me.imgNoPrinters.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgNoPrinters.Image = CType(resources.GetObject("imgNoPrinters.Image"), System.Drawing.Image)
        Me.imgNoPrinters.Location = New System.Drawing.Point(24, 88)
        Me.imgNoPrinters.Name = "imgNoPrinters"
        Me.imgNoPrinters.Size = New System.Drawing.Size(48, 48)
        Me.imgNoPrinters.TabIndex = 6
        Me.imgNoPrinters.TabStop = False
        Me.imgNoPrinters.Visible = False
        '
        'lblNoPrinters
        '
        Me.lblNoPrinters.BackColor = System.Drawing.Color.Transparent
        Me.lblNoPrinters.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNoPrinters.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoPrinters.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNoPrinters.Location = New System.Drawing.Point(8, 144)
        Me.lblNoPrinters.Name = "lblNoPrinters"
        Me.lblNoPrinters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNoPrinters.Size = New System.Drawing.Size(87, 29)
        Me.lblNoPrinters.TabIndex = 2
        Me.lblNoPrinters.Text = "No printers are installed"
        Me.lblNoPrinters.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblNoPrinters.Visible = False
        '
        'picPage
        '
        Me.picPage.BackColor = System.Drawing.Color.White
        Me.picPage.CausesValidation = False
        Me.picPage.Controls.Add(Me.picPrint)
        Me.picPage.Controls.Add(Me.shpPaperBorder)
        Me.picPage.Cursor = System.Windows.Forms.Cursors.Default
        Me.picPage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picPage.Location = New System.Drawing.Point(96, 16)
        Me.picPage.Name = "picPage"
        Me.picPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picPage.Size = New System.Drawing.Size(185, 249)
        Me.picPage.TabIndex = 1
        Me.picPage.TabStop = False
        '
        'picPrint
        '
        Me.picPrint.BackColor = System.Drawing.Color.White
        Me.picPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.picPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picPrint.Location = New System.Drawing.Point(32, 40)
        Me.picPrint.Name = "picPrint"
        Me.picPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picPrint.Size = New System.Drawing.Size(105, 153)
        Me.picPrint.TabIndex = 4
        Me.picPrint.TabStop = False
        '
        'shpPaperBorder
        '
        Me.shpPaperBorder.BackColor = System.Drawing.Color.Transparent
        Me.shpPaperBorder.Location = New System.Drawing.Point(16, 16)
        Me.shpPaperBorder.Name = "shpPaperBorder"
        Me.shpPaperBorder.i = lanmeDor.Shape.ShapeConstants.vbShapeRectangle
        Me.shpPaperBorder.ShapeBackColor = System.Drawing.Color.Transparent
        Me.shpPaperBorder.ShapeBackStyle = lanmeDor.Shape.BackStyleConstants.vbTransparent
        Me.shpPaperBorder.ShapeBorderColor = System.Drawing.Color.Black
        Me.shpPaperBorder.ShapeBorderStyle = lanmeDor.Shape.BorderStyleConstants.vbBSSolid
        Me.shpPaperBorder.ShapeBorderWidth = 1
        Me.shpPaperBorder.ShapeFillColor = System.Drawing.Color.Black
        Me.shpPaperBorder.ShapeFillStyle = lanmeDor.Shape.FillStyleConstants.vbFSTransparent
        Me.shpPaperBorder.Size = New System.Drawing.Size(151, 217)
        Me.shpPaperBorder.TabIndex = 5
        '
        'picPageShadow
        '
        Me.picPageShadow.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.picPageShadow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPageShadow.Cursor = System.Windows.Forms.Cursors.Default
        Me.picPageShadow.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picPageShadow.Location = New System.Drawing.Point(104, 24)
        Me.picPageShadow.Name = "picPageShadow"
        Me.picPageShadow.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picPageShadow.Size = New System.Drawing.Size(185, 249)
        Me.picPageShadow.TabIndex = 3
        Me.picPageShadow.TabStop = False
        '
        'Preview
        '
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.picWorkspace)
        Me.Name = "Preview"
        Me.Size = New System.Drawing.Size(400, 333)
        Me.picWorkspace.ResumeLayout(False)
        CType(Me.imgNoPrinters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picPage.ResumeLayout(False)
        CType(Me.picPrint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPageShadow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip

    Friend WithEvents picPrint As System.Windows.Forms.PictureBox
    Friend WithEvents shpPaperBorder As lanmeDor.Shape
    Friend WithEvents picPage As System.Windows.Forms.PictureBox
    Friend WithEvents picPageShadow As System.Windows.Forms.PictureBox
    Friend WithEvents imgNoPrinters As System.Windows.Forms.PictureBox
    Friend WithEvents lblNoPrinters As System.Windows.Forms.Label
    Friend WithEvents picWorkspace As System.Windows.Forms.Panel

    Public Event TrueTypeChange As TrueTypeChangeEventHandler
    Public Event AbortWindowChange As AbortWindowChangeEventHandler
    Public Event ColorModeChange As ColorModeChangeEventHandler
    Public Event PaperHeightChange As PaperHeightChangeEventHandler
    Public Event FontChange As FontChangeEventHandler
    Public Event FontStrikethruChange As FontStrikethruChangeEventHandler
    Public Event PaperShadowOffsetChange As PaperShadowOffsetChangeEventHandler
    Public Event FontSizeChange As FontSizeChangeEventHandler
    Public Event AbortWindowSettingsChange As AbortWindowSettingsChangeEventHandler
    Public Event PageBorderChange As PageBorderChangeEventHandler
    Public Event FontUnderlineChange As FontUnderlineChangeEventHandler
    Public Event PrinterNameChange As PrinterNameChangeEventHandler
    Public Event DeviceNameChange As DeviceNameChangeEventHandler
    Public Event FontItalicChange As FontItalicChangeEventHandler
    Public Event PaperShadowBorderStyleChange As PaperShadowBorderStyleChangeEventHandler

    Public Event PrintQualityChange As PrintQualityChangeEventHandler
    Public Event OrientationChange As OrientationChangeEventHandler
    Public Event PhysicalPageChange As PhysicalPageChangeEventHandler

End Class

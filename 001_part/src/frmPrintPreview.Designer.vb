<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintPreview
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdPrintSetup As System.Windows.Forms.Button
    Public WithEvents cmdPDF As System.Windows.Forms.Button
    Public WithEvents cmdPrintPrev As System.Windows.Forms.Button
    Public WithEvents cmdPrintNext As System.Windows.Forms.Button
    Public WithEvents cmdPrintPrint As System.Windows.Forms.Button
    Public WithEvents TXT_unitMM As System.Windows.Forms.TextBox
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintPreview))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdPrintSetup = New System.Windows.Forms.Button()
        Me.cmdPDF = New System.Windows.Forms.Button()
        Me.cmdPrintPrev = New System.Windows.Forms.Button()
        Me.cmdPrintNext = New System.Windows.Forms.Button()
        Me.cmdPrintPrint = New System.Windows.Forms.Button()
        Me.TXT_unitMM = New System.Windows.Forms.TextBox()
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Preview1 = New lanmeDor.Preview()
        Me.SuspendLayout()
        '
        'cmdPrintSetup
        '
        Me.cmdPrintSetup.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintSetup.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrintSetup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrintSetup.Location = New System.Drawing.Point(96, 0)
        Me.cmdPrintSetup.Name = "cmdPrintSetup"
        Me.cmdPrintSetup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrintSetup.Size = New System.Drawing.Size(89, 20)
        Me.cmdPrintSetup.TabIndex = 5
        Me.cmdPrintSetup.Text = "&Setup..."
        Me.cmdPrintSetup.UseVisualStyleBackColor = False
        '
        'cmdPDF
        '
        Me.cmdPDF.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPDF.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPDF.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPDF.Location = New System.Drawing.Point(472, 0)
        Me.cmdPDF.Name = "cmdPDF"
        Me.cmdPDF.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPDF.Size = New System.Drawing.Size(49, 20)
        Me.cmdPDF.TabIndex = 4
        Me.cmdPDF.Text = "PDF..."
        Me.cmdPDF.UseVisualStyleBackColor = False
        '
        'cmdPrintPrev
        '
        Me.cmdPrintPrev.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintPrev.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrintPrev.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrintPrev.Location = New System.Drawing.Point(192, 0)
        Me.cmdPrintPrev.Name = "cmdPrintPrev"
        Me.cmdPrintPrev.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrintPrev.Size = New System.Drawing.Size(137, 20)
        Me.cmdPrintPrev.TabIndex = 3
        Me.cmdPrintPrev.Text = "Prev Pg"
        Me.cmdPrintPrev.UseVisualStyleBackColor = False
        '
        'cmdPrintNext
        '
        Me.cmdPrintNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrintNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrintNext.Location = New System.Drawing.Point(328, 0)
        Me.cmdPrintNext.Name = "cmdPrintNext"
        Me.cmdPrintNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrintNext.Size = New System.Drawing.Size(137, 20)
        Me.cmdPrintNext.TabIndex = 2
        Me.cmdPrintNext.Text = "Next Pg"
        Me.cmdPrintNext.UseVisualStyleBackColor = False
        '
        'cmdPrintPrint
        '
        Me.cmdPrintPrint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrintPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrintPrint.Location = New System.Drawing.Point(0, 0)
        Me.cmdPrintPrint.Name = "cmdPrintPrint"
        Me.cmdPrintPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrintPrint.Size = New System.Drawing.Size(89, 20)
        Me.cmdPrintPrint.TabIndex = 1
        Me.cmdPrintPrint.Text = "&Print..."
        Me.cmdPrintPrint.UseVisualStyleBackColor = False
        '
        'TXT_unitMM
        '
        Me.TXT_unitMM.AcceptsReturn = True
        Me.TXT_unitMM.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_unitMM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_unitMM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_unitMM.Location = New System.Drawing.Point(584, 0)
        Me.TXT_unitMM.MaxLength = 0
        Me.TXT_unitMM.Name = "TXT_unitMM"
        Me.TXT_unitMM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_unitMM.Size = New System.Drawing.Size(65, 20)
        Me.TXT_unitMM.TabIndex = 0
        Me.TXT_unitMM.Text = "0"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(680, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(113, 17)
        Me.Label1.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(504, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(73, 17)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "1 unit ="
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(656, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(25, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "mm"
        '
        'Preview1
        '
        Me.Preview1.BackgroundImage = CType(resources.GetObject("Preview1.BackgroundImage"), System.Drawing.Image)
        Me.Preview1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Preview1.BorderStyle = lanmeDor.Preview.BorderStyleConstants.vbBSFixedSingle
        Me.Preview1.FillColor = System.Drawing.Color.Empty
        Me.Preview1.FillStyle = lanmeDor.Preview.FillStyleConstants.vbFSSolid
        Me.Preview1.FontBold = False
        Me.Preview1.FontItalic = False
        Me.Preview1.FontName = "Microsoft Sans Serif"
        Me.Preview1.FontSize = 8.25!
        Me.Preview1.FontStrikethru = False
        Me.Preview1.FontTransparent = False
        Me.Preview1.FontUnderline = False
        Me.Preview1.Location = New System.Drawing.Point(13, 27)
        Me.Preview1.MouseIcon = Nothing
        Me.Preview1.MousePointer = lanmeDor.Preview.MousePointerConstants.vbArrow
        Me.Preview1.Name = "Preview1"
        Me.Preview1.Orientation = lanmeDor.Preview.OrientationConstants.vbPortrait
        Me.Preview1.PageBorder = lanmeDor.Preview.PageBorderConstants.vbPBNone
        Me.Preview1.PaperBin = lanmeDor.Preview.PaperBinConstants.vbPRBNAuto
        Me.Preview1.PaperBorderColor = System.Drawing.Color.Black
        Me.Preview1.PaperBorderWidth = 1
        Me.Preview1.PaperShadowBorderStyle = lanmeDor.Preview.BorderStyleConstants.vbBSFixedSingle
        Me.Preview1.PaperShadowColor = System.Drawing.Color.Black
        Me.Preview1.PaperShadowOffset = 20
        Me.Preview1.PaperSize = lanmeDor.Preview.PaperSizeConstants.vbPRPSA4
        Me.Preview1.PreviewPage = 1
        Me.Preview1.PrinterName = "FinePrint"
        Me.Preview1.Size = New System.Drawing.Size(780, 424)
        Me.Preview1.TabIndex = 9
        '
        'frmPrintPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(799, 463)
        Me.Controls.Add(Me.Preview1)
        Me.Controls.Add(Me.cmdPrintSetup)
        Me.Controls.Add(Me.cmdPDF)
        Me.Controls.Add(Me.cmdPrintPrev)
        Me.Controls.Add(Me.cmdPrintNext)
        Me.Controls.Add(Me.cmdPrintPrint)
        Me.Controls.Add(Me.TXT_unitMM)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmPrintPreview"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "CYRAZO Print Preview"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Preview1 As lanmeDor.Preview
#End Region
End Class

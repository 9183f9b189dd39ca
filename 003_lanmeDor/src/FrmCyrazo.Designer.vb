<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmCyrazo
	Inherits System.Windows.Forms.Form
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCyrazo))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CCyrazo1 = New Cyrazo.cCyrazo
        Me.SuspendLayout()
        '
        'CCyrazo1
        '
        Me.CCyrazo1.AutoRedraw = True
        Me.CCyrazo1.BackColor = System.Drawing.Color.White
        Me.CCyrazo1.BackgroundImage = CType(resources.GetObject("CCyrazo1.BackgroundImage"), System.Drawing.Image)
        Me.CCyrazo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CCyrazo1.BorderStyle = Cyrazo.CyrazoBorderStyle.None
        Me.CCyrazo1.Command = Cyrazo.CyrazoCommand.NoneCommand
        Me.CCyrazo1.ContinueUndo = False
        Me.CCyrazo1.Cursor = System.Windows.Forms.Cursors.Default
        Me.CCyrazo1.filename = Nothing
        Me.CCyrazo1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.CCyrazo1.FontBold = False
        Me.CCyrazo1.FontCharset = 161
        Me.CCyrazo1.FontItalic = False
        Me.CCyrazo1.FontName = "Arial"
        Me.CCyrazo1.FontSize = 8
        Me.CCyrazo1.FontStrikethrough = False
        Me.CCyrazo1.FontUnderline = False
        Me.CCyrazo1.ForeColor = System.Drawing.Color.Black
        Me.CCyrazo1.IsChanged = False
        Me.CCyrazo1.Language = Cyrazo.CyrazoLanguage.English
        Me.CCyrazo1.Location = New System.Drawing.Point(13, 13)
        Me.CCyrazo1.LockEdit = False
        Me.CCyrazo1.Name = "CCyrazo1"
        Me.CCyrazo1.PauseCyrazo = False
        Me.CCyrazo1.PauseCyrazoEvents = False
        Me.CCyrazo1.Pen3DElevetion = 0.0!
        Me.CCyrazo1.Pen3DHeight = 3.1!
        Me.CCyrazo1.PenColor = CType(0, Short)
        Me.CCyrazo1.PenFontNumber = CType(1, Short)
        Me.CCyrazo1.PenFontScale = 1.0!
        Me.CCyrazo1.PenLayer = CType(0, Short)
        Me.CCyrazo1.PenLineStyle = CType(0, Short)
        Me.CCyrazo1.PenLineStyleScale = 1.0!
        Me.CCyrazo1.PenPointRadius = 0.2!
        Me.CCyrazo1.PenPointStyle = CType(0, Short)
        Me.CCyrazo1.PenWidth = CType(1, Short)
        Me.CCyrazo1.ScrollBars = Cyrazo.CyrazoScrollBarsStatus.Vertical_Horizon
        Me.CCyrazo1.Size = New System.Drawing.Size(287, 188)
        Me.CCyrazo1.TabIndex = 0
        Me.CCyrazo1.UndoRecorderOn = False
        Me.CCyrazo1.UserName = Nothing
        Me.CCyrazo1.UserSerialNumber = Nothing
        '
        'FrmCyrazo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(312, 213)
        Me.Controls.Add(Me.CCyrazo1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "FrmCyrazo"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CCyrazo1 As Cyrazo.cCyrazo
#End Region
End Class

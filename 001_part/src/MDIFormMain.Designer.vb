<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDIFormMain
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		m_Instance = Me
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
	Public WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
	Public WithEvents pnlProperties As System.Windows.Forms.Panel
	Public WithEvents pnlPrompt As System.Windows.Forms.Panel
	Public WithEvents Splitter1 As System.Windows.Forms.Splitter
	Public WithEvents Splitter2 As System.Windows.Forms.Splitter
	Public ImageFontList As System.Windows.Forms.ImageList
	Public WithEvents Prompt1 As Prompt
	Friend WithEvents cCyrazoMain As Cyrazo.cCyrazo
	Friend WithEvents cCyrazoTemp As Cyrazo.cCyrazo
	Friend WithEvents CyrazoProperties1 As CyrazoProperties
	Friend WithEvents CommonProperties1 As CommonProperties
	Friend WithEvents LineProperties1 As LineProperties
	Friend WithEvents ArcProperties1 As ArcProperties
	Friend WithEvents EllipseProperties1 As EllipseProperties
	Friend WithEvents PolylineProperties1 As PolylineProperties
	Friend WithEvents PointProperties1 As PointProperties
	Friend WithEvents TextProperties1 As TextProperties
	Friend WithEvents BlockProperties1 As BlockProperties
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
		Me.pnlProperties = New System.Windows.Forms.Panel
		Me.pnlPrompt = New System.Windows.Forms.Panel
		Me.Splitter1 = New System.Windows.Forms.Splitter
		Me.Splitter2 = New System.Windows.Forms.Splitter
		Me.ImageFontList = New System.Windows.Forms.ImageList(Me.components)
		Me.Prompt1 = New Prompt
		Me.cCyrazoMain = New Cyrazo.cCyrazo
		Me.cCyrazoTemp = New Cyrazo.cCyrazo
		Me.CyrazoProperties1 = New CyrazoProperties
		Me.CommonProperties1 = New CommonProperties
		Me.LineProperties1 = New LineProperties
		Me.ArcProperties1 = New ArcProperties
		Me.EllipseProperties1 = New EllipseProperties
		Me.PolylineProperties1 = New PolylineProperties
		Me.PointProperties1 = New PointProperties
		Me.TextProperties1 = New TextProperties
		Me.BlockProperties1 = New BlockProperties
		Me.pnlProperties.SuspendLayout()
		Me.pnlPrompt.SuspendLayout()
		Me.SuspendLayout()
		'
		'MenuStrip1
		'
		Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
		Me.MenuStrip1.Name = "MenuStrip1"
		Me.MenuStrip1.Size = New System.Drawing.Size(792, 24)
		Me.MenuStrip1.TabIndex = 0
		'
		'pnlProperties
		'
		Me.pnlProperties.AutoScroll = True
		Me.pnlProperties.Controls.Add(Me.CyrazoProperties1)
		Me.pnlProperties.Controls.Add(Me.CommonProperties1)
		Me.pnlProperties.Controls.Add(Me.LineProperties1)
		Me.pnlProperties.Controls.Add(Me.ArcProperties1)
		Me.pnlProperties.Controls.Add(Me.EllipseProperties1)
		Me.pnlProperties.Controls.Add(Me.PolylineProperties1)
		Me.pnlProperties.Controls.Add(Me.PointProperties1)
		Me.pnlProperties.Controls.Add(Me.TextProperties1)
		Me.pnlProperties.Controls.Add(Me.BlockProperties1)
		Me.pnlProperties.Controls.Add(Me.cCyrazoMain)
		Me.pnlProperties.Controls.Add(Me.cCyrazoTemp)
		Me.pnlProperties.Dock = System.Windows.Forms.DockStyle.Right
		Me.pnlProperties.Location = New System.Drawing.Point(552, 24)
		Me.pnlProperties.Name = "pnlProperties"
		Me.pnlProperties.Size = New System.Drawing.Size(240, 433)
		Me.pnlProperties.TabIndex = 1
		'
		'cCyrazoMain
		'
		Me.cCyrazoMain.Location = New System.Drawing.Point(0, 0)
		Me.cCyrazoMain.Name = "cCyrazoMain"
		Me.cCyrazoMain.Size = New System.Drawing.Size(100, 100)
		Me.cCyrazoMain.Visible = False
		'
		'cCyrazoTemp
		'
		Me.cCyrazoTemp.Location = New System.Drawing.Point(0, 0)
		Me.cCyrazoTemp.Name = "cCyrazoTemp"
		Me.cCyrazoTemp.Size = New System.Drawing.Size(400, 100)
		Me.cCyrazoTemp.Visible = False
		'
		'Splitter2
		'
		Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
		Me.Splitter2.Location = New System.Drawing.Point(548, 24)
		Me.Splitter2.Name = "Splitter2"
		Me.Splitter2.Size = New System.Drawing.Size(4, 433)
		Me.Splitter2.TabIndex = 2
		Me.Splitter2.TabStop = False
		'
		'pnlPrompt
		'
		Me.pnlPrompt.Controls.Add(Me.Prompt1)
		Me.pnlPrompt.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlPrompt.Location = New System.Drawing.Point(0, 461)
		Me.pnlPrompt.Name = "pnlPrompt"
		Me.pnlPrompt.Size = New System.Drawing.Size(548, 80)
		Me.pnlPrompt.TabIndex = 3
		'
		'Prompt1
		'
		Me.Prompt1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Prompt1.Location = New System.Drawing.Point(0, 0)
		Me.Prompt1.Name = "Prompt1"
		Me.Prompt1.Size = New System.Drawing.Size(548, 80)
		Me.Prompt1.TabIndex = 0
		'
		'Splitter1
		'
		Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Splitter1.Location = New System.Drawing.Point(0, 457)
		Me.Splitter1.Name = "Splitter1"
		Me.Splitter1.Size = New System.Drawing.Size(548, 4)
		Me.Splitter1.TabIndex = 4
		Me.Splitter1.TabStop = False
		'
		'ImageFontList
		'
		Me.ImageFontList.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
		Me.ImageFontList.ImageSize = New System.Drawing.Size(16, 16)
		Me.ImageFontList.TransparentColor = System.Drawing.Color.Transparent
		'
		'MDIFormMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(792, 541)
		Me.Controls.Add(Me.Splitter1)
		Me.Controls.Add(Me.pnlPrompt)
		Me.Controls.Add(Me.Splitter2)
		Me.Controls.Add(Me.pnlProperties)
		Me.Controls.Add(Me.MenuStrip1)
		Me.IsMdiContainer = True
		Me.KeyPreview = True
		Me.MainMenuStrip = Me.MenuStrip1
		Me.Name = "MDIFormMain"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
		Me.Text = "CYRAZO-CAD"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.pnlProperties.ResumeLayout(False)
		Me.pnlPrompt.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class

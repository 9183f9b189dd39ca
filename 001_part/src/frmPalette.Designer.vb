<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmPalette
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
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents _picColor_0 As System.Windows.Forms.PictureBox
	Public WithEvents picContainer As System.Windows.Forms.Panel
	Public WithEvents picColor As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container
Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
Me.Timer1 = New System.Windows.Forms.Timer(components)
Me.picContainer = New System.Windows.Forms.Panel
Me._picColor_0 = New System.Windows.Forms.PictureBox
Me.picColor = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(components)
Me.picContainer.SuspendLayout()
CType(Me._picColor_0, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.picColor, System.ComponentModel.ISupportInitialize).BeginInit()
Me.SuspendLayout()
'
'Timer1
'
Me.Timer1.Interval = 1
'
'picContainer
'
Me.picContainer.BackColor = System.Drawing.SystemColors.Control
Me.picContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.picContainer.Controls.Add(Me._picColor_0)
Me.picContainer.Cursor = System.Windows.Forms.Cursors.Default
Me.picContainer.ForeColor = System.Drawing.SystemColors.ControlText
Me.picContainer.Location = New System.Drawing.Point(2, 1)
Me.picContainer.Name = "picContainer"
Me.picContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.picContainer.Size = New System.Drawing.Size(384, 384)
Me.picContainer.TabIndex = 0
Me.picContainer.TabStop = True
'
'_picColor_0
'
Me._picColor_0.BackColor = System.Drawing.SystemColors.Control
Me._picColor_0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me._picColor_0.Cursor = System.Windows.Forms.Cursors.Default
Me._picColor_0.ForeColor = System.Drawing.SystemColors.ControlText
Me.picColor.SetIndex(Me._picColor_0, CType(0, Short))
Me._picColor_0.Location = New System.Drawing.Point(0, 0)
Me._picColor_0.Name = "_picColor_0"
Me._picColor_0.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._picColor_0.Size = New System.Drawing.Size(24, 24)
Me._picColor_0.TabIndex = 1
Me._picColor_0.TabStop = False
'
'frmPalette
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6, 13)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.ScrollBar
Me.ClientSize = New System.Drawing.Size(388, 389)
Me.ControlBox = False
Me.Controls.Add(Me.picContainer)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
Me.Location = New System.Drawing.Point(1, 1)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "frmPalette"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.ShowInTaskbar = False
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
Me.picContainer.ResumeLayout(False)
CType(Me._picColor_0, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.picColor, System.ComponentModel.ISupportInitialize).EndInit()
Me.ResumeLayout(False)

End Sub
#End Region
End Class

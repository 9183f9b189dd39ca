<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Prompt
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'UserControl overrides dispose to clean up the component list.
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
	Friend WithEvents pnlPrompt As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.pnlPrompt = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'pnlPrompt
        '
        Me.pnlPrompt.BackColor = System.Drawing.Color.Black
        Me.pnlPrompt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlPrompt.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlPrompt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pnlPrompt.Location = New System.Drawing.Point(0, 0)
        Me.pnlPrompt.Name = "pnlPrompt"
        Me.pnlPrompt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlPrompt.Size = New System.Drawing.Size(153, 89)
        Me.pnlPrompt.TabIndex = 0
        '
        'Prompt
        '
        Me.Controls.Add(Me.pnlPrompt)
        Me.Name = "Prompt"
        Me.Size = New System.Drawing.Size(320, 240)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class

Namespace avDialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmDialog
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
	Public WithEvents _CMD_dialog_0 As System.Windows.Forms.Button
	Public WithEvents _TXT_dialog_0 As System.Windows.Forms.TextBox
	Public WithEvents LINE_dialog As System.Windows.Forms.Label
	Public WithEvents _LAB_dialog_0 As System.Windows.Forms.Label
	Public WithEvents CMD_dialog As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	Public WithEvents LAB_dialog As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents TXT_dialog As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDialog))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me._CMD_dialog_0 = New System.Windows.Forms.Button
		Me._TXT_dialog_0 = New System.Windows.Forms.TextBox
		Me.LINE_dialog = New System.Windows.Forms.Label
		Me._LAB_dialog_0 = New System.Windows.Forms.Label
		Me.CMD_dialog = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
		Me.LAB_dialog = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
		Me.TXT_dialog = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
		CType(Me.CMD_dialog, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.LAB_dialog, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TXT_dialog, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me._CMD_dialog_0.BackColor = System.Drawing.SystemColors.Control
		Me._CMD_dialog_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._CMD_dialog_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_dialog.SetIndex(Me._CMD_dialog_0, CType(0, Short))
		Me._CMD_dialog_0.Location = New System.Drawing.Point(24, 88)
		Me._CMD_dialog_0.Name = "_CMD_dialog_0"
		Me._CMD_dialog_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._CMD_dialog_0.Size = New System.Drawing.Size(49, 25)
		Me._CMD_dialog_0.TabIndex = 2
		Me._CMD_dialog_0.UseVisualStyleBackColor = False
		Me._CMD_dialog_0.Visible = False
		Me._TXT_dialog_0.AcceptsReturn = True
		Me._TXT_dialog_0.BackColor = System.Drawing.SystemColors.Window
		Me._TXT_dialog_0.Cursor = System.Windows.Forms.Cursors.IBeam
		Me._TXT_dialog_0.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_dialog.SetIndex(Me._TXT_dialog_0, CType(0, Short))
		Me._TXT_dialog_0.Location = New System.Drawing.Point(240, 24)
		Me._TXT_dialog_0.MaxLength = 0
		Me._TXT_dialog_0.Name = "_TXT_dialog_0"
		Me._TXT_dialog_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._TXT_dialog_0.Size = New System.Drawing.Size(10, 19)
		Me._TXT_dialog_0.TabIndex = 0
		Me._TXT_dialog_0.Text = " "
		Me._TXT_dialog_0.Visible = False
		Me.LINE_dialog.BackColor = System.Drawing.SystemColors.WindowFrame
		Me.LINE_dialog.Location = New System.Drawing.Point(24, 64)
		Me.LINE_dialog.Name = "LINE_dialog"
		Me.LINE_dialog.Size = New System.Drawing.Size(64, 1)
		Me.LINE_dialog.TabIndex = 3
		Me.LINE_dialog.Visible = False
		Me._LAB_dialog_0.AutoSize = True
		Me._LAB_dialog_0.BackColor = System.Drawing.SystemColors.Control
		Me._LAB_dialog_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._LAB_dialog_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LAB_dialog.SetIndex(Me._LAB_dialog_0, CType(0, Short))
		Me._LAB_dialog_0.Location = New System.Drawing.Point(24, 24)
		Me._LAB_dialog_0.Name = "_LAB_dialog_0"
		Me._LAB_dialog_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._LAB_dialog_0.Size = New System.Drawing.Size(0, 13)
		Me._LAB_dialog_0.TabIndex = 1
		Me._LAB_dialog_0.Visible = False
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(312, 168)
		Me.Controls.Add(Me._CMD_dialog_0)
		Me.Controls.Add(Me._TXT_dialog_0)
		Me.Controls.Add(Me.LINE_dialog)
		Me.Controls.Add(Me._LAB_dialog_0)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 24)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmDialog"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		CType(Me.CMD_dialog, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.LAB_dialog, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TXT_dialog, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
End Namespace

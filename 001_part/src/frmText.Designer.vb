<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmText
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
	Public WithEvents Text_Renamed As System.Windows.Forms.TextBox
	Public WithEvents CMD_OK As System.Windows.Forms.Button
	Public WithEvents CMD_Cancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmText))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Text_Renamed = New System.Windows.Forms.TextBox
		Me.CMD_OK = New System.Windows.Forms.Button
		Me.CMD_Cancel = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'Text_Renamed
		'
		Me.Text_Renamed.AcceptsReturn = True
		Me.Text_Renamed.BackColor = System.Drawing.SystemColors.Window
		Me.Text_Renamed.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text_Renamed.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text_Renamed.Location = New System.Drawing.Point(8, 8)
		Me.Text_Renamed.MaxLength = 0
		Me.Text_Renamed.Multiline = True
		Me.Text_Renamed.Name = "Text_Renamed"
		Me.Text_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text_Renamed.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.Text_Renamed.Size = New System.Drawing.Size(385, 113)
		Me.Text_Renamed.TabIndex = 0
		Me.Text_Renamed.WordWrap = False
		'
		'CMD_OK
		'
		Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_OK.Location = New System.Drawing.Point(240, 128)
		Me.CMD_OK.Name = "CMD_OK"
		Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_OK.Size = New System.Drawing.Size(73, 25)
		Me.CMD_OK.TabIndex = 2
		Me.CMD_OK.Text = "OK"
		Me.CMD_OK.UseVisualStyleBackColor = False
		'
		'CMD_Cancel
		'
		Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Cancel.Location = New System.Drawing.Point(324, 128)
		Me.CMD_Cancel.Name = "CMD_Cancel"
		Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Cancel.Size = New System.Drawing.Size(73, 25)
		Me.CMD_Cancel.TabIndex = 1
		Me.CMD_Cancel.Text = "Cancel"
		Me.CMD_Cancel.UseVisualStyleBackColor = False
		'
		'FrmText
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(399, 156)
		Me.Controls.Add(Me.Text_Renamed)
		Me.Controls.Add(Me.CMD_OK)
		Me.Controls.Add(Me.CMD_Cancel)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(4, 30)
		Me.Name = "FrmText"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Text"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class

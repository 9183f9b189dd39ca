<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmList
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
	Public WithEvents CMD_Cancel As System.Windows.Forms.Button
	Public WithEvents CMD_OK As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmList))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CMD_Cancel = New System.Windows.Forms.Button
		Me.CMD_OK = New System.Windows.Forms.Button
		Me.ListView1 = New System.Windows.Forms.ListView
		Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
		Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
		Me.SuspendLayout()
		'
		'CMD_Cancel
		'
		Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Cancel.Location = New System.Drawing.Point(529, 328)
		Me.CMD_Cancel.Name = "CMD_Cancel"
		Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Cancel.Size = New System.Drawing.Size(73, 25)
		Me.CMD_Cancel.TabIndex = 2
		Me.CMD_Cancel.Tag = "FrmList_Cancel"
		Me.CMD_Cancel.Text = "Cancel"
		Me.CMD_Cancel.UseVisualStyleBackColor = False
		'
		'CMD_OK
		'
		Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_OK.Location = New System.Drawing.Point(445, 328)
		Me.CMD_OK.Name = "CMD_OK"
		Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_OK.Size = New System.Drawing.Size(73, 25)
		Me.CMD_OK.TabIndex = 1
		Me.CMD_OK.Tag = "FrmList_OK"
		Me.CMD_OK.Text = "OK"
		Me.CMD_OK.UseVisualStyleBackColor = False
		'
		'ListView1
		'
		Me.ListView1.Activation = System.Windows.Forms.ItemActivation.TwoClick
		Me.ListView1.AllowColumnReorder = True
		Me.ListView1.AutoArrange = False
		Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
		Me.ListView1.GridLines = True
		Me.ListView1.Location = New System.Drawing.Point(4, 3)
		Me.ListView1.Name = "ListView1"
		Me.ListView1.Size = New System.Drawing.Size(600, 319)
		Me.ListView1.TabIndex = 3
		Me.ListView1.UseCompatibleStateImageBehavior = False
		Me.ListView1.View = System.Windows.Forms.View.Details
		'
		'ColumnHeader1
		'
		Me.ColumnHeader1.Tag = "FrmList_Command"
		Me.ColumnHeader1.Text = "Command"
		Me.ColumnHeader1.Width = 100
		'
		'ColumnHeader2
		'
		Me.ColumnHeader2.Tag = "FrmList_Description"
		Me.ColumnHeader2.Text = "Description"
		Me.ColumnHeader2.Width = 500
		'
		'FrmList
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(608, 360)
		Me.Controls.Add(Me.ListView1)
		Me.Controls.Add(Me.CMD_Cancel)
		Me.Controls.Add(Me.CMD_OK)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "FrmList"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "FrmList_Caption"
		Me.Text = "Command list"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents ListView1 As System.Windows.Forms.ListView
	Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
#End Region 
End Class

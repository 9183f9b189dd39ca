<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmArray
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
	Public WithEvents TXT_CounterY As System.Windows.Forms.TextBox
	Public WithEvents TXT_CounterX As System.Windows.Forms.TextBox
	Public WithEvents CMD_Cancel As System.Windows.Forms.Button
	Public WithEvents CMD_OK As System.Windows.Forms.Button
	Public WithEvents Lab_CounterY As System.Windows.Forms.Label
	Public WithEvents Lab_CounterX As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArray))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TXT_CounterY = New System.Windows.Forms.TextBox()
        Me.TXT_CounterX = New System.Windows.Forms.TextBox()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.Lab_CounterY = New System.Windows.Forms.Label()
        Me.Lab_CounterX = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TXT_CounterY
        '
        Me.TXT_CounterY.AcceptsReturn = True
        Me.TXT_CounterY.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_CounterY.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_CounterY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_CounterY.Location = New System.Drawing.Point(144, 40)
        Me.TXT_CounterY.MaxLength = 0
        Me.TXT_CounterY.Name = "TXT_CounterY"
        Me.TXT_CounterY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_CounterY.Size = New System.Drawing.Size(57, 19)
        Me.TXT_CounterY.TabIndex = 1
        '
        'TXT_CounterX
        '
        Me.TXT_CounterX.AcceptsReturn = True
        Me.TXT_CounterX.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_CounterX.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_CounterX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_CounterX.Location = New System.Drawing.Point(144, 8)
        Me.TXT_CounterX.MaxLength = 0
        Me.TXT_CounterX.Name = "TXT_CounterX"
        Me.TXT_CounterX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_CounterX.Size = New System.Drawing.Size(57, 19)
        Me.TXT_CounterX.TabIndex = 0
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Cancel.Location = New System.Drawing.Point(128, 72)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Cancel.Size = New System.Drawing.Size(73, 25)
        Me.CMD_Cancel.TabIndex = 2
        Me.CMD_Cancel.Tag = "FrmArray_Cancel"
        Me.CMD_Cancel.Text = "Cancel"
        Me.CMD_Cancel.UseVisualStyleBackColor = False
        '
        'CMD_OK
        '
        Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_OK.Location = New System.Drawing.Point(48, 72)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_OK.Size = New System.Drawing.Size(73, 25)
        Me.CMD_OK.TabIndex = 3
        Me.CMD_OK.Tag = "FrmArray_OK"
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = False
        '
        'Lab_CounterY
        '
        Me.Lab_CounterY.BackColor = System.Drawing.SystemColors.Control
        Me.Lab_CounterY.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lab_CounterY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lab_CounterY.Location = New System.Drawing.Point(8, 40)
        Me.Lab_CounterY.Name = "Lab_CounterY"
        Me.Lab_CounterY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lab_CounterY.Size = New System.Drawing.Size(121, 17)
        Me.Lab_CounterY.TabIndex = 5
        Me.Lab_CounterY.Tag = "FrmArray_CounterY"
        Me.Lab_CounterY.Text = "Counter Y"
        Me.Lab_CounterY.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Lab_CounterX
        '
        Me.Lab_CounterX.BackColor = System.Drawing.SystemColors.Control
        Me.Lab_CounterX.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lab_CounterX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lab_CounterX.Location = New System.Drawing.Point(8, 8)
        Me.Lab_CounterX.Name = "Lab_CounterX"
        Me.Lab_CounterX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lab_CounterX.Size = New System.Drawing.Size(121, 17)
        Me.Lab_CounterX.TabIndex = 4
        Me.Lab_CounterX.Tag = "FrmArray_CounterX"
        Me.Lab_CounterX.Text = "Counter X"
        Me.Lab_CounterX.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'FrmArray
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(208, 102)
        Me.Controls.Add(Me.TXT_CounterY)
        Me.Controls.Add(Me.TXT_CounterX)
        Me.Controls.Add(Me.CMD_Cancel)
        Me.Controls.Add(Me.CMD_OK)
        Me.Controls.Add(Me.Lab_CounterY)
        Me.Controls.Add(Me.Lab_CounterX)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmArray"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "FrmArray_Caption"
        Me.Text = "Array"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

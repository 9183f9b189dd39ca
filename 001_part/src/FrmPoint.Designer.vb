<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPoint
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
	Public WithEvents CMD_OK As System.Windows.Forms.Button
	Public WithEvents CMD_Cancel As System.Windows.Forms.Button
	Public WithEvents txtX1 As System.Windows.Forms.TextBox
	Public WithEvents txtY1 As System.Windows.Forms.TextBox
	Public WithEvents txtZ1 As System.Windows.Forms.TextBox
	Public WithEvents PointStylesCombo As System.Windows.Forms.ComboBox
    Public WithEvents Label_pointtype As System.Windows.Forms.Label
    Public WithEvents lblX1 As System.Windows.Forms.Label
    Public WithEvents lblY1 As System.Windows.Forms.Label
    Public WithEvents lblZ1 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPoint))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.CMD_OK = New System.Windows.Forms.Button
        Me.CMD_Cancel = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtX1 = New System.Windows.Forms.TextBox
        Me.txtY1 = New System.Windows.Forms.TextBox
        Me.txtZ1 = New System.Windows.Forms.TextBox
        Me.PointStylesCombo = New System.Windows.Forms.ComboBox
        Me.Label_pointtype = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.lblY1 = New System.Windows.Forms.Label
        Me.lblZ1 = New System.Windows.Forms.Label
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CMD_OK
        '
        Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_OK.Location = New System.Drawing.Point(80, 136)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_OK.Size = New System.Drawing.Size(65, 25)
        Me.CMD_OK.TabIndex = 4
        Me.CMD_OK.Tag = "FrmPoint_OK"
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = False
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Cancel.Location = New System.Drawing.Point(160, 136)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Cancel.Size = New System.Drawing.Size(65, 25)
        Me.CMD_Cancel.TabIndex = 5
        Me.CMD_Cancel.Tag = "FrmPoint_Cancel"
        Me.CMD_Cancel.Text = "Cancel"
        Me.CMD_Cancel.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtX1)
        Me.Frame1.Controls.Add(Me.txtY1)
        Me.Frame1.Controls.Add(Me.txtZ1)
        Me.Frame1.Controls.Add(Me.PointStylesCombo)
        Me.Frame1.Controls.Add(Me.Label_pointtype)
        Me.Frame1.Controls.Add(Me.lblX1)
        Me.Frame1.Controls.Add(Me.lblY1)
        Me.Frame1.Controls.Add(Me.lblZ1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 0)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(217, 129)
        Me.Frame1.TabIndex = 6
        Me.Frame1.TabStop = False
        '
        'txtX1
        '
        Me.txtX1.AcceptsReturn = True
        Me.txtX1.BackColor = System.Drawing.SystemColors.Window
        Me.txtX1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX1.Location = New System.Drawing.Point(104, 16)
        Me.txtX1.MaxLength = 0
        Me.txtX1.Name = "txtX1"
        Me.txtX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX1.Size = New System.Drawing.Size(97, 19)
        Me.txtX1.TabIndex = 0
        Me.txtX1.Text = "0.0"
        '
        'txtY1
        '
        Me.txtY1.AcceptsReturn = True
        Me.txtY1.BackColor = System.Drawing.SystemColors.Window
        Me.txtY1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY1.Location = New System.Drawing.Point(104, 40)
        Me.txtY1.MaxLength = 0
        Me.txtY1.Name = "txtY1"
        Me.txtY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY1.Size = New System.Drawing.Size(97, 19)
        Me.txtY1.TabIndex = 1
        Me.txtY1.Text = "0.0"
        '
        'txtZ1
        '
        Me.txtZ1.AcceptsReturn = True
        Me.txtZ1.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ1.Location = New System.Drawing.Point(104, 64)
        Me.txtZ1.MaxLength = 0
        Me.txtZ1.Name = "txtZ1"
        Me.txtZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ1.Size = New System.Drawing.Size(97, 19)
        Me.txtZ1.TabIndex = 2
        Me.txtZ1.Text = "0.0"
        '
        'PointStylesCombo
        '
        Me.PointStylesCombo.Location = New System.Drawing.Point(104, 96)
        Me.PointStylesCombo.Name = "PointStylesCombo"
        Me.PointStylesCombo.Size = New System.Drawing.Size(49, 21)
        Me.PointStylesCombo.TabIndex = 3
        '
        'Label_pointtype
        '
        Me.Label_pointtype.BackColor = System.Drawing.SystemColors.Control
        Me.Label_pointtype.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_pointtype.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_pointtype.Location = New System.Drawing.Point(8, 96)
        Me.Label_pointtype.Name = "Label_pointtype"
        Me.Label_pointtype.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_pointtype.Size = New System.Drawing.Size(89, 25)
        Me.Label_pointtype.TabIndex = 10
        Me.Label_pointtype.Tag = "FrmPoint_pointtype"
        Me.Label_pointtype.Text = "Point type"
        Me.Label_pointtype.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblX1
        '
        Me.lblX1.BackColor = System.Drawing.SystemColors.Control
        Me.lblX1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblX1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblX1.Location = New System.Drawing.Point(80, 16)
        Me.lblX1.Name = "lblX1"
        Me.lblX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblX1.Size = New System.Drawing.Size(17, 17)
        Me.lblX1.TabIndex = 9
        Me.lblX1.Tag = "FrmPoint_X"
        Me.lblX1.Text = "X:"
        Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblY1
        '
        Me.lblY1.BackColor = System.Drawing.SystemColors.Control
        Me.lblY1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblY1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblY1.Location = New System.Drawing.Point(80, 40)
        Me.lblY1.Name = "lblY1"
        Me.lblY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblY1.Size = New System.Drawing.Size(17, 17)
        Me.lblY1.TabIndex = 8
        Me.lblY1.Tag = "FrmPoint_Y"
        Me.lblY1.Text = "Y:"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblZ1
        '
        Me.lblZ1.BackColor = System.Drawing.SystemColors.Control
        Me.lblZ1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZ1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZ1.Location = New System.Drawing.Point(80, 64)
        Me.lblZ1.Name = "lblZ1"
        Me.lblZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZ1.Size = New System.Drawing.Size(17, 17)
        Me.lblZ1.TabIndex = 7
        Me.lblZ1.Tag = "FrmPoint_Z"
        Me.lblZ1.Text = "Z:"
        Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'FrmPoint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(231, 166)
        Me.Controls.Add(Me.CMD_OK)
        Me.Controls.Add(Me.CMD_Cancel)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPoint"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "FrmPoint_Caption"
        Me.Text = "Set point"
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

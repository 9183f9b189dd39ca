Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmEnterKey
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub
	'Form overrides dispose to clean up the component list.
	'UPGRADE_NOTE: Dispose method was upgraded to a method that overrides Dispose. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents TXT_SN As System.Windows.Forms.TextBox
	Public WithEvents LAB_REGISTER As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEnterKey))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CMD_OK = New System.Windows.Forms.Button
		Me.CMD_Cancel = New System.Windows.Forms.Button
		Me.TXT_SN = New System.Windows.Forms.TextBox
		Me.LAB_REGISTER = New System.Windows.Forms.Label
		Me.CMD_BUY = New System.Windows.Forms.Button
		Me.Button1 = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'CMD_OK
		'
		Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_OK.Location = New System.Drawing.Point(123, 69)
		Me.CMD_OK.Name = "CMD_OK"
		Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_OK.Size = New System.Drawing.Size(89, 25)
		Me.CMD_OK.TabIndex = 2
		Me.CMD_OK.Tag = "FrmEnterKey_OK"
		Me.CMD_OK.Text = "OK"
		Me.CMD_OK.UseVisualStyleBackColor = False
		'
		'CMD_Cancel
		'
		Me.CMD_Cancel.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Cancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Cancel.Location = New System.Drawing.Point(216, 69)
		Me.CMD_Cancel.Name = "CMD_Cancel"
		Me.CMD_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Cancel.Size = New System.Drawing.Size(89, 25)
		Me.CMD_Cancel.TabIndex = 1
		Me.CMD_Cancel.Tag = "FrmEnterKey_Cancel"
		Me.CMD_Cancel.Text = "Cancel"
		Me.CMD_Cancel.UseVisualStyleBackColor = False
		'
		'TXT_SN
		'
		Me.TXT_SN.AcceptsReturn = True
		Me.TXT_SN.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_SN.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_SN.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_SN.Location = New System.Drawing.Point(8, 8)
		Me.TXT_SN.MaxLength = 0
		Me.TXT_SN.Name = "TXT_SN"
		Me.TXT_SN.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_SN.Size = New System.Drawing.Size(297, 20)
		Me.TXT_SN.TabIndex = 0
		'
		'LAB_REGISTER
		'
		Me.LAB_REGISTER.BackColor = System.Drawing.SystemColors.Control
		Me.LAB_REGISTER.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_REGISTER.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LAB_REGISTER.Location = New System.Drawing.Point(8, 32)
		Me.LAB_REGISTER.Name = "LAB_REGISTER"
		Me.LAB_REGISTER.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_REGISTER.Size = New System.Drawing.Size(297, 33)
		Me.LAB_REGISTER.TabIndex = 3
		Me.LAB_REGISTER.Tag = "FrmEnterKey_Register"
		Me.LAB_REGISTER.Text = "Enter your serial number to register Cyrazo-CAD"
		'
		'CMD_BUY
		'
		Me.CMD_BUY.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_BUY.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_BUY.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_BUY.Location = New System.Drawing.Point(8, 69)
		Me.CMD_BUY.Name = "CMD_BUY"
		Me.CMD_BUY.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_BUY.Size = New System.Drawing.Size(109, 25)
		Me.CMD_BUY.TabIndex = 4
		Me.CMD_BUY.Tag = "FrmEnterKey_BUY"
		Me.CMD_BUY.Text = "Buy now"
		Me.CMD_BUY.UseVisualStyleBackColor = False
		'
		'Button1
		'
		Me.Button1.BackColor = System.Drawing.SystemColors.Control
		Me.Button1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Button1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Button1.Location = New System.Drawing.Point(8, 100)
		Me.Button1.Name = "Button1"
		Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Button1.Size = New System.Drawing.Size(109, 25)
		Me.Button1.TabIndex = 5
		Me.Button1.Tag = "DEACTIVATE"
		Me.Button1.Text = "DEACTIVATE"
		Me.Button1.UseVisualStyleBackColor = False
		'
		'FrmEnterKey
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(313, 100)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.CMD_BUY)
		Me.Controls.Add(Me.CMD_OK)
		Me.Controls.Add(Me.CMD_Cancel)
		Me.Controls.Add(Me.TXT_SN)
		Me.Controls.Add(Me.LAB_REGISTER)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 29)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmEnterKey"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "FrmEnterKey_Caption"
		Me.Text = "Register Cyrazo-CAD"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents CMD_BUY As System.Windows.Forms.Button
#End Region

	Public WithEvents Button1 As System.Windows.Forms.Button
End Class

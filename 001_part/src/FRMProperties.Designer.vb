Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRMProperties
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
    Public WithEvents CMD_Close As System.Windows.Forms.Button
    Public WithEvents TXT_Objects As System.Windows.Forms.TextBox
    Public WithEvents TXT_Description As System.Windows.Forms.TextBox
    Public WithEvents CMD_OK As System.Windows.Forms.Button
    Public WithEvents LB_MaxObjects As System.Windows.Forms.Label
    Public WithEvents LB_Description As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRMProperties))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CMD_Close = New System.Windows.Forms.Button
		Me.TXT_Objects = New System.Windows.Forms.TextBox
		Me.TXT_Description = New System.Windows.Forms.TextBox
		Me.CMD_OK = New System.Windows.Forms.Button
		Me.LB_MaxObjects = New System.Windows.Forms.Label
		Me.LB_Description = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_Close.Location = New System.Drawing.Point(376, 64)
		Me.CMD_Close.Name = "CMD_Close"
		Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
		Me.CMD_Close.TabIndex = 5
		Me.CMD_Close.Text = "Close"
		Me.CMD_Close.UseVisualStyleBackColor = False
		Me.TXT_Objects.AcceptsReturn = True
		Me.TXT_Objects.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Objects.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.TXT_Objects.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Objects.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_Objects.Location = New System.Drawing.Point(120, 32)
		Me.TXT_Objects.MaxLength = 0
		Me.TXT_Objects.Name = "TXT_Objects"
		Me.TXT_Objects.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Objects.Size = New System.Drawing.Size(65, 19)
		Me.TXT_Objects.TabIndex = 4
		Me.TXT_Description.AcceptsReturn = True
		Me.TXT_Description.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Description.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Description.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_Description.Location = New System.Drawing.Point(120, 8)
		Me.TXT_Description.MaxLength = 0
		Me.TXT_Description.Name = "TXT_Description"
		Me.TXT_Description.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Description.Size = New System.Drawing.Size(321, 19)
		Me.TXT_Description.TabIndex = 3
		Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
		Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMD_OK.Location = New System.Drawing.Point(304, 64)
		Me.CMD_OK.Name = "CMD_OK"
		Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMD_OK.Size = New System.Drawing.Size(65, 25)
		Me.CMD_OK.TabIndex = 2
		Me.CMD_OK.Text = "OK"
		Me.CMD_OK.UseVisualStyleBackColor = False
		Me.LB_MaxObjects.BackColor = System.Drawing.SystemColors.Control
		Me.LB_MaxObjects.Cursor = System.Windows.Forms.Cursors.Default
		Me.LB_MaxObjects.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LB_MaxObjects.Location = New System.Drawing.Point(8, 32)
		Me.LB_MaxObjects.Name = "LB_MaxObjects"
		Me.LB_MaxObjects.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LB_MaxObjects.Size = New System.Drawing.Size(113, 17)
		Me.LB_MaxObjects.TabIndex = 1
		Me.LB_MaxObjects.Text = "Max objects"
		Me.LB_Description.BackColor = System.Drawing.SystemColors.Control
		Me.LB_Description.Cursor = System.Windows.Forms.Cursors.Default
		Me.LB_Description.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LB_Description.Location = New System.Drawing.Point(8, 8)
		Me.LB_Description.Name = "LB_Description"
		Me.LB_Description.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LB_Description.Size = New System.Drawing.Size(105, 17)
		Me.LB_Description.TabIndex = 0
		Me.LB_Description.Text = "Description"
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(453, 96)
		Me.Controls.Add(CMD_Close)
		Me.Controls.Add(TXT_Objects)
		Me.Controls.Add(TXT_Description)
		Me.Controls.Add(CMD_OK)
		Me.Controls.Add(LB_MaxObjects)
		Me.Controls.Add(LB_Description)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FRMProperties"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Properties"
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class

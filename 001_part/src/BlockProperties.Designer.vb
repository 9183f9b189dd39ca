Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BlockProperties
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			Call UserControl_Terminate()
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents txtKey As System.Windows.Forms.TextBox
	Friend WithEvents lblKey As System.Windows.Forms.Label
	Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
	Friend WithEvents txtY As System.Windows.Forms.TextBox
	Friend WithEvents txtX As System.Windows.Forms.TextBox
	Friend WithEvents cmdPickPoint As System.Windows.Forms.Button
	Friend WithEvents txtZ As System.Windows.Forms.TextBox
	Friend WithEvents lblY1 As System.Windows.Forms.Label
	Friend WithEvents lblX1 As System.Windows.Forms.Label
	Friend WithEvents lblZ1 As System.Windows.Forms.Label
	Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Frame2 = New System.Windows.Forms.GroupBox()
		Me.txtKey = New System.Windows.Forms.TextBox()
		Me.lblKey = New System.Windows.Forms.Label()
		Me.Frame1 = New System.Windows.Forms.GroupBox()
		Me.txtY = New System.Windows.Forms.TextBox()
		Me.txtX = New System.Windows.Forms.TextBox()
		Me.cmdPickPoint = New System.Windows.Forms.Button()
		Me.txtZ = New System.Windows.Forms.TextBox()
		Me.lblY1 = New System.Windows.Forms.Label()
		Me.lblX1 = New System.Windows.Forms.Label()
		Me.lblZ1 = New System.Windows.Forms.Label()
		Me.Frame2.SuspendLayout()
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.txtKey)
		Me.Frame2.Controls.Add(Me.lblKey)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(8, 139)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(161, 57)
		Me.Frame2.TabIndex = 8
		Me.Frame2.TabStop = False
		Me.Frame2.Tag = "OTHER_PROPS"
		Me.Frame2.Text = "Other properties"
		'
		'txtKey
		'
		Me.txtKey.AcceptsReturn = True
		Me.txtKey.BackColor = System.Drawing.SystemColors.Window
		Me.txtKey.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtKey.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtKey.Location = New System.Drawing.Point(56, 24)
		Me.txtKey.MaxLength = 0
		Me.txtKey.Name = "txtKey"
		Me.txtKey.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtKey.Size = New System.Drawing.Size(97, 20)
		Me.txtKey.TabIndex = 9
		'
		'lblKey
		'
		Me.lblKey.BackColor = System.Drawing.SystemColors.Control
		Me.lblKey.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblKey.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblKey.Location = New System.Drawing.Point(8, 24)
		Me.lblKey.Name = "lblKey"
		Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblKey.Size = New System.Drawing.Size(41, 17)
		Me.lblKey.TabIndex = 10
		Me.lblKey.Tag = "KEY"
		Me.lblKey.Text = "Key:"
		Me.lblKey.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.txtY)
		Me.Frame1.Controls.Add(Me.txtX)
		Me.Frame1.Controls.Add(Me.cmdPickPoint)
		Me.Frame1.Controls.Add(Me.txtZ)
		Me.Frame1.Controls.Add(Me.lblY1)
		Me.Frame1.Controls.Add(Me.lblX1)
		Me.Frame1.Controls.Add(Me.lblZ1)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(8, 8)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(161, 127)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.Frame1.Tag = "INSERTION_POINT"
		Me.Frame1.Text = "Insertion point"
		'
		'txtY
		'
		Me.txtY.AcceptsReturn = True
		Me.txtY.BackColor = System.Drawing.SystemColors.Window
		Me.txtY.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtY.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtY.Location = New System.Drawing.Point(32, 48)
		Me.txtY.MaxLength = 0
		Me.txtY.Name = "txtY"
		Me.txtY.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtY.Size = New System.Drawing.Size(97, 20)
		Me.txtY.TabIndex = 4
		'
		'txtX
		'
		Me.txtX.AcceptsReturn = True
		Me.txtX.BackColor = System.Drawing.SystemColors.Window
		Me.txtX.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtX.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtX.Location = New System.Drawing.Point(32, 24)
		Me.txtX.MaxLength = 0
		Me.txtX.Name = "txtX"
		Me.txtX.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtX.Size = New System.Drawing.Size(97, 20)
		Me.txtX.TabIndex = 3
		'
		'cmdPickPoint
		'
		Me.cmdPickPoint.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPickPoint.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPickPoint.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPickPoint.Location = New System.Drawing.Point(32, 96)
		Me.cmdPickPoint.Name = "cmdPickPoint"
		Me.cmdPickPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPickPoint.Size = New System.Drawing.Size(97, 24)
		Me.cmdPickPoint.TabIndex = 2
		Me.cmdPickPoint.Tag = "PICK_POINT"
		Me.cmdPickPoint.Text = "Pick point"
		Me.cmdPickPoint.UseVisualStyleBackColor = False
		'
		'txtZ
		'
		Me.txtZ.AcceptsReturn = True
		Me.txtZ.BackColor = System.Drawing.SystemColors.Window
		Me.txtZ.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtZ.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtZ.Location = New System.Drawing.Point(32, 72)
		Me.txtZ.MaxLength = 0
		Me.txtZ.Name = "txtZ"
		Me.txtZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtZ.Size = New System.Drawing.Size(97, 20)
		Me.txtZ.TabIndex = 1
		'
		'lblY1
		'
		Me.lblY1.BackColor = System.Drawing.SystemColors.Control
		Me.lblY1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblY1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblY1.Location = New System.Drawing.Point(8, 48)
		Me.lblY1.Name = "lblY1"
		Me.lblY1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblY1.Size = New System.Drawing.Size(17, 17)
		Me.lblY1.TabIndex = 7
		Me.lblY1.Text = "Y:"
		Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblX1
		'
		Me.lblX1.BackColor = System.Drawing.SystemColors.Control
		Me.lblX1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX1.Location = New System.Drawing.Point(8, 24)
		Me.lblX1.Name = "lblX1"
		Me.lblX1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblX1.Size = New System.Drawing.Size(17, 17)
		Me.lblX1.TabIndex = 6
		Me.lblX1.Text = "X:"
		Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblZ1
		'
		Me.lblZ1.BackColor = System.Drawing.SystemColors.Control
		Me.lblZ1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblZ1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblZ1.Location = New System.Drawing.Point(8, 72)
		Me.lblZ1.Name = "lblZ1"
		Me.lblZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblZ1.Size = New System.Drawing.Size(17, 17)
		Me.lblZ1.TabIndex = 5
		Me.lblZ1.Text = "Z:"
		Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'BlockProperties
		'
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame1)
		Me.Name = "BlockProperties"
		Me.Size = New System.Drawing.Size(177, 203)
		Me.Frame2.ResumeLayout(False)
		Me.Frame2.PerformLayout()
		Me.Frame1.ResumeLayout(False)
		Me.Frame1.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Frame1 = New System.Windows.Forms.GroupBox
		Label3 = New System.Windows.Forms.Label
		Picture1 = New System.Windows.Forms.PictureBox
		Label5 = New System.Windows.Forms.Label
		Label6 = New System.Windows.Forms.Label
		Label4 = New System.Windows.Forms.Label
		Label2 = New System.Windows.Forms.Label
		Label1 = New System.Windows.Forms.Label
		Timer1 = New System.Windows.Forms.Timer(Me.components)
		Frame1.SuspendLayout()
		CType(Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Frame1.BackColor = System.Drawing.SystemColors.Window
		Frame1.Controls.Add(Label3)
		Frame1.Controls.Add(Picture1)
		Frame1.Controls.Add(Label5)
		Frame1.Controls.Add(Label6)
		Frame1.Controls.Add(Label4)
		Frame1.Controls.Add(Label2)
		Frame1.Controls.Add(Label1)
		Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Frame1.Location = New System.Drawing.Point(8, 3)
		Frame1.Name = "Frame1"
		Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Frame1.Size = New System.Drawing.Size(451, 218)
		Frame1.TabIndex = 0
		Frame1.TabStop = False
		Label3.BackColor = System.Drawing.SystemColors.Window
		Label3.Cursor = System.Windows.Forms.Cursors.UpArrow
		Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
		Label3.ForeColor = System.Drawing.SystemColors.Highlight
		Label3.Location = New System.Drawing.Point(164, 69)
		Label3.Name = "Label3"
		Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Label3.Size = New System.Drawing.Size(172, 17)
		Label3.TabIndex = 3
		Label3.Text = "info@vendor.example"
		Picture1.BackColor = System.Drawing.SystemColors.Window
		Picture1.Cursor = System.Windows.Forms.Cursors.UpArrow
		Picture1.ForeColor = System.Drawing.SystemColors.WindowText
		Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
		Picture1.Location = New System.Drawing.Point(8, 144)
		Picture1.Name = "Picture1"
		Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Picture1.Size = New System.Drawing.Size(435, 70)
		Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Picture1.TabIndex = 7
		Picture1.TabStop = False
		Label5.BackColor = System.Drawing.SystemColors.Window
		Label5.Cursor = System.Windows.Forms.Cursors.UpArrow
		Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
		Label5.ForeColor = System.Drawing.SystemColors.Highlight
		Label5.Location = New System.Drawing.Point(39, 110)
		Label5.Name = "Label5"
		Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Label5.Size = New System.Drawing.Size(370, 17)
		Label5.TabIndex = 6
		Label5.Text = "https://store.vendor.example/en/product/cyrazo-vector-net"
		Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Label6.BackColor = System.Drawing.SystemColors.Window
		Label6.Cursor = System.Windows.Forms.Cursors.Default
		Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
		Label6.ForeColor = System.Drawing.SystemColors.ControlText
		Label6.Location = New System.Drawing.Point(77, 93)
		Label6.Name = "Label6"
		Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Label6.Size = New System.Drawing.Size(281, 17)
		Label6.TabIndex = 5
		Label6.Text = "buy now online from:"
		Label6.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Label4.BackColor = System.Drawing.SystemColors.Window
		Label4.Cursor = System.Windows.Forms.Cursors.Default
		Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
		Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Label4.Location = New System.Drawing.Point(122, 69)
		Label4.Name = "Label4"
		Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Label4.Size = New System.Drawing.Size(46, 17)
		Label4.TabIndex = 4
		Label4.Text = "email:"
		Label2.BackColor = System.Drawing.SystemColors.Window
		Label2.Cursor = System.Windows.Forms.Cursors.Default
		Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
		Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Label2.Location = New System.Drawing.Point(77, 45)
		Label2.Name = "Label2"
		Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Label2.Size = New System.Drawing.Size(281, 17)
		Label2.TabIndex = 2
		Label2.Text = "Copyright © 1993-2021 Example Vendor Corp"
		Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Label1.AutoSize = True
		Label1.BackColor = System.Drawing.SystemColors.Window
		Label1.Cursor = System.Windows.Forms.Cursors.Default
		Label1.ForeColor = System.Drawing.SystemColors.WindowFrame
		Label1.Location = New System.Drawing.Point(122, 16)
		Label1.Name = "Label1"
		Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Label1.Size = New System.Drawing.Size(0, 13)
		Label1.TabIndex = 1
		Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
		Timer1.Interval = 1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(466, 228)
        Me.Controls.Add(Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(2, 18)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About (nag screen)"
        Frame1.ResumeLayout(False)
        Frame1.PerformLayout()
        CType(Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class

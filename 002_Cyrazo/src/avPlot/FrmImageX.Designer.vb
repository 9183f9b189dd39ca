Namespace avPlot
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class FrmImageX
        Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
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
        Public WithEvents Picture2 As System.Windows.Forms.PictureBox
        Public WithEvents Picture1 As System.Windows.Forms.PictureBox
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmImageX))
            Me.components = New System.ComponentModel.Container()
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
            Me.Picture2 = New System.Windows.Forms.PictureBox
            Me.Picture1 = New System.Windows.Forms.PictureBox
            Me.SuspendLayout()
            '
            'ToolTip1
            '
            Me.ToolTip1.Active = True
            '
            'FrmImageX
            '
            Me.Text = "Form1"
            Me.ClientSize = New System.Drawing.Size(401, 294)
            Me.Location = New System.Drawing.Point(4, 23)
            Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Me.ControlBox = True
            Me.Enabled = True
            Me.KeyPreview = False
            Me.MaximizeBox = True
            Me.MinimizeBox = True
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ShowInTaskbar = True
            Me.HelpButton = False
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            Me.Name = "FrmImageX"
            '
            'Picture2
            '
            Me.Picture2.Size = New System.Drawing.Size(73, 33)
            Me.Picture2.Location = New System.Drawing.Point(224, 248)
            Me.Picture2.TabIndex = 1
            Me.Picture2.Dock = System.Windows.Forms.DockStyle.None
            Me.Picture2.BackColor = System.Drawing.SystemColors.Control
            Me.Picture2.CausesValidation = True
            Me.Picture2.Enabled = True
            Me.Picture2.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
            Me.Picture2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Picture2.TabStop = True
            Me.Picture2.Visible = True
            Me.Picture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.Picture2.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.Picture2.Name = "Picture2"
            '
            'Picture1
            '
            Me.Picture1.Size = New System.Drawing.Size(367, 239)
            Me.Picture1.Location = New System.Drawing.Point(0, 0)
            Me.Picture1.TabIndex = 0
            Me.Picture1.Dock = System.Windows.Forms.DockStyle.None
            Me.Picture1.BackColor = System.Drawing.SystemColors.Control
            Me.Picture1.CausesValidation = True
            Me.Picture1.Enabled = True
            Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
            Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Picture1.TabStop = True
            Me.Picture1.Visible = True
            Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.Picture1.Name = "Picture1"
            Me.Controls.Add(Me.Picture2)
            Me.Controls.Add(Me.Picture1)
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub
#End Region
    End Class
End Namespace

Namespace avEdit
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAvEdit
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
    Public WithEvents CMD_CANCEL As System.Windows.Forms.Button
    Public WithEvents CMD_OK As System.Windows.Forms.Button
    Public WithEvents TXT_edit As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAvEdit))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.CMD_CANCEL = New System.Windows.Forms.Button()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.TXT_edit = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        Me.ToolTip1.Active = True
        Me.ClientSize = New System.Drawing.Size(453, 297)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.KeyPreview = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.ControlBox = True
        Me.Enabled = True
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = True
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "frmAvEdit"
        Me.CMD_CANCEL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CMD_CANCEL.Text = "CANCEL"
        Me.CMD_CANCEL.Size = New System.Drawing.Size(73, 25)
        Me.CMD_CANCEL.Location = New System.Drawing.Point(360, 256)
        Me.CMD_CANCEL.TabIndex = 2
        Me.CMD_CANCEL.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_CANCEL.CausesValidation = True
        Me.CMD_CANCEL.Enabled = True
        Me.CMD_CANCEL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_CANCEL.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_CANCEL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_CANCEL.TabStop = True
        Me.CMD_CANCEL.Name = "CMD_CANCEL"
        Me.CMD_OK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.Size = New System.Drawing.Size(57, 25)
        Me.CMD_OK.Location = New System.Drawing.Point(8, 256)
        Me.CMD_OK.TabIndex = 1
        Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_OK.CausesValidation = True
        Me.CMD_OK.Enabled = True
        Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_OK.TabStop = True
        Me.CMD_OK.Name = "CMD_OK"
        Me.TXT_edit.AutoSize = False
        Me.TXT_edit.Size = New System.Drawing.Size(425, 225)
        Me.TXT_edit.Location = New System.Drawing.Point(8, 16)
        Me.TXT_edit.Multiline = True
        Me.TXT_edit.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TXT_edit.WordWrap = False
        Me.TXT_edit.TabIndex = 0
        Me.TXT_edit.AcceptsReturn = True
        Me.TXT_edit.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.TXT_edit.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_edit.CausesValidation = True
        Me.TXT_edit.Enabled = True
        Me.TXT_edit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_edit.HideSelection = True
        Me.TXT_edit.ReadOnly = False
        Me.TXT_edit.Maxlength = 0
        Me.TXT_edit.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_edit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_edit.TabStop = True
        Me.TXT_edit.Visible = True
        Me.TXT_edit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TXT_edit.Name = "TXT_edit"
        Me.Controls.Add(CMD_CANCEL)
        Me.Controls.Add(CMD_OK)
        Me.Controls.Add(TXT_edit)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region 
End Class
End Namespace

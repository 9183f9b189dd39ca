<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Prompt
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents picPrompt As System.Windows.Forms.PictureBox
    Friend WithEvents tmrDraw As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        ToolTip1 = New System.Windows.Forms.ToolTip(components)
        picPrompt = New System.Windows.Forms.PictureBox
        tmrDraw = New System.Windows.Forms.Timer(components)
        CType(picPrompt, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'picPrompt
        '
        picPrompt.BackColor = System.Drawing.Color.Black
        picPrompt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        picPrompt.Cursor = System.Windows.Forms.Cursors.Default
        picPrompt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        picPrompt.Location = New System.Drawing.Point(0, 0)
        picPrompt.Name = "picPrompt"
        picPrompt.RightToLeft = System.Windows.Forms.RightToLeft.No
        picPrompt.Size = New System.Drawing.Size(99, 78)
        picPrompt.TabIndex = 0
        '
        'tmrDraw
        '
        tmrDraw.Enabled = True
        tmrDraw.Interval = 400
        '
        'Prompt
        '
        BackColor = System.Drawing.SystemColors.MenuText
        Controls.Add(picPrompt)
        Name = "Prompt"
        Size = New System.Drawing.Size(365, 290)
        CType(picPrompt, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)

    End Sub

End Class

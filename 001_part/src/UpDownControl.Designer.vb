<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpDownControl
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.UpDown1 = New System.Windows.Forms.DomainUpDown
        Me.SuspendLayout()
        '
        'UpDown1
        '
        Me.UpDown1.Location = New System.Drawing.Point(3, -1)
        Me.UpDown1.Name = "UpDown1"
        Me.UpDown1.Size = New System.Drawing.Size(56, 20)
        Me.UpDown1.TabIndex = 0
        '
        'UpDownControl
        '
        Me.Controls.Add(Me.UpDown1)
        Me.Name = "UpDownControl"
        Me.Size = New System.Drawing.Size(74, 22)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UpDown1 As System.Windows.Forms.DomainUpDown

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmAutoOSnap
    Inherits System.Windows.Forms.Form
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
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents Check_Node As System.Windows.Forms.CheckBox
    Public WithEvents Check_Endpoint As System.Windows.Forms.CheckBox
    Public WithEvents Check_Midpoint As System.Windows.Forms.CheckBox
    Public WithEvents Check_Perpedicular As System.Windows.Forms.CheckBox
    Public WithEvents Check_Intersection As System.Windows.Forms.CheckBox
    Public WithEvents Check_Tangent As System.Windows.Forms.CheckBox
    Public WithEvents Check_Nearest As System.Windows.Forms.CheckBox
    Public WithEvents Check_Quadrant As System.Windows.Forms.CheckBox
    Public WithEvents Frame_AutoOsnap As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAutoOSnap))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Frame_AutoOsnap = New System.Windows.Forms.GroupBox()
        Me.Check_Node = New System.Windows.Forms.CheckBox()
        Me.Check_Endpoint = New System.Windows.Forms.CheckBox()
        Me.Check_Midpoint = New System.Windows.Forms.CheckBox()
        Me.Check_Perpedicular = New System.Windows.Forms.CheckBox()
        Me.Check_Intersection = New System.Windows.Forms.CheckBox()
        Me.Check_Tangent = New System.Windows.Forms.CheckBox()
        Me.Check_Nearest = New System.Windows.Forms.CheckBox()
        Me.Check_Quadrant = New System.Windows.Forms.CheckBox()
        Me.Frame_AutoOsnap.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(248, 216)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(65, 25)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Tag = "FrmAutoOSnap_Cancel"
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(8, 216)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(65, 25)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Tag = "FrmAutoOSnap_OK"
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'Frame_AutoOsnap
        '
        Me.Frame_AutoOsnap.BackColor = System.Drawing.SystemColors.Control
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Node)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Endpoint)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Midpoint)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Perpedicular)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Intersection)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Tangent)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Nearest)
        Me.Frame_AutoOsnap.Controls.Add(Me.Check_Quadrant)
        Me.Frame_AutoOsnap.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame_AutoOsnap.Location = New System.Drawing.Point(8, 0)
        Me.Frame_AutoOsnap.Name = "Frame_AutoOsnap"
        Me.Frame_AutoOsnap.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame_AutoOsnap.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame_AutoOsnap.Size = New System.Drawing.Size(305, 209)
        Me.Frame_AutoOsnap.TabIndex = 10
        Me.Frame_AutoOsnap.TabStop = False
        '
        'Check_Node
        '
        Me.Check_Node.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Node.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Node.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Node.Location = New System.Drawing.Point(8, 184)
        Me.Check_Node.Name = "Check_Node"
        Me.Check_Node.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Node.Size = New System.Drawing.Size(193, 17)
        Me.Check_Node.TabIndex = 7
        Me.Check_Node.Tag = "FrmAutoOSnap_Node"
        Me.Check_Node.Text = "Node"
        Me.Check_Node.UseVisualStyleBackColor = False
        '
        'Check_Endpoint
        '
        Me.Check_Endpoint.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Endpoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Endpoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Endpoint.Location = New System.Drawing.Point(8, 16)
        Me.Check_Endpoint.Name = "Check_Endpoint"
        Me.Check_Endpoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Endpoint.Size = New System.Drawing.Size(193, 17)
        Me.Check_Endpoint.TabIndex = 0
        Me.Check_Endpoint.Tag = "FrmAutoOSnap_Endpoint"
        Me.Check_Endpoint.Text = "Endpoint"
        Me.Check_Endpoint.UseVisualStyleBackColor = False
        '
        'Check_Midpoint
        '
        Me.Check_Midpoint.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Midpoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Midpoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Midpoint.Location = New System.Drawing.Point(8, 40)
        Me.Check_Midpoint.Name = "Check_Midpoint"
        Me.Check_Midpoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Midpoint.Size = New System.Drawing.Size(193, 17)
        Me.Check_Midpoint.TabIndex = 1
        Me.Check_Midpoint.Tag = "FrmAutoOSnap_Midpoint"
        Me.Check_Midpoint.Text = "Midpoint"
        Me.Check_Midpoint.UseVisualStyleBackColor = False
        '
        'Check_Perpedicular
        '
        Me.Check_Perpedicular.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Perpedicular.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Perpedicular.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Perpedicular.Location = New System.Drawing.Point(8, 88)
        Me.Check_Perpedicular.Name = "Check_Perpedicular"
        Me.Check_Perpedicular.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Perpedicular.Size = New System.Drawing.Size(193, 17)
        Me.Check_Perpedicular.TabIndex = 3
        Me.Check_Perpedicular.Tag = "FrmAutoOSnap_Perpedicular"
        Me.Check_Perpedicular.Text = "Perpedicular"
        Me.Check_Perpedicular.UseVisualStyleBackColor = False
        '
        'Check_Intersection
        '
        Me.Check_Intersection.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Intersection.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Intersection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Intersection.Location = New System.Drawing.Point(8, 112)
        Me.Check_Intersection.Name = "Check_Intersection"
        Me.Check_Intersection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Intersection.Size = New System.Drawing.Size(193, 17)
        Me.Check_Intersection.TabIndex = 4
        Me.Check_Intersection.Tag = "FrmAutoOSnap_Intersection"
        Me.Check_Intersection.Text = "Intersection"
        Me.Check_Intersection.UseVisualStyleBackColor = False
        '
        'Check_Tangent
        '
        Me.Check_Tangent.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Tangent.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Tangent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Tangent.Location = New System.Drawing.Point(8, 136)
        Me.Check_Tangent.Name = "Check_Tangent"
        Me.Check_Tangent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Tangent.Size = New System.Drawing.Size(193, 17)
        Me.Check_Tangent.TabIndex = 5
        Me.Check_Tangent.Tag = "FrmAutoOSnap_Tangent"
        Me.Check_Tangent.Text = "Tangent"
        Me.Check_Tangent.UseVisualStyleBackColor = False
        '
        'Check_Nearest
        '
        Me.Check_Nearest.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Nearest.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Nearest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Nearest.Location = New System.Drawing.Point(8, 64)
        Me.Check_Nearest.Name = "Check_Nearest"
        Me.Check_Nearest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Nearest.Size = New System.Drawing.Size(193, 17)
        Me.Check_Nearest.TabIndex = 2
        Me.Check_Nearest.Tag = "FrmAutoOSnap_Nearest"
        Me.Check_Nearest.Text = "Nearest"
        Me.Check_Nearest.UseVisualStyleBackColor = False
        '
        'Check_Quadrant
        '
        Me.Check_Quadrant.BackColor = System.Drawing.SystemColors.Control
        Me.Check_Quadrant.Cursor = System.Windows.Forms.Cursors.Default
        Me.Check_Quadrant.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Check_Quadrant.Location = New System.Drawing.Point(8, 160)
        Me.Check_Quadrant.Name = "Check_Quadrant"
        Me.Check_Quadrant.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Check_Quadrant.Size = New System.Drawing.Size(193, 17)
        Me.Check_Quadrant.TabIndex = 6
        Me.Check_Quadrant.Tag = "FrmAutoOSnap_Quadrant"
        Me.Check_Quadrant.Text = "Quadrant"
        Me.Check_Quadrant.UseVisualStyleBackColor = False
        '
        'FrmAutoOSnap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(320, 245)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame_AutoOsnap)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAutoOSnap"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "FrmAutoOSnap_Caption"
        Me.Text = "Auto OSnap"
        Me.Frame_AutoOsnap.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

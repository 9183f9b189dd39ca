<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRecentFiles
#Region "Código generado por el Diseñador de Windows Forms "
	
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
        'Llamada requerida por el Diseñador de Windows Forms.
		InitializeComponent()
	End Sub
	
	'Form reemplaza a Dispose para limpiar la lista de componentes.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	Private components As System.ComponentModel.IContainer

	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CMD_Clear As System.Windows.Forms.Button
    Public WithEvents CMD_OK As System.Windows.Forms.Button
    Public WithEvents CMD_Close As System.Windows.Forms.Button
    Public WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Public WithEvents ilsIcons As System.Windows.Forms.ImageList
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar utilizando el Diseñador de Windows Forms.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRecentFiles))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CMD_Clear = New System.Windows.Forms.Button
        Me.CMD_OK = New System.Windows.Forms.Button
        Me.CMD_Close = New System.Windows.Forms.Button
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.ilsIcons = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CMD_Clear
        '
        Me.CMD_Clear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CMD_Clear.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Clear.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Clear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Clear.Location = New System.Drawing.Point(8, 209)
        Me.CMD_Clear.Name = "CMD_Clear"
        Me.CMD_Clear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Clear.Size = New System.Drawing.Size(97, 25)
        Me.CMD_Clear.TabIndex = 3
        Me.CMD_Clear.Text = "Clear"
        Me.CMD_Clear.UseVisualStyleBackColor = False
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_OK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_OK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_OK.Location = New System.Drawing.Point(376, 209)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_OK.Size = New System.Drawing.Size(65, 25)
        Me.CMD_OK.TabIndex = 2
        Me.CMD_OK.Text = "OK"
        Me.CMD_OK.UseVisualStyleBackColor = False
        '
        'CMD_Close
        '
        Me.CMD_Close.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Close.Location = New System.Drawing.Point(448, 209)
        Me.CMD_Close.Name = "CMD_Close"
        Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
        Me.CMD_Close.TabIndex = 1
        Me.CMD_Close.Text = "Close"
        Me.CMD_Close.UseVisualStyleBackColor = False
        '
        'DataGridView1
        '
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(523, 201)
        Me.DataGridView1.TabIndex = 4
        '
        'ilsIcons
        '
        Me.ilsIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ilsIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilsIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'FrmRecentFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(523, 242)
        Me.Controls.Add(Me.CMD_Clear)
        Me.Controls.Add(Me.CMD_OK)
        Me.Controls.Add(Me.CMD_Close)
        Me.Controls.Add(Me.DataGridView1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "FrmRecentFiles"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RecentFiles"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

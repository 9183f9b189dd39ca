<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PolylineProperties
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            Call UserControl_Terminate()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents UDElevation As UpDownControl
    Friend WithEvents UDHeight As UpDownControl
    Friend WithEvents lblElevation As System.Windows.Forms.Label
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdPickPoint As System.Windows.Forms.Button
    Friend WithEvents UDVertex As UpDownControl
    Friend WithEvents lblVertexCount As System.Windows.Forms.Label
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtZ1 As System.Windows.Forms.TextBox
    Friend WithEvents txtX1 As System.Windows.Forms.TextBox
    Friend WithEvents txtY1 As System.Windows.Forms.TextBox
    Friend WithEvents lblZ1 As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents lblY1 As System.Windows.Forms.Label
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents cmdFill As System.Windows.Forms.Button
    Friend WithEvents PaletteButton1 As PaletteButton
    Friend WithEvents LineStylesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UDWidth As UpDownControl
    Friend WithEvents LayersCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UDZOrder As UpDownControl
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblZOrder As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents lblLineStyle As System.Windows.Forms.Label
    Friend WithEvents lblLayer As System.Windows.Forms.Label
    Friend WithEvents Frame3 As System.Windows.Forms.GroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PolylineProperties))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.UDElevation = New UpDownControl
        Me.UDHeight = New UpDownControl
        Me.lblElevation = New System.Windows.Forms.Label
        Me.lblHeight = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.cmdPickPoint = New System.Windows.Forms.Button
        Me.UDVertex = New UpDownControl
        Me.lblVertexCount = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtZ1 = New System.Windows.Forms.TextBox
        Me.txtX1 = New System.Windows.Forms.TextBox
        Me.txtY1 = New System.Windows.Forms.TextBox
        Me.lblZ1 = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.lblY1 = New System.Windows.Forms.Label
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.cmdSavePhoto = New System.Windows.Forms.Button
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.cmdFill = New System.Windows.Forms.Button
        Me.PaletteButton1 = New PaletteButton
        Me.LineStylesCombo = New System.Windows.Forms.ComboBox
        Me.UDWidth = New UpDownControl
        Me.LayersCombo = New System.Windows.Forms.ComboBox
        Me.UDZOrder = New UpDownControl
        Me.lblKey = New System.Windows.Forms.Label
        Me.lblZOrder = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblWidth = New System.Windows.Forms.Label
        Me.lblLineStyle = New System.Windows.Forms.Label
        Me.lblLayer = New System.Windows.Forms.Label
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.Frame5.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame5
        '
        Me.Frame5.BackColor = System.Drawing.SystemColors.Control
        Me.Frame5.Controls.Add(Me.UDElevation)
        Me.Frame5.Controls.Add(Me.UDHeight)
        Me.Frame5.Controls.Add(Me.lblElevation)
        Me.Frame5.Controls.Add(Me.lblHeight)
        Me.Frame5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame5.Location = New System.Drawing.Point(8, 456)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(161, 81)
        Me.Frame5.TabIndex = 18
        Me.Frame5.TabStop = False
        Me.Frame5.Text = "3D"
        '
        'UDElevation
        '
        Me.UDElevation.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDElevation.DecimalStep = False
        Me.UDElevation.Location = New System.Drawing.Point(80, 24)
        Me.UDElevation.MaxValue = 1000
        Me.UDElevation.MinValue = 0
        Me.UDElevation.Name = "UDElevation"
        Me.UDElevation.Repeat = False
        Me.UDElevation.Size = New System.Drawing.Size(57, 25)
        Me.UDElevation.TabIndex = 19
        Me.UDElevation.Tag = Nothing
        Me.UDElevation.Value = 1
        '
        'UDHeight
        '
        Me.UDHeight.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDHeight.DecimalStep = False
        Me.UDHeight.Location = New System.Drawing.Point(80, 48)
        Me.UDHeight.MaxValue = 1000
        Me.UDHeight.MinValue = 0
        Me.UDHeight.Name = "UDHeight"
        Me.UDHeight.Repeat = False
        Me.UDHeight.Size = New System.Drawing.Size(57, 25)
        Me.UDHeight.TabIndex = 20
        Me.UDHeight.Tag = Nothing
        Me.UDHeight.Value = 1
        '
        'lblElevation
        '
        Me.lblElevation.BackColor = System.Drawing.SystemColors.Control
        Me.lblElevation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblElevation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElevation.Location = New System.Drawing.Point(8, 24)
        Me.lblElevation.Name = "lblElevation"
        Me.lblElevation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblElevation.Size = New System.Drawing.Size(65, 17)
        Me.lblElevation.TabIndex = 22
        Me.lblElevation.Tag = "ELEVATION"
        Me.lblElevation.Text = "Elevation:"
        Me.lblElevation.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblHeight
        '
        Me.lblHeight.BackColor = System.Drawing.SystemColors.Control
        Me.lblHeight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHeight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHeight.Location = New System.Drawing.Point(8, 48)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHeight.Size = New System.Drawing.Size(65, 17)
        Me.lblHeight.TabIndex = 21
        Me.lblHeight.Tag = "HEIGHT"
        Me.lblHeight.Text = "Height:"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.cmdPickPoint)
        Me.Frame2.Controls.Add(Me.UDVertex)
        Me.Frame2.Controls.Add(Me.lblVertexCount)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 8)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(161, 75)
        Me.Frame2.TabIndex = 14
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "NO_OF_VERTEX"
        Me.Frame2.Text = "No of vertex"
        '
        'cmdPickPoint
        '
        Me.cmdPickPoint.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPickPoint.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPickPoint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPickPoint.Location = New System.Drawing.Point(32, 47)
        Me.cmdPickPoint.Name = "cmdPickPoint"
        Me.cmdPickPoint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPickPoint.Size = New System.Drawing.Size(97, 24)
        Me.cmdPickPoint.TabIndex = 17
        Me.cmdPickPoint.Tag = "PICK_POINT"
        Me.cmdPickPoint.Text = "Pick point"
        Me.cmdPickPoint.UseVisualStyleBackColor = False
        '
        'UDVertex
        '
        Me.UDVertex.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDVertex.DecimalStep = False
        Me.UDVertex.Location = New System.Drawing.Point(32, 24)
        Me.UDVertex.MaxValue = 1000
        Me.UDVertex.MinValue = 0
        Me.UDVertex.Name = "UDVertex"
        Me.UDVertex.Repeat = False
        Me.UDVertex.Size = New System.Drawing.Size(57, 25)
        Me.UDVertex.TabIndex = 15
        Me.UDVertex.Tag = Nothing
        Me.UDVertex.Value = 1
        '
        'lblVertexCount
        '
        Me.lblVertexCount.BackColor = System.Drawing.SystemColors.Control
        Me.lblVertexCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVertexCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVertexCount.Location = New System.Drawing.Point(94, 28)
        Me.lblVertexCount.Name = "lblVertexCount"
        Me.lblVertexCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVertexCount.Size = New System.Drawing.Size(33, 17)
        Me.lblVertexCount.TabIndex = 16
        Me.lblVertexCount.Text = "/30"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtZ1)
        Me.Frame1.Controls.Add(Me.txtX1)
        Me.Frame1.Controls.Add(Me.txtY1)
        Me.Frame1.Controls.Add(Me.lblZ1)
        Me.Frame1.Controls.Add(Me.lblX1)
        Me.Frame1.Controls.Add(Me.lblY1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 88)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(161, 105)
        Me.Frame1.TabIndex = 9
        Me.Frame1.TabStop = False
        Me.Frame1.Tag = "POINTS"
        Me.Frame1.Text = "Points"
        '
        'txtZ1
        '
        Me.txtZ1.AcceptsReturn = True
        Me.txtZ1.BackColor = System.Drawing.SystemColors.Window
        Me.txtZ1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtZ1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtZ1.Location = New System.Drawing.Point(32, 72)
        Me.txtZ1.MaxLength = 0
        Me.txtZ1.Name = "txtZ1"
        Me.txtZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtZ1.Size = New System.Drawing.Size(97, 20)
        Me.txtZ1.TabIndex = 24
        '
        'txtX1
        '
        Me.txtX1.AcceptsReturn = True
        Me.txtX1.BackColor = System.Drawing.SystemColors.Window
        Me.txtX1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtX1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtX1.Location = New System.Drawing.Point(32, 24)
        Me.txtX1.MaxLength = 0
        Me.txtX1.Name = "txtX1"
        Me.txtX1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtX1.Size = New System.Drawing.Size(97, 20)
        Me.txtX1.TabIndex = 11
        '
        'txtY1
        '
        Me.txtY1.AcceptsReturn = True
        Me.txtY1.BackColor = System.Drawing.SystemColors.Window
        Me.txtY1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtY1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtY1.Location = New System.Drawing.Point(32, 48)
        Me.txtY1.MaxLength = 0
        Me.txtY1.Name = "txtY1"
        Me.txtY1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtY1.Size = New System.Drawing.Size(97, 20)
        Me.txtY1.TabIndex = 10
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
        Me.lblZ1.TabIndex = 25
        Me.lblZ1.Text = "Z:"
        Me.lblZ1.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.lblX1.TabIndex = 13
        Me.lblX1.Text = "X:"
        Me.lblX1.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.lblY1.TabIndex = 12
        Me.lblY1.Text = "Y:"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.cmdSavePhoto)
        Me.Frame3.Controls.Add(Me.txtKey)
        Me.Frame3.Controls.Add(Me.cmdFill)
        Me.Frame3.Controls.Add(Me.PaletteButton1)
        Me.Frame3.Controls.Add(Me.LineStylesCombo)
        Me.Frame3.Controls.Add(Me.UDWidth)
        Me.Frame3.Controls.Add(Me.LayersCombo)
        Me.Frame3.Controls.Add(Me.UDZOrder)
        Me.Frame3.Controls.Add(Me.lblKey)
        Me.Frame3.Controls.Add(Me.lblZOrder)
        Me.Frame3.Controls.Add(Me.lblColor)
        Me.Frame3.Controls.Add(Me.lblWidth)
        Me.Frame3.Controls.Add(Me.lblLineStyle)
        Me.Frame3.Controls.Add(Me.lblLayer)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(8, 200)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(161, 249)
        Me.Frame3.TabIndex = 0
        Me.Frame3.TabStop = False
        Me.Frame3.Tag = "LINE_STYLE"
        Me.Frame3.Text = "Other properties"
        '
        'cmdSavePhoto
        '
        Me.cmdSavePhoto.Image = CType(resources.GetObject("cmdSavePhoto.Image"), System.Drawing.Image)
        Me.cmdSavePhoto.Location = New System.Drawing.Point(134, 76)
        Me.cmdSavePhoto.Name = "cmdSavePhoto"
        Me.cmdSavePhoto.Size = New System.Drawing.Size(23, 24)
        Me.cmdSavePhoto.TabIndex = 30
        Me.cmdSavePhoto.UseVisualStyleBackColor = True
        Me.cmdSavePhoto.Visible = False
        '
        'txtKey
        '
        Me.txtKey.AcceptsReturn = True
        Me.txtKey.BackColor = System.Drawing.SystemColors.Window
        Me.txtKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtKey.Location = New System.Drawing.Point(56, 192)
        Me.txtKey.MaxLength = 0
        Me.txtKey.Name = "txtKey"
        Me.txtKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtKey.Size = New System.Drawing.Size(97, 20)
        Me.txtKey.TabIndex = 28
        '
        'cmdFill
        '
        Me.cmdFill.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFill.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFill.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFill.Location = New System.Drawing.Point(32, 76)
        Me.cmdFill.Name = "cmdFill"
        Me.cmdFill.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFill.Size = New System.Drawing.Size(97, 24)
        Me.cmdFill.TabIndex = 23
        Me.cmdFill.Tag = "FILL"
        Me.cmdFill.Text = "Fill"
        Me.cmdFill.UseVisualStyleBackColor = False
        '
        'PaletteButton1
        '
        Me.PaletteButton1.Location = New System.Drawing.Point(80, 24)
        Me.PaletteButton1.Name = "PaletteButton1"
        Me.PaletteButton1.Size = New System.Drawing.Size(20, 20)
        Me.PaletteButton1.TabIndex = 1
        Me.PaletteButton1.Visible_Renamed = True
        '
        'LineStylesCombo
        '
        Me.LineStylesCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LineStylesCombo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LineStylesCombo.Location = New System.Drawing.Point(8, 120)
        Me.LineStylesCombo.Name = "LineStylesCombo"
        Me.LineStylesCombo.Size = New System.Drawing.Size(145, 21)
        Me.LineStylesCombo.TabIndex = 2
        Me.LineStylesCombo.Tag = "LineStylesCombo"
        '
        'UDWidth
        '
        Me.UDWidth.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDWidth.DecimalStep = False
        Me.UDWidth.Location = New System.Drawing.Point(80, 48)
        Me.UDWidth.MaxValue = 1000
        Me.UDWidth.MinValue = 0
        Me.UDWidth.Name = "UDWidth"
        Me.UDWidth.Repeat = False
        Me.UDWidth.Size = New System.Drawing.Size(57, 25)
        Me.UDWidth.TabIndex = 3
        Me.UDWidth.Tag = Nothing
        Me.UDWidth.Value = 1
        '
        'LayersCombo
        '
        Me.LayersCombo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LayersCombo.Location = New System.Drawing.Point(8, 160)
        Me.LayersCombo.Name = "LayersCombo"
        Me.LayersCombo.Size = New System.Drawing.Size(145, 21)
        Me.LayersCombo.TabIndex = 4
        '
        'UDZOrder
        '
        Me.UDZOrder.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.UDZOrder.DecimalStep = False
        Me.UDZOrder.Location = New System.Drawing.Point(80, 216)
        Me.UDZOrder.MaxValue = 1000
        Me.UDZOrder.MinValue = 0
        Me.UDZOrder.Name = "UDZOrder"
        Me.UDZOrder.Repeat = False
        Me.UDZOrder.Size = New System.Drawing.Size(57, 25)
        Me.UDZOrder.TabIndex = 26
        Me.UDZOrder.Tag = Nothing
        Me.UDZOrder.Value = 1
        '
        'lblKey
        '
        Me.lblKey.BackColor = System.Drawing.SystemColors.Control
        Me.lblKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKey.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKey.Location = New System.Drawing.Point(8, 192)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKey.Size = New System.Drawing.Size(41, 17)
        Me.lblKey.TabIndex = 29
        Me.lblKey.Tag = "KEY"
        Me.lblKey.Text = "Key:"
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblZOrder
        '
        Me.lblZOrder.BackColor = System.Drawing.SystemColors.Control
        Me.lblZOrder.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblZOrder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZOrder.Location = New System.Drawing.Point(8, 216)
        Me.lblZOrder.Name = "lblZOrder"
        Me.lblZOrder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZOrder.Size = New System.Drawing.Size(65, 25)
        Me.lblZOrder.TabIndex = 27
        Me.lblZOrder.Tag = "ZORDER"
        Me.lblZOrder.Text = "Z Order:"
        Me.lblZOrder.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblColor
        '
        Me.lblColor.BackColor = System.Drawing.SystemColors.Control
        Me.lblColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblColor.Location = New System.Drawing.Point(8, 24)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblColor.Size = New System.Drawing.Size(65, 17)
        Me.lblColor.TabIndex = 8
        Me.lblColor.Tag = "COLOR"
        Me.lblColor.Text = "Color:"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblWidth
        '
        Me.lblWidth.BackColor = System.Drawing.SystemColors.Control
        Me.lblWidth.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWidth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWidth.Location = New System.Drawing.Point(8, 48)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWidth.Size = New System.Drawing.Size(65, 17)
        Me.lblWidth.TabIndex = 7
        Me.lblWidth.Tag = "WIDTH"
        Me.lblWidth.Text = "Width:"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblLineStyle
        '
        Me.lblLineStyle.BackColor = System.Drawing.SystemColors.Control
        Me.lblLineStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLineStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLineStyle.Location = New System.Drawing.Point(8, 104)
        Me.lblLineStyle.Name = "lblLineStyle"
        Me.lblLineStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLineStyle.Size = New System.Drawing.Size(129, 17)
        Me.lblLineStyle.TabIndex = 6
        Me.lblLineStyle.Tag = "LINE_STYLE"
        Me.lblLineStyle.Text = "Line style:"
        '
        'lblLayer
        '
        Me.lblLayer.BackColor = System.Drawing.SystemColors.Control
        Me.lblLayer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLayer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLayer.Location = New System.Drawing.Point(8, 144)
        Me.lblLayer.Name = "lblLayer"
        Me.lblLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLayer.Size = New System.Drawing.Size(129, 17)
        Me.lblLayer.TabIndex = 5
        Me.lblLayer.Tag = "LAYER"
        Me.lblLayer.Text = "Layer:"
        '
        'PolylineProperties
        '
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame3)
        Me.Name = "PolylineProperties"
        Me.Size = New System.Drawing.Size(178, 544)
        Me.Frame5.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdSavePhoto As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class

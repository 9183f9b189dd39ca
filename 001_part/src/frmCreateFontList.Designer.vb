Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class FrmCreateFontList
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
    Public WithEvents TXT_Selected As System.Windows.Forms.TextBox
    Public WithEvents List1 As System.Windows.Forms.CheckedListBox
    Public WithEvents Label_SelectedFonts As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents Combo_DrawingLanguage As System.Windows.Forms.ComboBox
    Public WithEvents Text1 As System.Windows.Forms.TextBox
    Public WithEvents CMD_OPEN As System.Windows.Forms.Button
    Public WithEvents CMD_NEW As System.Windows.Forms.Button
    Public WithEvents CMD_SAVE_AS As System.Windows.Forms.Button
    Public WithEvents CMD_Close As System.Windows.Forms.Button
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public WithEvents Label_DrawingLanguage As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCreateFontList))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CMD_OPEN = New System.Windows.Forms.Button
        Me.CMD_NEW = New System.Windows.Forms.Button
        Me.CMD_SAVE_AS = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.TXT_Selected = New System.Windows.Forms.TextBox
        Me.List1 = New System.Windows.Forms.CheckedListBox
        Me.Label_SelectedFonts = New System.Windows.Forms.Label
        Me.Combo_DrawingLanguage = New System.Windows.Forms.ComboBox
        Me.Text1 = New System.Windows.Forms.TextBox
        Me.CMD_Close = New System.Windows.Forms.Button
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
        Me.Label_DrawingLanguage = New System.Windows.Forms.Label
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CMD_OPEN
        '
        Me.CMD_OPEN.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_OPEN.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_OPEN.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_OPEN.Image = CType(resources.GetObject("CMD_OPEN.Image"), System.Drawing.Image)
        Me.CMD_OPEN.Location = New System.Drawing.Point(40, 8)
        Me.CMD_OPEN.Name = "CMD_OPEN"
        Me.CMD_OPEN.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_OPEN.Size = New System.Drawing.Size(32, 32)
        Me.CMD_OPEN.TabIndex = 3
        Me.CMD_OPEN.Tag = "FrmCreateFontList_CMD_OPEN"
        Me.CMD_OPEN.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.CMD_OPEN, "Open")
        Me.CMD_OPEN.UseVisualStyleBackColor = False
        '
        'CMD_NEW
        '
        Me.CMD_NEW.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_NEW.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_NEW.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_NEW.Image = CType(resources.GetObject("CMD_NEW.Image"), System.Drawing.Image)
        Me.CMD_NEW.Location = New System.Drawing.Point(8, 8)
        Me.CMD_NEW.Name = "CMD_NEW"
        Me.CMD_NEW.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_NEW.Size = New System.Drawing.Size(32, 32)
        Me.CMD_NEW.TabIndex = 2
        Me.CMD_NEW.Tag = "FrmCreateFontList_CMD_NEW"
        Me.CMD_NEW.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.CMD_NEW, "New")
        Me.CMD_NEW.UseVisualStyleBackColor = False
        '
        'CMD_SAVE_AS
        '
        Me.CMD_SAVE_AS.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_SAVE_AS.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_SAVE_AS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_SAVE_AS.Image = CType(resources.GetObject("CMD_SAVE_AS.Image"), System.Drawing.Image)
        Me.CMD_SAVE_AS.Location = New System.Drawing.Point(87, 8)
        Me.CMD_SAVE_AS.Name = "CMD_SAVE_AS"
        Me.CMD_SAVE_AS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_SAVE_AS.Size = New System.Drawing.Size(32, 32)
        Me.CMD_SAVE_AS.TabIndex = 1
        Me.CMD_SAVE_AS.Tag = "FrmCreateFontList_CMD_SAVE_AS"
        Me.CMD_SAVE_AS.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.CMD_SAVE_AS, "Save As...")
        Me.CMD_SAVE_AS.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.TXT_Selected)
        Me.Frame1.Controls.Add(Me.List1)
        Me.Frame1.Controls.Add(Me.Label_SelectedFonts)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 42)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(314, 239)
        Me.Frame1.TabIndex = 7
        Me.Frame1.TabStop = False
        '
        'TXT_Selected
        '
        Me.TXT_Selected.AcceptsReturn = True
        Me.TXT_Selected.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Selected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Selected.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_Selected.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_Selected.Location = New System.Drawing.Point(265, 207)
        Me.TXT_Selected.MaxLength = 0
        Me.TXT_Selected.Name = "TXT_Selected"
        Me.TXT_Selected.ReadOnly = True
        Me.TXT_Selected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_Selected.Size = New System.Drawing.Size(41, 20)
        Me.TXT_Selected.TabIndex = 10
        Me.TXT_Selected.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'List1
        '
        Me.List1.BackColor = System.Drawing.SystemColors.Window
        Me.List1.Cursor = System.Windows.Forms.Cursors.Default
        Me.List1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.List1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List1.Location = New System.Drawing.Point(8, 16)
        Me.List1.Name = "List1"
        Me.List1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List1.Size = New System.Drawing.Size(298, 172)
        Me.List1.Sorted = True
        Me.List1.TabIndex = 8
        '
        'Label_SelectedFonts
        '
        Me.Label_SelectedFonts.BackColor = System.Drawing.SystemColors.Control
        Me.Label_SelectedFonts.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_SelectedFonts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_SelectedFonts.Location = New System.Drawing.Point(89, 210)
        Me.Label_SelectedFonts.Name = "Label_SelectedFonts"
        Me.Label_SelectedFonts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_SelectedFonts.Size = New System.Drawing.Size(169, 17)
        Me.Label_SelectedFonts.TabIndex = 9
        Me.Label_SelectedFonts.Tag = "FrmCreateFontList_SelectedFonts"
        Me.Label_SelectedFonts.Text = "Selected fonts"
        Me.Label_SelectedFonts.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Combo_DrawingLanguage
        '
        Me.Combo_DrawingLanguage.BackColor = System.Drawing.SystemColors.Window
        Me.Combo_DrawingLanguage.Cursor = System.Windows.Forms.Cursors.Default
        Me.Combo_DrawingLanguage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Combo_DrawingLanguage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Combo_DrawingLanguage.Location = New System.Drawing.Point(8, 309)
        Me.Combo_DrawingLanguage.Name = "Combo_DrawingLanguage"
        Me.Combo_DrawingLanguage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Combo_DrawingLanguage.Size = New System.Drawing.Size(314, 21)
        Me.Combo_DrawingLanguage.TabIndex = 5
        '
        'Text1
        '
        Me.Text1.AcceptsReturn = True
        Me.Text1.BackColor = System.Drawing.SystemColors.Menu
        Me.Text1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text1.Location = New System.Drawing.Point(153, 8)
        Me.Text1.MaxLength = 0
        Me.Text1.Name = "Text1"
        Me.Text1.ReadOnly = True
        Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text1.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.Text1.Size = New System.Drawing.Size(88, 13)
        Me.Text1.TabIndex = 4
        Me.Text1.WordWrap = False
        '
        'CMD_Close
        '
        Me.CMD_Close.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_Close.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMD_Close.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMD_Close.Location = New System.Drawing.Point(7, 336)
        Me.CMD_Close.Name = "CMD_Close"
        Me.CMD_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMD_Close.Size = New System.Drawing.Size(65, 25)
        Me.CMD_Close.TabIndex = 0
        Me.CMD_Close.Tag = "FrmCreateFontList_CMD_Close"
        Me.CMD_Close.Text = "Close"
        Me.CMD_Close.UseVisualStyleBackColor = False
        '
        'Label_DrawingLanguage
        '
        Me.Label_DrawingLanguage.BackColor = System.Drawing.SystemColors.Control
        Me.Label_DrawingLanguage.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_DrawingLanguage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_DrawingLanguage.Location = New System.Drawing.Point(8, 285)
        Me.Label_DrawingLanguage.Name = "Label_DrawingLanguage"
        Me.Label_DrawingLanguage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_DrawingLanguage.Size = New System.Drawing.Size(225, 17)
        Me.Label_DrawingLanguage.TabIndex = 6
        Me.Label_DrawingLanguage.Tag = "FrmGeneralOptions_DrawingLanguage"
        Me.Label_DrawingLanguage.Text = "Drawing language"
        '
        'FrmCreateFontList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(341, 368)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Combo_DrawingLanguage)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.CMD_OPEN)
        Me.Controls.Add(Me.CMD_NEW)
        Me.Controls.Add(Me.CMD_SAVE_AS)
        Me.Controls.Add(Me.CMD_Close)
        Me.Controls.Add(Me.Label_DrawingLanguage)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCreateFontList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "FrmCreateFontList_Caption"
        Me.Text = "Font Lists"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class

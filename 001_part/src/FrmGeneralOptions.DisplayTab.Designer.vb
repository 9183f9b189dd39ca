Partial Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form

    Public WithEvents Check_PicturesAllwaysAtBottom As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayPaper As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayAxes As System.Windows.Forms.CheckBox
    Public WithEvents Picture_PromptBackColor As System.Windows.Forms.PictureBox
    Public WithEvents Picture_PromptForeColor As System.Windows.Forms.PictureBox
    Public WithEvents Picture_RulerForeColor As System.Windows.Forms.PictureBox
    Public WithEvents Picture_RulerBackColor As System.Windows.Forms.PictureBox
    Public WithEvents Picture_BackColor As System.Windows.Forms.PictureBox
    Public WithEvents Check_DisplayIconToolbar As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayStatusBar As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayProperties As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayObjectToolbox As System.Windows.Forms.CheckBox
    Public WithEvents Check_Displaycommandline As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayRulers As System.Windows.Forms.CheckBox
    Public WithEvents Check_DisplayScrollBars As System.Windows.Forms.CheckBox
    Public WithEvents Label_PromptBackColor As System.Windows.Forms.Label
    Public WithEvents Label_PromptForeColor As System.Windows.Forms.Label
    Public WithEvents Label_RulerForeColor As System.Windows.Forms.Label
    Public WithEvents Label_RulerBackColor As System.Windows.Forms.Label
    Public WithEvents Label_CYRAZOBackColor As System.Windows.Forms.Label
    Public WithEvents _Frame1_0 As System.Windows.Forms.GroupBox
    Public WithEvents cCyrazo1 As Cyrazo.cCyrazo
    Public WithEvents CheckSnap As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents Frame1 As Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray
    Public WithEvents TXT_DX As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Public WithEvents TXT_DY As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
End Class

Partial Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Public WithEvents chkTouchScreenOn As System.Windows.Forms.CheckBox
    Public WithEvents txtCircleSectors As System.Windows.Forms.TextBox
    Public WithEvents chkMirrorStay As System.Windows.Forms.CheckBox
    Public WithEvents chkScaleStay As System.Windows.Forms.CheckBox
    Public WithEvents chkRotateStay As System.Windows.Forms.CheckBox
    Public WithEvents txtCrossCircleSize As System.Windows.Forms.TextBox
    Public WithEvents txtSelectCursorSize As System.Windows.Forms.TextBox
    Public WithEvents lblCircleSectors As System.Windows.Forms.Label
    Public WithEvents lblSelectCursorSize As System.Windows.Forms.Label
    Public WithEvents lblCrossCircleSize As System.Windows.Forms.Label
    Public WithEvents Frame5 As System.Windows.Forms.GroupBox
    Public WithEvents txtHatchMask As System.Windows.Forms.TextBox
    Public WithEvents txtHatchAngle As System.Windows.Forms.TextBox
    Public WithEvents txtHatchDistance As System.Windows.Forms.TextBox
    Public WithEvents chkHatchBorder As System.Windows.Forms.CheckBox
    Public WithEvents chkHatchInside As System.Windows.Forms.CheckBox
    Public WithEvents lblHatchMask As System.Windows.Forms.Label
    Public WithEvents lblHatchDistance As System.Windows.Forms.Label
    Public WithEvents lblHatchAngle As System.Windows.Forms.Label
    Public WithEvents Frame4 As System.Windows.Forms.GroupBox
    Public WithEvents _Frame1_7 As System.Windows.Forms.GroupBox
    Public WithEvents TXT_PrinterPixelWidth As System.Windows.Forms.TextBox
    Public WithEvents Check_PrintPrinterPixelWidth As System.Windows.Forms.CheckBox
    Public WithEvents cmbPaperSize As System.Windows.Forms.ComboBox
    Public WithEvents Picture_PrintPaperRGBColor As System.Windows.Forms.PictureBox
    Public WithEvents chkPrintAllBlackOn As System.Windows.Forms.CheckBox
    Public WithEvents txtPrintUnit_MM As System.Windows.Forms.TextBox
    Public WithEvents txtPrintPaperY_MM As System.Windows.Forms.TextBox
    Public WithEvents txtPrintPaperX_MM As System.Windows.Forms.TextBox
    Public WithEvents txtPrintPaperMarginXY_MM As System.Windows.Forms.TextBox
    Public WithEvents chkPrintLandScapeOn As System.Windows.Forms.CheckBox
    Public WithEvents txtPrintFactorY As System.Windows.Forms.TextBox
    Public WithEvents chkPrintExtendsOn As System.Windows.Forms.CheckBox
    Public WithEvents chkPrintAllOn As System.Windows.Forms.CheckBox
    Public WithEvents txtPrintFactorX As System.Windows.Forms.TextBox
    Public WithEvents Label_PrinterPixelWidth As System.Windows.Forms.Label
    Public WithEvents lblPaperSize As System.Windows.Forms.Label
    Public WithEvents lblPrintUnit_MM As System.Windows.Forms.Label
    Public WithEvents lblPrintPaperY_MM As System.Windows.Forms.Label
    Public WithEvents lblPrintPaperX_MM As System.Windows.Forms.Label
    Public WithEvents lblPrintPaperRGBColor As System.Windows.Forms.Label
    Public WithEvents lblPrintPaperMarginXY_MM As System.Windows.Forms.Label
    Public WithEvents lblPrintFactorY As System.Windows.Forms.Label
    Public WithEvents lblPrintFactorX As System.Windows.Forms.Label
    Public WithEvents _Frame1_6 As System.Windows.Forms.GroupBox
    Public WithEvents CMB_DimFractionalTick As System.Windows.Forms.ComboBox
    Public WithEvents CMB_AngularUnitFormat As System.Windows.Forms.ComboBox
    Public WithEvents CMB_DimUnitFormat As System.Windows.Forms.ComboBox
    Public WithEvents CMB_Font1 As System.Windows.Forms.ComboBox
End Class

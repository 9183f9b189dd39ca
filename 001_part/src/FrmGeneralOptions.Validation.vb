' Edit handlers for the general options form, each parsing one text box or check box into a shared
' global and enabling the Apply button. Print and hatch numeric boxes go through pSetSingle2 and
' the size and sector boxes through pSetInteger2; both touch only the global. The hatch mask and
' check box handlers also push the value into cCyrazo1. pSetSingle and pSetInteger instead write
' to the cCyrazo2 preview control and redraw it through pRedrawCyrazo2. Option Strict Off is
' needed for the implicit Double-to-Short, Double-to-Integer and number-to-String conversions the
' helpers rely on.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Cyrazo

Partial Friend Class FrmGeneralOptions
	Inherits System.Windows.Forms.Form


   Private Sub txtPrintFactorX_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtPrintFactorX.Validating
      ' Cancel is copied out and written back unchanged, so bad input never holds focus in the
      ' box; the helper replaces the text with the last good value instead.
      Dim Cancel As Boolean = eventArgs.Cancel
      ' Only the shared value changes here; neither Cyrazo control is touched by this handler.
      pSetSingle2(txtPrintFactorX, CyrazoProp.Print_FactorX, g_PrintFactorX)
      ' Apply is enabled even when the helper rejected the entry and only restored the old text.
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtPrintFactorY_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtPrintFactorY.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtPrintFactorY, CyrazoProp.Print_FactorY, g_PrintFactorY)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   ''' <summary>
   ''' All three paper and margin boxes are parsed as Single millimetre values, so fractions such as
   ''' "12,5" are kept.
   ''' </summary>
   Private Sub txtPrintPaperMarginXY_MM_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtPrintPaperMarginXY_MM.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtPrintPaperMarginXY_MM, CyrazoProp.Print_PaperMarginXY_MM, g_PrintPaperMarginXY_MM)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtPrintPaperX_MM_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtPrintPaperX_MM.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtPrintPaperX_MM, CyrazoProp.Print_PaperX_MM, g_PrintPaperX_MM)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtPrintPaperY_MM_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtPrintPaperY_MM.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtPrintPaperY_MM, CyrazoProp.Print_PaperY_MM, g_PrintPaperY_MM)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtPrintUnit_MM_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtPrintUnit_MM.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtPrintUnit_MM, CyrazoProp.Print_Unit_MM, g_PrintUnit_MM)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   ''' <summary>
   ''' Angle and distance share the same Single parsing, so "45,5" stores 45.5 in g_HatchAngle.
   ''' </summary>
   Private Sub txtHatchAngle_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtHatchAngle.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtHatchAngle, CyrazoProp.Hatch_Angle, g_HatchAngle)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtHatchDistance_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtHatchDistance.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetSingle2(txtHatchDistance, CyrazoProp.Hatch_Distance, g_HatchDistance)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtHatchMask_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtHatchMask.Validating
      Dim Cancel As Boolean = eventArgs.Cancel

      ' The mask is free text with no numeric check, so any string, including an empty one,
      ' reaches both cCyrazo1 and g_HatchMask.
      cCyrazo1.SetCyrazoProperty(CyrazoProp.Hatch_Mask, txtHatchMask.Text)
      g_HatchMask = txtHatchMask.Text
      CMD_APPLY.Enabled = True

      eventArgs.Cancel = Cancel
   End Sub


   ''' <summary>
   ''' These two hatch check boxes commit on Validating, when focus leaves them. The stay and
   ''' touch-screen boxes below commit on every CheckStateChanged.
   ''' </summary>
   Private Sub chkHatchInside_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles chkHatchInside.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      ' The raw CheckState goes to the control, while the global stores a Boolean: Unchecked (0)
      ' gives False, and Checked (1) or Indeterminate (2) gives True.
      cCyrazo1.SetCyrazoProperty(CyrazoProp.Hatch_Inside, chkHatchInside.CheckState)
      g_HatchInside = chkHatchInside.CheckState <> 0
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub chkHatchBorder_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles chkHatchBorder.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      cCyrazo1.SetCyrazoProperty(CyrazoProp.Hatch_Border, chkHatchBorder.CheckState)
      g_HatchBorder = chkHatchBorder.CheckState <> 0
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   ''' <summary>
   ''' Integer boxes use the Short helper, so an entry such as "40000" is rejected and the text
   ''' reverts to g_SelectCursorSize.
   ''' </summary>
   Private Sub txtSelectCursorSize_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtSelectCursorSize.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetInteger2(txtSelectCursorSize, CyrazoProp.SelectCursorSize, g_SelectCursorSize)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub

   Private Sub txtCrossCircleSize_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtCrossCircleSize.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetInteger2(txtCrossCircleSize, CyrazoProp.CrossCircleSize, g_CrossCircleSize)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub


   Private Sub txtCircleSectors_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtCircleSectors.Validating
      Dim Cancel As Boolean = eventArgs.Cancel
      pSetInteger2(txtCircleSectors, CyrazoProp.CircleSectors, g_CircleSectors)
      CMD_APPLY.Enabled = True
      eventArgs.Cancel = Cancel
   End Sub




   ''' <summary>
   ''' Each click updates cCyrazo1 and g_MirrorStay at once, without waiting for focus to leave the
   ''' box.
   ''' </summary>
   Private Sub chkMirrorStay_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkMirrorStay.CheckStateChanged
      cCyrazo1.SetCyrazoProperty(CyrazoProp.MirrorStay, chkMirrorStay.CheckState)
      g_MirrorStay = chkMirrorStay.CheckState <> 0
      CMD_APPLY.Enabled = True
   End Sub

   Private Sub chkScaleStay_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkScaleStay.CheckStateChanged
      cCyrazo1.SetCyrazoProperty(CyrazoProp.ScaleStay, chkScaleStay.CheckState)
      g_ScaleStay = chkScaleStay.CheckState <> 0
      CMD_APPLY.Enabled = True
   End Sub

   Private Sub chkRotateStay_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkRotateStay.CheckStateChanged
      cCyrazo1.SetCyrazoProperty(CyrazoProp.RotateStay, chkRotateStay.CheckState)
      g_RotateStay = chkRotateStay.CheckState <> 0
      CMD_APPLY.Enabled = True
   End Sub

   Private Sub chkTouchScreenOn_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTouchScreenOn.CheckStateChanged
      cCyrazo1.SetCyrazoProperty(CyrazoProp.TouchScreenOn, chkTouchScreenOn.CheckState)
      g_TouchScreenOn = chkTouchScreenOn.CheckState <> 0
      CMD_APPLY.Enabled = True
   End Sub

   Private Sub pRedrawCyrazo2()
      ' Auto-redraw is off while the preview is rebuilt, so clearing and adding items don't each
      ' repaint; it is turned back on after the single explicit REDRAW.
      cCyrazo2.AutoRedraw = False
      cCyrazo2.DeleteAllItems()
      ' The sample is a diagonal line from (-1,-1) to (1,1) plus a dimension built with the
      ' current g_DimDist, so dimension settings can be seen in the preview.
      cCyrazo2.Add_Line(-1, -1, 0, 1, 1, 0)
      cCyrazo2.Add_Dim(1, 1, -1, -1, g_DimDist, -1, 1)
      ' Limits are recalculated from the new items before ZOOM_EXTENT, so the zoom fits the sample
      ' and not the previous drawing.
      cCyrazo2.Command = CyrazoCommand.AutoLimits_c
      cCyrazo2.Command = CyrazoCommand.ZOOM_EXTENT
      cCyrazo2.Command = CyrazoCommand.REDRAW
      cCyrazo2.AutoRedraw = True
   End Sub

	''' <summary>
	''' Unlike pSetSingle2, this variant treats cCyrazo2 as the stored value: a rejected entry is
	''' refilled from the control, and an accepted one is set on it and redrawn.
	''' </summary>
	Private Sub pSetSingle(ByRef txtBox As System.Windows.Forms.TextBox, ByRef Prop As CyrazoProp, ByRef nGlobalValue As Single)
      Dim sNewValue As String

      ' Val only reads "." as the decimal point, so a comma typed as a decimal separator is turned
      ' into a dot first: "2,5" becomes "2.5" and parses to 2.5.
      sNewValue = Replace(txtBox.Text, ",", ".")
      If Not IsNumeric(sNewValue) Then
         txtBox.Text = cCyrazo2.GetCyrazoProperty(Prop)
      Else
         ' nGlobalValue is ByRef, so this assignment updates the variable the caller passed in,
         ' such as g_PrintFactorX.
         nGlobalValue = Val(sNewValue)
         cCyrazo2.SetCyrazoProperty(Prop, nGlobalValue)
         pRedrawCyrazo2()
         CMD_APPLY.Enabled = True
      End If
   End Sub

   ''' <summary>
   ''' Only the caller's global changes here; no control property is set and no redraw happens.
   ''' </summary>
   Private Sub pSetSingle2(ByRef txtBox As System.Windows.Forms.TextBox, ByRef prop As CyrazoProp, ByRef nGlobalValue As Single)
      Dim sNewValue As String

      sNewValue = Replace(txtBox.Text, ",", ".")
      If Not IsNumeric(sNewValue) Then
         ' On non-numeric text such as "abc" or "", the box shows the current global again,
         ' converted implicitly from Single to String.
         txtBox.Text = nGlobalValue
      Else
         nGlobalValue = Val(sNewValue)
      End If
   End Sub

   ''' <summary>
   ''' Short counterpart of pSetSingle: it validates the range as well as the format before updating
   ''' cCyrazo2 and redrawing the preview.
   ''' </summary>
   Private Sub pSetInteger(ByRef txtBox As System.Windows.Forms.TextBox, ByRef prop As CyrazoProp, ByRef iGlobalValue As Short)
      Dim sNewValue As String

      sNewValue = Replace(txtBox.Text, ",", ".")
      ' The range test rounds the same way the later conversion does, so "32767.4" passes while
      ' "32767.5" rounds to 32768 and is rejected.
      If Not IsNumeric(sNewValue) OrElse Math.Round(Val(sNewValue)) > Short.MaxValue OrElse Math.Round(Val(sNewValue)) < Short.MinValue Then
         txtBox.Text = cCyrazo2.GetCyrazoProperty(prop)
      Else
         ' The Double is narrowed to Short implicitly under Option Strict Off. Halves round to
         ' even, so "2.5" gives 2 and "3.5" gives 4. Values outside -32768..32767 are reverted
         ' above like non-numeric input.
         iGlobalValue = Val(sNewValue)
         cCyrazo2.SetCyrazoProperty(prop, iGlobalValue)
         pRedrawCyrazo2()
         CMD_APPLY.Enabled = True
      End If
   End Sub

   ''' <summary>
   ''' Short counterpart of pSetSingle2, updating only the caller's global.
   ''' </summary>
   Private Sub pSetInteger2(ByRef txtBox As System.Windows.Forms.TextBox, ByRef prop As CyrazoProp, ByRef iGlobalValue As Short)
      Dim sNewValue As String

      sNewValue = Replace(txtBox.Text, ",", ".")
      If Not IsNumeric(sNewValue) OrElse Math.Round(Val(sNewValue)) > Short.MaxValue OrElse Math.Round(Val(sNewValue)) < Short.MinValue Then
         ' Rejected text, whether non-numeric or outside the Short range, is replaced by the
         ' current global value.
         txtBox.Text = iGlobalValue
      Else
         ' Same narrowing as pSetInteger: "7.5" stores 8; anything outside the Short range is
         ' reverted above like non-numeric input.
         iGlobalValue = Val(sNewValue)
      End If
   End Sub

   ''' <summary>
   ''' Integer version of pSetSingle2 with the same comma handling, but without a range test.
   ''' </summary>
   Private Sub pSetLong2(ByRef txtBox As System.Windows.Forms.TextBox, ByRef prop As CyrazoProp, ByRef lGlobalValue As Integer)
      Dim sNewValue As String

      sNewValue = Replace(txtBox.Text, ",", ".")
      If Not IsNumeric(sNewValue) Then
         txtBox.Text = lGlobalValue
      Else
         ' The Double from Val is narrowed to Integer implicitly, rounding halves to even ("4.5"
         ' gives 4). Numeric text beyond the Integer range makes this conversion throw
         ' OverflowException instead of reverting the box.
         lGlobalValue = Val(sNewValue)
      End If
   End Sub

End Class

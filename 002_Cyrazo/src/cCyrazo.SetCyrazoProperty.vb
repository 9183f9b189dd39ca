' Stores one drawing-control setting, chosen by a CyrazoProp code, and redraws the control when a
' setting that affects the picture really changes. Nearly every setting goes into the shared
' settings object oPropC. The font settings and OLEDropMode go onto the control itself, and the
' fill type goes through oPropC.SetFillType. After any recognised code,
' oModSxdC.RefreshProprerties is called and oPropC.PropertyChange is raised. A chosen subset of
' codes also records the old value so that a redraw runs only when that value differs, the control
' is started and it is enabled.
#Region " Imports "

Imports System
Imports VB = Microsoft.VisualBasic

Imports Cyrazo.cGlobals
Imports Cyrazo.cErrGlobals

Imports System.Win32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Threading.Thread

Imports Cyrazo.CyrazoFiles

#End Region

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

#Region " Methods "

    ''' <summary>
    ''' Returns True when iProp is a known code and every step up to the end ran without error. It
    ''' returns False for an unknown code or when any step raises, because the error handler catches
    ''' everything after On Error. v is late-bound, so it is converted to the target property's type
    ''' on assignment, and a value that cannot be converted ends in the handler.
    ''' </summary>
    Public Function SetCyrazoProperty(ByRef iProp As CyrazoProp, ByRef v As Object) As Boolean
        ' Hit is True when iProp matched a Case. fRefresh marks codes whose change may need a
        ' redraw, and dVOld keeps the value held before the assignment for those codes only.
        Dim Hit As Boolean
        Dim dVOld As Object
        Dim fRefresh As Boolean
        ' SetIndex runs before On Error is set up, so an error raised inside it reaches the caller
        ' instead of turning into a False result.
        SetIndex()
        On Error GoTo SetCyrazoPropertyEr
        ' Preset to True so that only Case Else has to clear it, and each listed code counts as
        ' recognised.
        Hit = True
        Select Case iProp
            ' Plain codes like this one only store the value. They leave fRefresh False, so no
            ' redraw follows even when the stored value changed.
            Case CyrazoProp.SaveOnExit_p
                oPropC.SaveOnExit = v
            Case CyrazoProp.SelectContinuousOn_p
                oPropC.SelectContinuousOn = v
            Case CyrazoProp.ColorPenIndex_p
                oPropC.ColorPenIndex = v
            Case CyrazoProp.PrintPaperRGBColor_p
                oPropC.PrintPaperRGBColor = v
            Case CyrazoProp.WidthPen_p
                oPropC.WidthPen = v
            Case CyrazoProp.LineStyle_p
                oPropC.LineStyle = v
            Case CyrazoProp.PointStyle_p
                oPropC.PointStyle = v
            Case CyrazoProp.DividePointType_p
                oPropC.DividePointType = v
            Case CyrazoProp.PointRadius_p
                oPropC.PointRadius = v
            Case CyrazoProp.Elevation3D_p
                oPropC.Elevation3D = v
            Case CyrazoProp.Height3D_p
                oPropC.Height3D = v
            Case CyrazoProp.SnapOn_p
                oPropC.SnapOn = v
            Case CyrazoProp.SnapStepX_p
                oPropC.SnapStepX = v
            Case CyrazoProp.SnapStepY_p
                oPropC.SnapStepY = v
            Case CyrazoProp.GridOn_p
                ' The old value must be read before the assignment. The test at the end compares
                ' it with v to skip a redraw when the same value is set again.
                dVOld = oPropC.GridOn
                oPropC.GridOn = v
                fRefresh = True
            Case CyrazoProp.GridStepX_p
                dVOld = oPropC.GridStepX
                oPropC.GridStepX = v
                fRefresh = True
            Case CyrazoProp.GridStepY_p
                dVOld = oPropC.GridStepY
                oPropC.GridStepY = v
                fRefresh = True
            Case CyrazoProp.HatchDistance_p
                oPropC.HatchDistance = v
            Case CyrazoProp.HatchAngle_p
                oPropC.HatchAngle = v
            Case CyrazoProp.HatchInside_p
                oPropC.HatchInside = v
            Case CyrazoProp.HatchBorder_p
                oPropC.HatchBorder = v
            Case CyrazoProp.HatchMask_p
                oPropC.HatchMask = v
            Case CyrazoProp.MirrorStay_p
                oPropC.MirrorStay = v
            Case CyrazoProp.SelectStay_p
                oPropC.SelectStay = v
            Case CyrazoProp.ScaleStay_p
                oPropC.ScaleStay = v
            Case CyrazoProp.ScaleEqual_p
                oPropC.ScaleEqual = v
            Case CyrazoProp.RotateStay_p
                oPropC.RotateStay = v
            Case CyrazoProp.SelectCursorSize_p
                oPropC.SelectCursorSize = v
            Case CyrazoProp.CrossCircleSize_p
                oPropC.CrossCircleSize = v
            Case CyrazoProp.ScreenXFactor_p
                oPropC.ScreenXFactor = v
            Case CyrazoProp.CircleSectors_p
                oPropC.CircleSectors = v
            Case CyrazoProp.xMin_p
                oPropC.xMin = v
            Case CyrazoProp.yMin_p
                oPropC.yMin = v
            Case CyrazoProp.zMin_p
                oPropC.zMin = v
            Case CyrazoProp.xMax_p
                oPropC.xMax = v
            Case CyrazoProp.yMax_p
                oPropC.yMax = v
            Case CyrazoProp.zMax_p
                oPropC.zMax = v
            Case CyrazoProp.DownLeftFactor_p
                oPropC.DownLeftFactor = v
            Case CyrazoProp.UpRightFactor_p
                oPropC.UpRightFactor = v
            Case CyrazoProp.WallWidth_p
                oPropC.WallWidth = v
            Case CyrazoProp.CopyInOutWidth_p
                oPropC.CopyInOutWidth = v
            Case CyrazoProp.FontNumber_p
                oPropC.FontNumber = v
            Case CyrazoProp.TextScale_p
                oPropC.TextScale = v
            Case CyrazoProp.LineStyleScale_p
                oPropC.LineStyleScale = v
            Case CyrazoProp.DimScale_p
                oPropC.DimScale = v
            Case CyrazoProp.DimDist_p
                oPropC.DimDist = v
            Case CyrazoProp.DimTextVerticalToLine_p
                oPropC.DimTextVerticalToLine = v
            Case CyrazoProp.DimTextAbove_p
                oPropC.DimTextAbove = v
            Case CyrazoProp.DimTextHorizontal_p
                oPropC.DimTextHorizontal = v
            Case CyrazoProp.DimArrowSize_p
                oPropC.DimArrowSize = v
            Case CyrazoProp.DimTickSize_p
                oPropC.DimTickSize = v
            Case CyrazoProp.DimOutExtLines_p
                oPropC.DimOutExtLines = v
            Case CyrazoProp.DimInExtLines_p
                oPropC.DimInExtLines = v
            Case CyrazoProp.DimTextFont_p
                oPropC.DimTextFont = v
            Case CyrazoProp.DimTextScale_p
                oPropC.DimTextScale = v
            Case CyrazoProp.DimDecimal_p
                oPropC.DimDecimal = v
            Case CyrazoProp.DimDefText_p
                oPropC.DimDefText = v
            Case CyrazoProp.DimFactor_p
                oPropC.DimFactor = v
            Case CyrazoProp.DimArrowType_p
                oPropC.DimArrowType = v
            Case CyrazoProp.AngleDefText_p
                oPropC.AngleDefText = v
            Case CyrazoProp.AngleFactor_p
                oPropC.AngleFactor = v
            Case CyrazoProp.PrintUnit_MM_p
                oPropC.PrintUnit_MM = v
            Case CyrazoProp.PrintLandScapeOn_p
                oPropC.PrintLandScapeOn = v
            Case CyrazoProp.PrintFactorX_p
                oPropC.PrintFactorX = v
            Case CyrazoProp.PrintFactorY_p
                oPropC.PrintFactorY = v
            Case CyrazoProp.PrintAllOn_p
                oPropC.PrintAllOn = v
            Case CyrazoProp.PrintExtendsOn_p
                oPropC.PrintExtendsOn = v
            Case CyrazoProp.PrintPaperX_MM_p
                oPropC.PrintPaperX_MM = v
            Case CyrazoProp.PrintPaperY_MM_p
                oPropC.PrintPaperY_MM = v
            Case CyrazoProp.PrintPaperMarginXY_MM_p
                oPropC.PrintPaperMarginXY_MM = v
            Case CyrazoProp.SelectEnabled_p
                oPropC.SelectEnabled = v
            Case CyrazoProp.DialogEnabled_p
                oPropC.DialogEnabled = v
            Case CyrazoProp.LayerPen_p
                oPropC.LayerPen = v
            Case CyrazoProp.Language_p
                oPropC.Language = v
            ' The font codes write to the control's own font properties rather than to oPropC.
            Case CyrazoProp.FontName_p
                Me.FontName = v
            Case CyrazoProp.FontBold_p
                Me.FontBold = v
            Case CyrazoProp.FontItalic_p
                Me.FontItalic = v
            Case CyrazoProp.FontStrikethrough_p
                Me.FontStrikethrough = v
            Case CyrazoProp.FontUnderline_p
                Me.FontUnderline = v
            Case CyrazoProp.FontCharset_p
                Me.FontCharset = v
            Case CyrazoProp.FontSize_p
                Me.FontSize = v
            Case CyrazoProp.WinFontsEnabled_p
                oPropC.WinFontsEnabled = v
            Case CyrazoProp.FillType_p
                ' v must convert to CyrazoFill_t. A value that cannot be converted raises an
                ' error, and the function returns False with the fill left unchanged.
                Dim oNW As CyrazoFill_t = v
                With oNW
                    ' All seven fields of the converted structure are passed in one call, so the
                    ' fill settings are replaced together rather than one field at a time.
                    oPropC.SetFillType(.iType, .iInForeColor, .iInBackColor, .lHatchIndex, .sPattern, .zOrder, .lFlags)
                End With
            Case CyrazoProp.ShapeZorderOn_p
                oPropC.ShapeZorderOn = v
            Case CyrazoProp.SelectRegionOn_p
                oPropC.SelectRegionOn = v
            Case CyrazoProp.SelectInsideShapeOn_p
                oPropC.SelectInsideShapeOn = v
            Case CyrazoProp.RegionMarkWidth_p
                oPropC.RegionMarkWidth = v
            Case CyrazoProp.RegionRGBColor_p
                oPropC.RegionRGBColor = v
            Case CyrazoProp.RegionBoundingBoxOn_p
                oPropC.RegionBoundingBoxOn = v
            Case CyrazoProp.AnimationOn_p
                oPropC.AnimationOn = v
            Case CyrazoProp.AnimationInterVal_p
                oPropC.AnimationInterVal = v
            Case CyrazoProp.TilePictureFile_p
                ' The tile picture and the background picture are kept exclusive: storing a tile
                ' file empties the background file name. The redraw test looks only at whether the
                ' tile name changed.
                dVOld = oPropC.TilePictureFile
                oPropC.TilePictureFile = v
                oPropC.BackgroundPictureFile = String.Empty
                fRefresh = True
            Case CyrazoProp.PatternsOn_p
                oPropC.PatternsOn = v
            Case CyrazoProp.CheckBackColorOn_p
                oPropC.CheckBackColorOn = v
            Case CyrazoProp.FixedSizeText_p
                dVOld = oPropC.FixedSizeText
                oPropC.FixedSizeText = v
                fRefresh = True
            Case CyrazoProp.FixedSizePoint_p
                dVOld = oPropC.FixedSizePoint
                oPropC.FixedSizePoint = v
                fRefresh = True
            Case CyrazoProp.MinTextSize_p
                dVOld = oPropC.MinTextSize
                oPropC.MinTextSize = v
                fRefresh = True
            Case CyrazoProp.MinPointSize_p
                dVOld = oPropC.MinPointSize
                oPropC.MinPointSize = v
                fRefresh = True
            Case CyrazoProp.GridLinesOn_p
                dVOld = oPropC.GridLinesOn
                oPropC.GridLinesOn = v
                fRefresh = True
            Case CyrazoProp.CrossHairStyle_p
                oPropC.CrossHairStyle = v
            Case CyrazoProp.SelectCursorHideOn_p
                oPropC.SelectCursorHideOn = v
            Case CyrazoProp.SelectCursorMousePointer_p
                oPropC.SelectCursorMousePointerNum = v
                ' Both the raw pointer number and the cursor built from it by
                ' GetCursorFromMousePointer are kept, so the two always come from the same v.
                oPropC.SelectCursorMousePointer = GetCursorFromMousePointer(v)
            Case CyrazoProp.SelectCursorFile_p
                ' fSelectCursor is cleared before the new cursor file name is stored.
                fSelectCursor = False
                oPropC.SelectCursorFile = v
            Case CyrazoProp.UndoRedoOn_p
                oPropC.UndoRedoOn = v
            Case CyrazoProp.RegionDragDisable_p
                oPropC.RegionDragDisable = v
                ' CancelDrag is called only when the drag is being disabled (v is True) while both
                ' fDragStart and fStart are set. Enabling the drag never touches a running drag.
                If v = True And fDragStart And fStart Then CancelDrag()
            Case CyrazoProp.CrossHairRGBColor_p
                oPropC.CrossHairRGBColor = v
            Case CyrazoProp.GridRGBColor_p
                dVOld = oPropC.GridRGBColor
                oPropC.GridRGBColor = v
                ' The grid colour asks for a redraw only when the control is started and the grid
                ' is shown. Otherwise the colour is stored without redrawing.
                If fStart And oPropC.GridOn Then fRefresh = True
            Case CyrazoProp.ACADVersion_p
                oPropC.ACADVersion = v
            Case CyrazoProp.OriginTopLeft_p
                oPropC.OriginTopLeft = v
            Case CyrazoProp.TransparentPicOn_p
                oPropC.TransparentPicOn = v
            Case CyrazoProp.PixelWidth_MM_p
                dVOld = oPropC.PixelWidth_MM
                oPropC.PixelWidth_MM = v
                fRefresh = True
                ' The pixel resolution is recomputed from oCyrazoC.hDC right after the new pixel
                ' width is stored, before any redraw at the end uses it.
                oCyrazoC.SetPixelRes(oCyrazoC.hDC)
            Case CyrazoProp.RoundEndCapOn_p
                dVOld = oPropC.RoundEndCapOn
                oPropC.RoundEndCapOn = v
                fRefresh = True
            Case CyrazoProp.OnlyLinesACADExportOn_p
                oPropC.OnlyLinesACADExportOn = v
            Case CyrazoProp.OnLoadAutoLimitsOn_p
                oPropC.OnLoadAutoLimitsOn = v
            Case CyrazoProp.TextWidthToHeightFactor_p
                dVOld = oPropC.TextWidthToHeightFactor
                oPropC.TextWidthToHeightFactor = v
                fRefresh = True
            Case CyrazoProp.TextInitWidth_p
                dVOld = oPropC.TextInitWidth
                oPropC.TextInitWidth = v
                fRefresh = True
            Case CyrazoProp.TextInitHeight_p
                dVOld = oPropC.TextInitHeight
                oPropC.TextInitHeight = v
                fRefresh = True
            Case CyrazoProp.MouseDrawing_p
                oPropC.MouseDrawing = v
            Case CyrazoProp.XMLencoding_p
                oPropC.XMLencoding = v
            Case CyrazoProp.CrossHairOff_p
                oPropC.CrossHairOff = v
            Case CyrazoProp.ZoomFactor_p
                oPropC.ZoomFactor = v
            Case CyrazoProp.PltTextQuality_p
                oPropC.PltTextQuality = v
            Case CyrazoProp.TextAlignWidth_p
                oPropC.TextAlignWidth = v
            Case CyrazoProp.VectorTextExportOn_p
                oPropC.VectorTextExportOn = v
            Case CyrazoProp.PltUnit_p
                oPropC.PltUnit = v
            Case CyrazoProp.PrintAllBlackOn_p
                oPropC.PrintAllBlackOn = v
            Case CyrazoProp.ACADPaperSpaceOn_p
                oPropC.ACADPaperSpaceOn = v
            Case CyrazoProp.OLEDropMode_p
                ' The drop mode is set on the control itself, not on oPropC.
                Me.OLEDropMode = v
            Case CyrazoProp.ShowRealPixelWidth_p
                dVOld = oPropC.ShowRealPixelWidth
                oPropC.ShowRealPixelWidth = v
                fRefresh = True
            Case CyrazoProp.MagnifyScale_p
                oPropC.MagnifyScale = v
                ' When magnifying is active, the new scale is pushed at once to the picture
                ' control at oDimC.PicControlIndex. When it is not active, the value is only
                ' stored.
                If oDimC.MagnifyOn Then PicControl.Item(oDimC.PicControlIndex).Magnify = oPropC.MagnifyScale
            Case CyrazoProp.MagnifyLensSize_p
                oPropC.MagnifyLensSize = v
                ' The same applies to the lens size, which goes to the LenzSize member of the
                ' active picture control.
                If oDimC.MagnifyOn Then PicControl.Item(oDimC.PicControlIndex).LenzSize = oPropC.MagnifyLensSize
            Case CyrazoProp.SelectTextDitherOn_p
                oPropC.SelectTextDitherOn = v
            Case CyrazoProp.CancelArray_p
                ' This code is stored under the CancelMulti member of oPropC.
                oPropC.CancelMulti = v
            Case CyrazoProp.PltVectorTextOn_p
                oPropC.PltVectorTextOn = v
            Case CyrazoProp.AutoOSnap_p
                dVOld = oPropC.AutoOSnap
                oPropC.AutoOSnap = v
                fRefresh = True
            Case CyrazoProp.AutoOSnapCircleRadiusInPixels_p
                oPropC.AutoOSnapCircleRadiusInPixels = v
            Case CyrazoProp.AutoOSnapApproachInPixels_p
                oPropC.AutoOSnapApproachInPixels = v
            Case CyrazoProp.DimUnitFormat_p
                oPropC.DimUnitFormat = v
            Case CyrazoProp.DimFractionalTick_p
                oPropC.DimFractionalTick = v
            Case CyrazoProp.DimAngularUnitFormat_p
                oPropC.DimAngularUnitFormat = v
            Case CyrazoProp.MouseIsBlocked_p
                oPropC.MouseIsBlocked = v
            Case CyrazoProp.DXFCurveArcOn_p
                oPropC.DXFCurveArcOn = v
            Case CyrazoProp.JPGCompressQuality_p
                oPropC.JPGCompressQuality = v
            Case CyrazoProp.ZoomMemoryOn_p
                ' Zoom files are erased before the new zoom-memory setting is stored, whether it
                ' is being switched on or off.
                EraseZoomFiles()
                oPropC.ZoomMemoryOn = v
            Case CyrazoProp.DXFAttribAsTextOn_p
                oPropC.DXFAttribAsTextOn = v
            Case CyrazoProp.DXFAttdefAsTextOn_p
                oPropC.DXFAttdefAsTextOn = v
            Case CyrazoProp.BackgroundPictureFile_p
                ' This mirrors the tile case: storing a background file empties the tile file
                ' name, and a redraw depends only on the background name changing.
                dVOld = oPropC.BackgroundPictureFile
                oPropC.BackgroundPictureFile = v
                oPropC.TilePictureFile = String.Empty
                fRefresh = True
            Case CyrazoProp.BackgroundPictureAlignment_p
                dVOld = oPropC.BackgroundPictureAlignment
                oPropC.BackgroundPictureAlignment = v
                fRefresh = True
            Case CyrazoProp.ComplexLineTypesSupport_p
                dVOld = oPropC.ComplexLineTypesSupport
                oPropC.ComplexLineTypesSupport = v
                fRefresh = True
            Case CyrazoProp.ScaleSensitivity_p
                oPropC.ScaleSensitivity = v
            Case CyrazoProp.FixedDocumentTextSizeOn_p
                oPropC.FixedDocumentTextSizeOn = v
            Case CyrazoProp.VectorTextPresentationOn_p
                dVOld = oPropC.VectorTextPresentationOn
                oPropC.VectorTextPresentationOn = v
                fRefresh = True
            ' The settings from here to OpenGL, apart from AntiAliasingOn and the shrink setting,
            ' are stored without asking for a redraw.
            Case CyrazoProp.BackBitmapDrawingOn_p
                oPropC.BackBitmapDrawingOn = v
            Case CyrazoProp.TransparentSelectBoxOn_p
                oPropC.TransparentSelectBoxOn = v
            Case CyrazoProp.TransparentSelectBoxRGB_p
                oPropC.TransparentSelectBoxRGB = v
            Case CyrazoProp.TransparentSelectBoxOpacityPercentage_p
                oPropC.TransparentSelectBoxOpacityPercentage = v
            Case CyrazoProp.TouchScreenOn_p
                oPropC.TouchScreenOn = v
            Case CyrazoProp.SilenceOn_p
                oPropC.SilenceOn = v
            Case CyrazoProp.BackBitmapSize_p
                oPropC.BackBitmapSize = v
            Case CyrazoProp.CyrazoControlShrinkInvisibleOn_p
                dVOld = oPropC.CyrazoControlShrinkInvisibleOn
                oPropC.CyrazoControlShrinkInvisibleOn = v
                fRefresh = True
            Case CyrazoProp.CurveArcOn_p
                oPropC.CurveArcOn = v
            Case CyrazoProp.AntiAliasingOn_p
                dVOld = oPropC.AntiAliasingOn
                oPropC.AntiAliasingOn = v
                fRefresh = True
            Case CyrazoProp.ArcSegmentsLength_p
                oPropC.ArcSegmentsLength = v
            Case CyrazoProp.MinCircleSectors_p
                oPropC.MinCircleSectors = v
            Case CyrazoProp.MaxCircleSectors_p
                oPropC.MaxCircleSectors = v
            Case CyrazoProp.FitOnResize_p
                oPropC.FitOnResize = v
            Case CyrazoProp.OpenGL_p
                oPropC.OpenGL = v
            Case CyrazoProp.TextExcessSpaceFactor_p
                dVOld = oPropC.TextExcessSpaceFactor
                oPropC.TextExcessSpaceFactor = v
                fRefresh = True
            Case CyrazoProp.TextExcessBackgroundColor_p
                dVOld = oPropC.TextExcessBackgroundColor
                oPropC.TextExcessBackgroundColor = v
                fRefresh = True
            Case CyrazoProp.SVGImportConvertToShapeOn_p
                oPropC.SVGImportConvertToShapeOn = v
            ' An unknown code changes nothing, leaves fRefresh False and returns the default
            ' False.
            Case Else
                Hit = False
        End Select
        If Hit = True Then
            ' Runs for every recognised code, even when the new value equals the old one, so
            ' listeners see a change notice on each successful call.
            oModSxdC.RefreshProprerties()
            oPropC.PropertyChange = True
            SetCyrazoProperty = True
        End If
        ' OrElse means dVOld is compared with v only when fRefresh was set, which is also when
        ' dVOld was assigned. Example: if GridStepX is 10 and v is 10, the comparison is False and
        ' the function exits with no redraw. If v is 20 while fStart is set and the control is
        ' enabled, the redraw runs.
        If fRefresh = False OrElse (fStart And Me.Enabled And dVOld <> v) = False Then Exit Function
        ' Magnifying is ended before the redraw, so the lens is not left over the newly drawn
        ' picture.
        If oDimC.MagnifyOn Then EndMagnify()
        ' Stored zoom files are erased before the redraw, because they were made with the old
        ' setting.
        EraseZoomFiles()
        ExecCommand(CyrazoCommand.Redraw_c)
        Exit Function
' Any error after On Error ends here with False, even when the new value was already stored and
' only the notification or the redraw failed.
SetCyrazoPropertyEr:
        SetCyrazoProperty = False
        Exit Function
    End Function
#End Region

End Class

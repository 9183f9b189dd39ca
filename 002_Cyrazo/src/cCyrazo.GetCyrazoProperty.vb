' Reads one setting of the drawing control, picked by an identifier, and hands it back as an
' Object. SetIndex runs first. A single Select Case then maps the identifier to a value. Most
' values come straight from the settings store oPropC, the font values come from the control's
' Font and are copied back into the store, and the fill comes from GetFillType packed into one
' CyrazoFill_t. Errors after SetIndex are swallowed, so a failed read gives Nothing or a partly
' filled value instead of raising. Option Strict Off lets values of any type flow into the Object
' result and the fill fields without explicit casts.
Option Strict Off
Option Explicit On

Imports System.ComponentModel.Design

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    '********************************************************************
    ' Returns c Property
    '********************************************************************
    '
    Public Function GetCyrazoProperty(ByRef iProp As CyrazoProp) As Object

        '***************************************************************
        '* Ricava la proprietà.
        '*
        Dim iType As Short
        ' Returns the current value of one setting, chosen by iProp, as an Object, so callers must
        ' convert it to the setting's real type. iProp is passed ByRef but is never changed here.
        ' The locals below are used only by the FillType case. They start at zero or Nothing, so a
        ' failed GetFillType call leaves the returned fill fields at those defaults.
        Dim iInForeColor As Short
        Dim iInBackColor As Short
        Dim lHatchIndex As Integer
        ' sPattern is a String, so its starting value is Nothing rather than an empty string. Code
        ' that reads the pattern from the returned fill should allow for Nothing when GetFillType
        ' fails before setting it.
        Dim sPattern As String
        Dim iZOrder As Integer
        Dim lFlags As Integer
        ' iTypeC is written only in the FillType case. For every other identifier it stays
        ' untouched and is dropped when the function returns.
        Dim iTypeC As CyrazoFill_t

        ' Called before On Error Resume Next, so an error raised inside SetIndex still reaches the
        ' caller. An error in any case below does not.
        SetIndex()

        ' From here on, any runtime error is skipped and execution moves to the next line. A
        ' failing case leaves the return value as Nothing, for example when oPropC is Nothing. An
        ' identifier not listed has no Case Else, so it also returns Nothing rather than raising
        ' an error.
        On Error Resume Next

        ' Each case returns the stored value as it stands, with no conversion or range check. The
        ' exceptions are the font cases, FillType, OLEDropMode and CancelArray.
        Select Case iProp
            ' This identifier and TextInitHeight_p further down both read oPropC.TextInitHeight,
            ' so the two always return the same value. Pointing one of them at another field does
            ' not move the other.
            Case CyrazoProp.avAutoCadFontHScale
                ' A text's drawn height over its size, the scale Add_Text takes.
                GetCyrazoProperty = oPropC.TextInitHeight
            ' Each of the plain cases is a single property read. A read can only fail when oPropC
            ' itself is Nothing or its getter raises. Resume Next then skips the assignment and
            ' the function returns Nothing.
            Case CyrazoProp.SaveOnExit_p
                GetCyrazoProperty = oPropC.SaveOnExit
            Case CyrazoProp.SelectContinuousOn_p
                GetCyrazoProperty = oPropC.SelectContinuousOn
            Case CyrazoProp.ColorPenIndex_p
                GetCyrazoProperty = oPropC.ColorPenIndex
            Case CyrazoProp.PrintPaperRGBColor_p
                GetCyrazoProperty = oPropC.PrintPaperRGBColor
            Case CyrazoProp.WidthPen_p
                GetCyrazoProperty = oPropC.WidthPen
            Case CyrazoProp.LineStyle_p
                GetCyrazoProperty = oPropC.LineStyle
            Case CyrazoProp.PointStyle_p
                GetCyrazoProperty = oPropC.PointStyle
            Case CyrazoProp.DividePointType_p
                GetCyrazoProperty = oPropC.DividePointType
            Case CyrazoProp.PointRadius_p
                GetCyrazoProperty = oPropC.PointRadius
            Case CyrazoProp.Elevation3D_p
                GetCyrazoProperty = oPropC.Elevation3D
            Case CyrazoProp.Height3D_p
                GetCyrazoProperty = oPropC.Height3D
            ' For example, if oPropC is Nothing when SnapOn_p is asked for, the read raises, the
            ' assignment is skipped and Nothing comes back. A caller doing CBool on that result
            ' gets False, so a failed read looks the same as snapping being off.
            Case CyrazoProp.SnapOn_p
                GetCyrazoProperty = oPropC.SnapOn
            Case CyrazoProp.SnapStepX_p
                GetCyrazoProperty = oPropC.SnapStepX
            Case CyrazoProp.SnapStepY_p
                GetCyrazoProperty = oPropC.SnapStepY
            Case CyrazoProp.GridOn_p
                GetCyrazoProperty = oPropC.GridOn
            Case CyrazoProp.GridStepX_p
                GetCyrazoProperty = oPropC.GridStepX
            Case CyrazoProp.GridStepY_p
                GetCyrazoProperty = oPropC.GridStepY
            ' The hatch distance, angle, inside, border and mask settings are each read on their
            ' own call. The fill returned by FillType_p carries its own hatch index from
            ' GetFillType, so the two are separate sources.
            Case CyrazoProp.HatchDistance_p
                GetCyrazoProperty = oPropC.HatchDistance
            Case CyrazoProp.HatchAngle_p
                GetCyrazoProperty = oPropC.HatchAngle
            Case CyrazoProp.HatchInside_p
                GetCyrazoProperty = oPropC.HatchInside
            Case CyrazoProp.HatchBorder_p
                GetCyrazoProperty = oPropC.HatchBorder
            Case CyrazoProp.HatchMask_p
                GetCyrazoProperty = oPropC.HatchMask
            Case CyrazoProp.MirrorStay_p
                GetCyrazoProperty = oPropC.MirrorStay
            Case CyrazoProp.SelectStay_p
                GetCyrazoProperty = oPropC.SelectStay
            Case CyrazoProp.ScaleStay_p
                GetCyrazoProperty = oPropC.ScaleStay
            Case CyrazoProp.ScaleEqual_p
                GetCyrazoProperty = oPropC.ScaleEqual
            Case CyrazoProp.RotateStay_p
                GetCyrazoProperty = oPropC.RotateStay
            Case CyrazoProp.SelectCursorSize_p
                GetCyrazoProperty = oPropC.SelectCursorSize
            Case CyrazoProp.CrossCircleSize_p
                GetCyrazoProperty = oPropC.CrossCircleSize
            Case CyrazoProp.ScreenXFactor_p
                GetCyrazoProperty = oPropC.ScreenXFactor
            Case CyrazoProp.CircleSectors_p
                GetCyrazoProperty = oPropC.CircleSectors
            ' Each limit takes its own call, so reading a full extent of six values runs SetIndex
            ' six times. The six values are taken at six separate moments rather than as one
            ' snapshot.
            Case CyrazoProp.xMin_p
                GetCyrazoProperty = oPropC.xMin
            Case CyrazoProp.yMin_p
                GetCyrazoProperty = oPropC.yMin
            Case CyrazoProp.zMin_p
                GetCyrazoProperty = oPropC.zMin
            Case CyrazoProp.xMax_p
                GetCyrazoProperty = oPropC.xMax
            Case CyrazoProp.yMax_p
                GetCyrazoProperty = oPropC.yMax
            Case CyrazoProp.zMax_p
                GetCyrazoProperty = oPropC.zMax
            Case CyrazoProp.DownLeftFactor_p
                GetCyrazoProperty = oPropC.DownLeftFactor
            Case CyrazoProp.UpRightFactor_p
                GetCyrazoProperty = oPropC.UpRightFactor
            Case CyrazoProp.WallWidth_p
                GetCyrazoProperty = oPropC.WallWidth
            Case CyrazoProp.CopyInOutWidth_p
                GetCyrazoProperty = oPropC.CopyInOutWidth
            ' FontNumber_p is read from the store like the cases around it. Unlike the FontName_p
            ' group below, it is not refreshed from the control's Font.
            Case CyrazoProp.FontNumber_p
                GetCyrazoProperty = oPropC.FontNumber
            Case CyrazoProp.TextScale_p
                GetCyrazoProperty = oPropC.TextScale
            Case CyrazoProp.LineStyleScale_p
                GetCyrazoProperty = oPropC.LineStyleScale
            Case CyrazoProp.DimScale_p
                GetCyrazoProperty = oPropC.DimScale
            Case CyrazoProp.DimDist_p
                GetCyrazoProperty = oPropC.DimDist
            Case CyrazoProp.DimTextVerticalToLine_p
                GetCyrazoProperty = oPropC.DimTextVerticalToLine
            Case CyrazoProp.DimTextAbove_p
                GetCyrazoProperty = oPropC.DimTextAbove
            Case CyrazoProp.DimTextHorizontal_p
                GetCyrazoProperty = oPropC.DimTextHorizontal
            Case CyrazoProp.DimArrowSize_p
                GetCyrazoProperty = oPropC.DimArrowSize
            Case CyrazoProp.DimTickSize_p
                GetCyrazoProperty = oPropC.DimTickSize
            Case CyrazoProp.DimOutExtLines_p
                GetCyrazoProperty = oPropC.DimOutExtLines
            Case CyrazoProp.DimInExtLines_p
                GetCyrazoProperty = oPropC.DimInExtLines
            Case CyrazoProp.DimTextFont_p
                GetCyrazoProperty = oPropC.DimTextFont
            Case CyrazoProp.DimTextScale_p
                GetCyrazoProperty = oPropC.DimTextScale
            Case CyrazoProp.DimDecimal_p
                GetCyrazoProperty = oPropC.DimDecimal
            Case CyrazoProp.DimDefText_p
                GetCyrazoProperty = oPropC.DimDefText
            Case CyrazoProp.DimFactor_p
                GetCyrazoProperty = oPropC.DimFactor
            Case CyrazoProp.DimArrowType_p
                GetCyrazoProperty = oPropC.DimArrowType
            Case CyrazoProp.AngleDefText_p
                GetCyrazoProperty = oPropC.AngleDefText
            Case CyrazoProp.AngleFactor_p
                GetCyrazoProperty = oPropC.AngleFactor
            ' No unit conversion happens on the way out. A print value comes back in exactly the
            ' unit and type it was stored with, and a caller that needs another unit must convert
            ' it after casting.
            Case CyrazoProp.PrintUnit_MM_p
                GetCyrazoProperty = oPropC.PrintUnit_MM
            Case CyrazoProp.PrintLandScapeOn_p
                GetCyrazoProperty = oPropC.PrintLandScapeOn
            Case CyrazoProp.PrintFactorX_p
                GetCyrazoProperty = oPropC.PrintFactorX
            Case CyrazoProp.PrintFactorY_p
                GetCyrazoProperty = oPropC.PrintFactorY
            Case CyrazoProp.PrintAllOn_p
                GetCyrazoProperty = oPropC.PrintAllOn
            Case CyrazoProp.PrintExtendsOn_p
                GetCyrazoProperty = oPropC.PrintExtendsOn
            Case CyrazoProp.PrintPaperX_MM_p
                GetCyrazoProperty = oPropC.PrintPaperX_MM
            Case CyrazoProp.PrintPaperY_MM_p
                GetCyrazoProperty = oPropC.PrintPaperY_MM
            Case CyrazoProp.PrintPaperMarginXY_MM_p
                GetCyrazoProperty = oPropC.PrintPaperMarginXY_MM
            Case CyrazoProp.SelectEnabled_p
                GetCyrazoProperty = oPropC.SelectEnabled
            Case CyrazoProp.DialogEnabled_p
                GetCyrazoProperty = oPropC.DialogEnabled
            Case CyrazoProp.LayerPen_p
                GetCyrazoProperty = oPropC.LayerPen
            Case CyrazoProp.Language_p
                GetCyrazoProperty = oPropC.Language
            ' The font cases take their value from the control's current Font, not from the stored
            ' setting. Reading one also overwrites the matching stored value, so a read has the
            ' side effect of bringing oPropC in line with the control's font. The return value is
            ' assigned first, so it is still returned if the store assignment fails.
            Case CyrazoProp.FontName_p
                ' Control.Font falls back to the parent's or the default font when none is set on
                ' the control itself. These cases therefore return a font value even when no font
                ' was ever assigned to this control.
                GetCyrazoProperty = Font.Name
                oPropC.FontName = Font.Name
            Case CyrazoProp.FontBold_p
                GetCyrazoProperty = Font.Bold
                oPropC.FontBold = Font.Bold
            Case CyrazoProp.FontItalic_p
                GetCyrazoProperty = Font.Italic
                oPropC.FontItalic = Font.Italic
            Case CyrazoProp.FontStrikethrough_p
                ' The Font member is called Strikeout while the stored setting is
                ' FontStrikethrough. Both names carry the same flag here.
                GetCyrazoProperty = Font.Strikeout
                oPropC.FontStrikethrough = Font.Strikeout
            Case CyrazoProp.FontUnderline_p
                GetCyrazoProperty = Font.Underline
                oPropC.FontUnderline = Font.Underline
            ' GdiCharSet is a Byte. It is returned as a Byte and widened to whatever type
            ' FontCharset uses.
            Case CyrazoProp.FontCharset_p
                GetCyrazoProperty = Font.GdiCharSet
                oPropC.FontCharset = Font.GdiCharSet
            ' SizeInPoints converts from the unit the Font was created with. For example, a
            ' 16-pixel font on a 96 DPI screen reports 12 (16 * 72 / 96). The stored FontSize is
            ' therefore always in points.
            Case CyrazoProp.FontSize_p
                ' SizeInPoints is a Single, so a fractional size such as 10.5 comes back
                ' unrounded. Whether the fraction survives in the store depends on the declared
                ' type of FontSize, which Option Strict Off converts to without a cast.
                GetCyrazoProperty = Font.SizeInPoints
                oPropC.FontSize = Font.SizeInPoints
            ' WinFontsEnabled_p sits among the font cases but reads only the store and writes
            ' nothing back.
            Case CyrazoProp.WinFontsEnabled_p
                GetCyrazoProperty = oPropC.WinFontsEnabled
            Case CyrazoProp.FillType_p
                ' GetFillType hands back the fill through seven output arguments, which are copied
                ' field by field into one CyrazoFill_t so a single Object can carry them all.
                oPropC.GetFillType(iType, iInForeColor, iInBackColor, lHatchIndex, sPattern, iZOrder, lFlags)
                ' Each copy is its own statement. Under Resume Next, a copy that raises, for
                ' instance when an implicit narrowing conversion overflows, loses only that one
                ' field while the remaining fields are still copied.
                iTypeC.iType = iType
                iTypeC.iInForeColor = iInForeColor
                iTypeC.iInBackColor = iInBackColor
                iTypeC.lHatchIndex = lHatchIndex
                iTypeC.sPattern = sPattern
                ' The local iZOrder goes into the field named zOrder. The names differ but they
                ' hold the same value.
                iTypeC.zOrder = iZOrder

                ' The order of these copies does not matter, because each one reads a separate
                ' local that GetFillType has already filled.
                iTypeC.lFlags = lFlags

                ' The packed fill is returned as one Object. Callers must convert it back to
                ' CyrazoFill_t to reach the fields.
                GetCyrazoProperty = iTypeC
            Case CyrazoProp.ShapeZorderOn_p
                GetCyrazoProperty = oPropC.ShapeZorderOn
            Case CyrazoProp.SelectRegionOn_p
                GetCyrazoProperty = oPropC.SelectRegionOn
            Case CyrazoProp.SelectInsideShapeOn_p
                GetCyrazoProperty = oPropC.SelectInsideShapeOn
            Case CyrazoProp.RegionMarkWidth_p
                GetCyrazoProperty = oPropC.RegionMarkWidth
            Case CyrazoProp.RegionRGBColor_p
                GetCyrazoProperty = oPropC.RegionRGBColor
            Case CyrazoProp.RegionBoundingBoxOn_p
                GetCyrazoProperty = oPropC.RegionBoundingBoxOn
            Case CyrazoProp.AnimationOn_p
                GetCyrazoProperty = oPropC.AnimationOn
            Case CyrazoProp.AnimationInterVal_p
                GetCyrazoProperty = oPropC.AnimationInterVal
            Case CyrazoProp.TilePictureFile_p
                GetCyrazoProperty = oPropC.TilePictureFile
            Case CyrazoProp.PatternsOn_p
                GetCyrazoProperty = oPropC.PatternsOn
            Case CyrazoProp.CheckBackColorOn_p
                GetCyrazoProperty = oPropC.CheckBackColorOn
            Case CyrazoProp.FixedSizeText_p
                GetCyrazoProperty = oPropC.FixedSizeText
            Case CyrazoProp.GridLinesOn_p
                GetCyrazoProperty = oPropC.GridLinesOn
            Case CyrazoProp.CrossHairStyle_p
                GetCyrazoProperty = oPropC.CrossHairStyle
            Case CyrazoProp.SelectCursorHideOn_p
                GetCyrazoProperty = oPropC.SelectCursorHideOn
            Case CyrazoProp.SelectCursorMousePointer_p
                GetCyrazoProperty = oPropC.SelectCursorMousePointer
            Case CyrazoProp.SelectCursorFile_p
                GetCyrazoProperty = oPropC.SelectCursorFile
            Case CyrazoProp.UndoRedoOn_p
                GetCyrazoProperty = oPropC.UndoRedoOn
            Case CyrazoProp.RegionDragDisable_p
                GetCyrazoProperty = oPropC.RegionDragDisable
            Case CyrazoProp.FixedSizePoint_p
                GetCyrazoProperty = oPropC.FixedSizePoint
            Case CyrazoProp.MinTextSize_p
                GetCyrazoProperty = oPropC.MinTextSize
            Case CyrazoProp.MinPointSize_p
                GetCyrazoProperty = oPropC.MinPointSize
            Case CyrazoProp.CrossHairRGBColor_p
                GetCyrazoProperty = oPropC.CrossHairRGBColor
            Case CyrazoProp.GridRGBColor_p
                GetCyrazoProperty = oPropC.GridRGBColor
            Case CyrazoProp.ACADVersion_p
                GetCyrazoProperty = oPropC.ACADVersion
            Case CyrazoProp.OriginTopLeft_p
                GetCyrazoProperty = oPropC.OriginTopLeft
            Case CyrazoProp.TransparentPicOn_p
                GetCyrazoProperty = oPropC.TransparentPicOn
            Case CyrazoProp.PixelWidth_MM_p
                GetCyrazoProperty = oPropC.PixelWidth_MM
            Case CyrazoProp.RoundEndCapOn_p
                GetCyrazoProperty = oPropC.RoundEndCapOn
            Case CyrazoProp.OnlyLinesACADExportOn_p
                GetCyrazoProperty = oPropC.OnlyLinesACADExportOn
            Case CyrazoProp.OnLoadAutoLimitsOn_p
                GetCyrazoProperty = oPropC.OnLoadAutoLimitsOn
            Case CyrazoProp.TextWidthToHeightFactor_p
                GetCyrazoProperty = oPropC.TextWidthToHeightFactor
            Case CyrazoProp.TextInitWidth_p
                GetCyrazoProperty = oPropC.TextInitWidth
            ' This is the same source field as avAutoCadFontHScale at the top of the Select. Keep
            ' the two cases in step when renaming the store member.
            Case CyrazoProp.TextInitHeight_p
                GetCyrazoProperty = oPropC.TextInitHeight
            Case CyrazoProp.MouseDrawing_p
                GetCyrazoProperty = oPropC.MouseDrawing
            Case CyrazoProp.XMLencoding_p
                GetCyrazoProperty = oPropC.XMLencoding
            Case CyrazoProp.CrossHairOff_p
                GetCyrazoProperty = oPropC.CrossHairOff
            Case CyrazoProp.ZoomFactor_p
                GetCyrazoProperty = oPropC.ZoomFactor
            Case CyrazoProp.PltTextQuality_p
                GetCyrazoProperty = oPropC.PltTextQuality
            Case CyrazoProp.TextAlignWidth_p
                GetCyrazoProperty = oPropC.TextAlignWidth
            Case CyrazoProp.VectorTextExportOn_p
                GetCyrazoProperty = oPropC.VectorTextExportOn
            Case CyrazoProp.PltUnit_p
                GetCyrazoProperty = oPropC.PltUnit
            Case CyrazoProp.PrintAllBlackOn_p
                GetCyrazoProperty = oPropC.PrintAllBlackOn
            Case CyrazoProp.ACADPaperSpaceOn_p
                GetCyrazoProperty = oPropC.ACADPaperSpaceOn
            ' Read from the control's own OLEDropMode member, not from oPropC. Unlike the font
            ' cases, nothing is written back to the store.
            Case CyrazoProp.OLEDropMode_p
                GetCyrazoProperty = OLEDropMode
            Case CyrazoProp.ShowRealPixelWidth_p
                GetCyrazoProperty = oPropC.ShowRealPixelWidth
            Case CyrazoProp.MagnifyScale_p
                GetCyrazoProperty = oPropC.MagnifyScale
            Case CyrazoProp.MagnifyLensSize_p
                GetCyrazoProperty = oPropC.MagnifyLensSize
            Case CyrazoProp.SelectTextDitherOn_p
                GetCyrazoProperty = oPropC.SelectTextDitherOn
            ' The CancelArray identifier reads the stored CancelMulti value. There is no member
            ' named CancelArray in this lookup.
            Case CyrazoProp.CancelArray_p
                GetCyrazoProperty = oPropC.CancelMulti
            Case CyrazoProp.PltVectorTextOn_p
                GetCyrazoProperty = oPropC.PltVectorTextOn
            Case CyrazoProp.AutoOSnap_p
                GetCyrazoProperty = oPropC.AutoOSnap
            Case CyrazoProp.AutoOSnapCircleRadiusInPixels_p
                GetCyrazoProperty = oPropC.AutoOSnapCircleRadiusInPixels
            Case CyrazoProp.AutoOSnapApproachInPixels_p
                GetCyrazoProperty = oPropC.AutoOSnapApproachInPixels
            Case CyrazoProp.DimUnitFormat_p
                GetCyrazoProperty = oPropC.DimUnitFormat
            Case CyrazoProp.DimFractionalTick_p
                GetCyrazoProperty = oPropC.DimFractionalTick
            Case CyrazoProp.DimAngularUnitFormat_p
                GetCyrazoProperty = oPropC.DimAngularUnitFormat
            Case CyrazoProp.MouseIsBlocked_p
                GetCyrazoProperty = oPropC.MouseIsBlocked
            Case CyrazoProp.DXFCurveArcOn_p
                GetCyrazoProperty = oPropC.DXFCurveArcOn
            Case CyrazoProp.JPGCompressQuality_p
                GetCyrazoProperty = oPropC.JPGCompressQuality
            Case CyrazoProp.ZoomMemoryOn_p
                GetCyrazoProperty = oPropC.ZoomMemoryOn
            Case CyrazoProp.DXFAttribAsTextOn_p
                GetCyrazoProperty = oPropC.DXFAttribAsTextOn
            Case CyrazoProp.DXFAttdefAsTextOn_p
                GetCyrazoProperty = oPropC.DXFAttdefAsTextOn
            Case CyrazoProp.BackgroundPictureFile_p
                GetCyrazoProperty = oPropC.BackgroundPictureFile
            Case CyrazoProp.BackgroundPictureAlignment_p
                GetCyrazoProperty = oPropC.BackgroundPictureAlignment
            Case CyrazoProp.ComplexLineTypesSupport_p
                GetCyrazoProperty = oPropC.ComplexLineTypesSupport
            Case CyrazoProp.ScaleSensitivity_p
                GetCyrazoProperty = oPropC.ScaleSensitivity
            Case CyrazoProp.FixedDocumentTextSizeOn_p
                GetCyrazoProperty = oPropC.FixedDocumentTextSizeOn
            Case CyrazoProp.VectorTextPresentationOn_p
                GetCyrazoProperty = oPropC.VectorTextPresentationOn
            Case CyrazoProp.BackBitmapDrawingOn_p
                GetCyrazoProperty = oPropC.BackBitmapDrawingOn
            Case CyrazoProp.TransparentSelectBoxOn_p
                GetCyrazoProperty = oPropC.TransparentSelectBoxOn
            Case CyrazoProp.TransparentSelectBoxRGB_p
                GetCyrazoProperty = oPropC.TransparentSelectBoxRGB
            Case CyrazoProp.TransparentSelectBoxOpacityPercentage_p
                GetCyrazoProperty = oPropC.TransparentSelectBoxOpacityPercentage
            Case CyrazoProp.TouchScreenOn_p
                GetCyrazoProperty = oPropC.TouchScreenOn
            Case CyrazoProp.SilenceOn_p
                GetCyrazoProperty = oPropC.SilenceOn
            Case CyrazoProp.BackBitmapSize_p
                GetCyrazoProperty = oPropC.BackBitmapSize
            Case CyrazoProp.CyrazoControlShrinkInvisibleOn_p
                GetCyrazoProperty = oPropC.CyrazoControlShrinkInvisibleOn
            Case CyrazoProp.CurveArcOn_p
                GetCyrazoProperty = oPropC.CurveArcOn
            Case CyrazoProp.AntiAliasingOn_p
                GetCyrazoProperty = oPropC.AntiAliasingOn
            Case CyrazoProp.ArcSegmentsLength_p
                GetCyrazoProperty = oPropC.ArcSegmentsLength
            ' MinCircleSectors, MaxCircleSectors and CircleSectors are three independent reads.
            ' Nothing in this lookup relates them, so each comes back exactly as stored.
            Case CyrazoProp.MinCircleSectors_p
                GetCyrazoProperty = oPropC.MinCircleSectors
            Case CyrazoProp.MaxCircleSectors_p
                GetCyrazoProperty = oPropC.MaxCircleSectors
            Case CyrazoProp.FitOnResize_p
                GetCyrazoProperty = oPropC.FitOnResize
            Case CyrazoProp.OpenGL_p
                GetCyrazoProperty = oPropC.OpenGL
            Case CyrazoProp.TextExcessSpaceFactor_p
                GetCyrazoProperty = oPropC.TextExcessSpaceFactor
            Case CyrazoProp.SVGImportConvertToShapeOn_p
                ' A setting added to the store needs its own Case before End Select. Without one,
                ' asking for it falls through the Select and quietly returns Nothing.
                GetCyrazoProperty = oPropC.SVGImportConvertToShapeOn

        End Select

    End Function
End Class

' Loads the control's settings from an XML document into the shared oPropC properties object, then
' optionally refreshes and redraws the control. A General element's Version attribute must equal
' 1; after that, each child of the Properties element is read by name and converted with CBool,
' CShort, CInt or CSng, with most Single values first passed through ValFromXML. Snap and grid
' values go to oModSxdC as soon as they are read, and the fill type goes in one SetFillType call
' built from attributes. Any missing node, missing attribute or failed conversion jumps to the
' exit label and returns False, but properties already assigned keep their new values. BoolToXML
' maps a Boolean to the -1/0 Short that the CBool reads here turn back into True/False.
Imports System.Xml

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

#Region "CyrazoClasses"
#End Region

#Region "CyrazoProperties"
#End Region


#Region "CyrazoMethods"
    ''' <summary>
    ''' Returns True only when every element has been read and applied; any jump to err_Renamed
    ''' skips the final assignment, so the Boolean result keeps its default of False. The document
    ''' passed ByRef is only read, never reassigned. On Error routes every runtime failure to the
    ''' label: a missing element makes SelectSingleNode return Nothing, so the following .InnerText
    ''' raises, and that is caught here rather than reaching the caller.
    ''' </summary>
    Public Function LoadCyrazoPropertiesFromXML(ByRef XMLProperties As Xml.XmlDocument) As Boolean
        'richiama  l'Cyrazo corrente in memoria
        On Error GoTo err_Renamed
        ' If XMLProperties is Nothing, or the document has no root, this line fails and the
        ' function returns False with nothing changed.
        Dim xmlRootElementNode As XmlElement = XMLProperties.DocumentElement
        ' Version gate checked before any property is touched: text "1" passes, while "2" jumps
        ' straight to the exit and leaves every current setting as it was. A missing General
        ' element or Version attribute fails the same way, through the error handler.
        If CSng(ValFromXML(xmlRootElementNode.SelectSingleNode("General").Attributes.GetNamedItem("Version").Value)) <> 1 Then GoTo err_Renamed
        ' Every value below is looked up by name under this node, so element order in the file
        ' does not matter. Read order does matter: a failure partway through leaves the earlier
        ' properties updated and the later ones untouched.
        Dim xmlNode As XmlNode = xmlRootElementNode.SelectSingleNode("Properties")
        ' CBool on text accepts "True"/"False" as well as numeric strings, so "-1" gives True and
        ' "0" gives False, matching what BoolToXML produces.
        oPropC.SaveOnExit = CBool(xmlNode.SelectSingleNode("SaveOnExit_p").InnerText)
        oPropC.SelectContinuousOn = CBool(xmlNode.SelectSingleNode("SelectContinuousOn_p").InnerText)
        ' CShort raises on text outside -32768..32767 or on non-numeric text, which aborts the
        ' whole load at this point.
        oPropC.ColorPenIndex = CShort(xmlNode.SelectSingleNode("ColorPenIndex_p").InnerText)
        oPropC.PrintPaperRGBColor = CInt(xmlNode.SelectSingleNode("PrintPaperRGBColor_p").InnerText)
        oPropC.WidthPen = CShort(xmlNode.SelectSingleNode("WidthPen_p").InnerText)
        oPropC.LineStyle = CShort(xmlNode.SelectSingleNode("LineStyle_p").InnerText)
        oPropC.PointStyle = CShort(xmlNode.SelectSingleNode("PointStyle_p").InnerText)
        oPropC.DividePointType = CShort(xmlNode.SelectSingleNode("DividePointType_p").InnerText)
        ' Single values are routed through ValFromXML before CSng, unlike the integer and Boolean
        ' fields, which convert InnerText directly.
        oPropC.PointRadius = CSng(ValFromXML(xmlNode.SelectSingleNode("PointRadius_p").InnerText))
        oPropC.Elevation3D = CSng(ValFromXML(xmlNode.SelectSingleNode("Elevation3D_p").InnerText))
        oPropC.Height3D = CSng(ValFromXML(xmlNode.SelectSingleNode("Height3D_p").InnerText))
        oPropC.SnapOn = CBool(xmlNode.SelectSingleNode("SnapOn_p").InnerText)
        oPropC.SnapStepX = CSng(ValFromXML(xmlNode.SelectSingleNode("SnapStepX_p").InnerText))
        oPropC.SnapStepY = CSng(ValFromXML(xmlNode.SelectSingleNode("SnapStepY_p").InnerText))
        ' Snap settings are pushed to oModSxdC as soon as their three values are read, so a later
        ' failure still leaves the snap state applied.
        oModSxdC.SetSnap(oPropC.SnapOn, oPropC.SnapStepX, oPropC.SnapStepY)
        oPropC.GridOn = CBool(xmlNode.SelectSingleNode("GridOn_p").InnerText)
        oPropC.GridStepX = CSng(ValFromXML(xmlNode.SelectSingleNode("GridStepX_p").InnerText))
        oPropC.GridStepY = CSng(ValFromXML(xmlNode.SelectSingleNode("GridStepY_p").InnerText))
        ' Grid settings are applied the same way, right after their three values are parsed.
        oModSxdC.SetGrid(oPropC.GridOn, oPropC.GridStepX, oPropC.GridStepY)
        oPropC.HatchDistance = CSng(ValFromXML(xmlNode.SelectSingleNode("HatchDistance_p").InnerText))
        oPropC.HatchAngle = CSng(ValFromXML(xmlNode.SelectSingleNode("HatchAngle_p").InnerText))
        oPropC.HatchInside = CBool(xmlNode.SelectSingleNode("HatchInside_p").InnerText)
        oPropC.HatchBorder = CBool(xmlNode.SelectSingleNode("HatchBorder_p").InnerText)
        ' String properties take InnerText unconverted; an empty element yields an empty string
        ' rather than an error.
        oPropC.HatchMask = xmlNode.SelectSingleNode("HatchMask_p").InnerText
        oPropC.MirrorStay = CBool(xmlNode.SelectSingleNode("MirrorStay_p").InnerText)
        oPropC.SelectStay = CBool(xmlNode.SelectSingleNode("SelectStay_p").InnerText)
        oPropC.ScaleStay = CBool(xmlNode.SelectSingleNode("ScaleStay_p").InnerText)
        oPropC.ScaleEqual = CBool(xmlNode.SelectSingleNode("ScaleEqual_p").InnerText)
        oPropC.RotateStay = CBool(xmlNode.SelectSingleNode("RotateStay_p").InnerText)
        oPropC.SelectCursorSize = CShort(xmlNode.SelectSingleNode("SelectCursorSize_p").InnerText)
        oPropC.CrossCircleSize = CShort(xmlNode.SelectSingleNode("CrossCircleSize_p").InnerText)
        oPropC.ScreenXFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("ScreenXFactor_p").InnerText))
        oPropC.CircleSectors = CShort(xmlNode.SelectSingleNode("CircleSectors_p").InnerText)
        oPropC.xMin = CSng(ValFromXML(xmlNode.SelectSingleNode("xMin_p").InnerText))
        oPropC.yMin = CSng(ValFromXML(xmlNode.SelectSingleNode("yMin_p").InnerText))
        oPropC.zMin = CSng(ValFromXML(xmlNode.SelectSingleNode("zMin_p").InnerText))
        oPropC.xMax = CSng(ValFromXML(xmlNode.SelectSingleNode("xMax_p").InnerText))
        oPropC.yMax = CSng(ValFromXML(xmlNode.SelectSingleNode("yMax_p").InnerText))
        oPropC.zMax = CSng(ValFromXML(xmlNode.SelectSingleNode("zMax_p").InnerText))
        oPropC.DownLeftFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("DownLeftFactor_p").InnerText))
        oPropC.UpRightFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("UpRightFactor_p").InnerText))
        oPropC.WallWidth = CSng(ValFromXML(xmlNode.SelectSingleNode("WallWidth_p").InnerText))
        oPropC.CopyInOutWidth = CSng(ValFromXML(xmlNode.SelectSingleNode("CopyInOutWidth_p").InnerText))
        oPropC.FontNumber = CShort(xmlNode.SelectSingleNode("FontNumber_p").InnerText)
        oPropC.TextScale = CSng(ValFromXML(xmlNode.SelectSingleNode("TextScale_p").InnerText))
        oPropC.LineStyleScale = CSng(ValFromXML(xmlNode.SelectSingleNode("LineStyleScale_p").InnerText))
        oPropC.DimScale = CSng(ValFromXML(xmlNode.SelectSingleNode("DimScale_p").InnerText))
        oPropC.DimDist = CSng(ValFromXML(xmlNode.SelectSingleNode("DimDist_p").InnerText))
        oPropC.DimTextVerticalToLine = CBool(xmlNode.SelectSingleNode("DimTextVerticalToLine_p").InnerText)
        oPropC.DimTextAbove = CBool(xmlNode.SelectSingleNode("DimTextAbove_p").InnerText)
        oPropC.DimTextHorizontal = CBool(xmlNode.SelectSingleNode("DimTextHorizontal_p").InnerText)
        oPropC.DimArrowSize = CSng(ValFromXML(xmlNode.SelectSingleNode("DimArrowSize_p").InnerText))
        oPropC.DimTickSize = CSng(ValFromXML(xmlNode.SelectSingleNode("DimTickSize_p").InnerText))
        oPropC.DimOutExtLines = CSng(ValFromXML(xmlNode.SelectSingleNode("DimOutExtLines_p").InnerText))
        oPropC.DimInExtLines = CSng(ValFromXML(xmlNode.SelectSingleNode("DimInExtLines_p").InnerText))
        oPropC.DimTextFont = CShort(xmlNode.SelectSingleNode("DimTextFont_p").InnerText)
        oPropC.DimTextScale = CSng(ValFromXML(xmlNode.SelectSingleNode("DimTextScale_p").InnerText))
        oPropC.DimDecimal = CShort(xmlNode.SelectSingleNode("DimDecimal_p").InnerText)
        oPropC.DimDefText = xmlNode.SelectSingleNode("DimDefText_p").InnerText
        oPropC.DimFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("DimFactor_p").InnerText))
        oPropC.DimArrowType = CShort(xmlNode.SelectSingleNode("DimArrowType_p").InnerText)
        oPropC.AngleDefText = xmlNode.SelectSingleNode("AngleDefText_p").InnerText
        oPropC.AngleFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("AngleFactor_p").InnerText))
        oPropC.PrintUnit_MM = CSng(ValFromXML(xmlNode.SelectSingleNode("PrintUnit_MM_p").InnerText))
        oPropC.PrintLandScapeOn = CBool(xmlNode.SelectSingleNode("PrintLandScapeOn_p").InnerText)
        oPropC.PrintFactorX = CSng(ValFromXML(xmlNode.SelectSingleNode("PrintFactorX_p").InnerText))
        oPropC.PrintFactorY = CSng(ValFromXML(xmlNode.SelectSingleNode("PrintFactorY_p").InnerText))
        oPropC.PrintAllOn = CBool(xmlNode.SelectSingleNode("PrintAllOn_p").InnerText)
        oPropC.PrintExtendsOn = CBool(xmlNode.SelectSingleNode("PrintExtendsOn_p").InnerText)
        oPropC.PrintPaperX_MM = CSng(ValFromXML(xmlNode.SelectSingleNode("PrintPaperX_MM_p").InnerText))
        oPropC.PrintPaperY_MM = CSng(ValFromXML(xmlNode.SelectSingleNode("PrintPaperY_MM_p").InnerText))
        oPropC.PrintPaperMarginXY_MM = CSng(ValFromXML(xmlNode.SelectSingleNode("PrintPaperMarginXY_MM_p").InnerText))
        oPropC.SelectEnabled = CBool(xmlNode.SelectSingleNode("SelectEnabled_p").InnerText)
        oPropC.DialogEnabled = CBool(xmlNode.SelectSingleNode("DialogEnabled_p").InnerText)
        oPropC.LayerPen = CShort(xmlNode.SelectSingleNode("LayerPen_p").InnerText)
        oPropC.Language = CInt(xmlNode.SelectSingleNode("Language_p").InnerText)
        oPropC.FontName = xmlNode.SelectSingleNode("FontName_p").InnerText
        oPropC.FontBold = CBool(xmlNode.SelectSingleNode("FontBold_p").InnerText)
        oPropC.FontItalic = CBool(xmlNode.SelectSingleNode("FontItalic_p").InnerText)
        oPropC.FontStrikethrough = CBool(xmlNode.SelectSingleNode("FontStrikethrough_p").InnerText)
        oPropC.FontUnderline = CBool(xmlNode.SelectSingleNode("FontUnderline_p").InnerText)
        oPropC.FontCharset = CInt(xmlNode.SelectSingleNode("FontCharset_p").InnerText)
        oPropC.FontSize = CInt(xmlNode.SelectSingleNode("FontSize_p").InnerText)
        oPropC.WinFontsEnabled = CBool(xmlNode.SelectSingleNode("WinFontsEnabled_p").InnerText)
        Dim xmlElemNode As XmlNode
        ' The fill type is stored as attributes of one element rather than as inner text. A
        ' missing attribute makes GetNamedItem return Nothing, so .Value raises and the load
        ' stops.
        xmlElemNode = xmlNode.SelectSingleNode("FillType_p")
        Dim TypeFill As Short = CShort(xmlElemNode.Attributes.GetNamedItem("Type").Value)
        Dim ForeColorFill As Short = CShort(xmlElemNode.Attributes.GetNamedItem("ForeColor").Value)
        Dim BackColorFill As Short = CShort(xmlElemNode.Attributes.GetNamedItem("BackColor").Value)
        Dim HatchIndexOfFill As Integer = CInt(xmlElemNode.Attributes.GetNamedItem("HatchIndex").Value)
        Dim PatternOfFill As String = xmlElemNode.Attributes.GetNamedItem("Pattern").Value
        Dim zOrderOfFill As Integer = CInt(xmlElemNode.Attributes.GetNamedItem("zOrder").Value)
        Dim FlagsOfFill As Integer = CInt(xmlElemNode.Attributes.GetNamedItem("Flags").Value)
        ' All seven fill values are parsed into locals first and passed in a single call, so a bad
        ' attribute leaves the previous fill type fully unchanged instead of half set.
        oPropC.SetFillType(TypeFill, ForeColorFill, BackColorFill, _
            HatchIndexOfFill, PatternOfFill, zOrderOfFill, FlagsOfFill)
        oPropC.ShapeZorderOn = CBool(xmlNode.SelectSingleNode("ShapeZorderOn_p").InnerText)
        oPropC.SelectRegionOn = CBool(xmlNode.SelectSingleNode("SelectRegionOn_p").InnerText)
        oPropC.SelectInsideShapeOn = CBool(xmlNode.SelectSingleNode("SelectInsideShapeOn_p").InnerText)
        oPropC.RegionMarkWidth = CInt(xmlNode.SelectSingleNode("RegionMarkWidth_p").InnerText)
        oPropC.RegionRGBColor = CInt(xmlNode.SelectSingleNode("RegionRGBColor_p").InnerText)
        oPropC.RegionBoundingBoxOn = CBool(xmlNode.SelectSingleNode("RegionBoundingBoxOn_p").InnerText)
        oPropC.AnimationOn = CBool(xmlNode.SelectSingleNode("AnimationOn_p").InnerText)
        oPropC.AnimationInterVal = CInt(xmlNode.SelectSingleNode("AnimationInterVal_p").InnerText)
        oPropC.TilePictureFile = xmlNode.SelectSingleNode("TilePictureFile_p").InnerText
        oPropC.PatternsOn = CBool(xmlNode.SelectSingleNode("PatternsOn_p").InnerText)
        oPropC.CheckBackColorOn = CBool(xmlNode.SelectSingleNode("CheckBackColorOn_p").InnerText)
        oPropC.FixedSizeText = CInt(xmlNode.SelectSingleNode("FixedSizeText_p").InnerText)
        oPropC.GridLinesOn = CBool(xmlNode.SelectSingleNode("GridLinesOn_p").InnerText)
        oPropC.CrossHairStyle = CInt(xmlNode.SelectSingleNode("CrossHairStyle_p").InnerText)
        oPropC.SelectCursorHideOn = CBool(xmlNode.SelectSingleNode("SelectCursorHideOn_p").InnerText)
        ' The XML element name here lacks the Num suffix that the property name has.
        oPropC.SelectCursorMousePointerNum = CInt(xmlNode.SelectSingleNode("SelectCursorMousePointer_p").InnerText)
        oPropC.SelectCursorFile = xmlNode.SelectSingleNode("SelectCursorFile_p").InnerText
        oPropC.UndoRedoOn = CBool(xmlNode.SelectSingleNode("UndoRedoOn_p").InnerText)
        oPropC.RegionDragDisable = CBool(xmlNode.SelectSingleNode("RegionDragDisable_p").InnerText)
        oPropC.FixedSizePoint = CInt(xmlNode.SelectSingleNode("FixedSizePoint_p").InnerText)
        oPropC.MinTextSize = CInt(xmlNode.SelectSingleNode("MinTextSize_p").InnerText)
        oPropC.MinPointSize = CInt(xmlNode.SelectSingleNode("MinPointSize_p").InnerText)
        oPropC.CrossHairRGBColor = CInt(xmlNode.SelectSingleNode("CrossHairRGBColor_p").InnerText)
        oPropC.GridRGBColor = CInt(xmlNode.SelectSingleNode("GridRGBColor_p").InnerText)
        oPropC.ACADVersion = CShort(xmlNode.SelectSingleNode("ACADVersion_p").InnerText)
        oPropC.OriginTopLeft = CBool(xmlNode.SelectSingleNode("OriginTopLeft_p").InnerText)
        oPropC.TransparentPicOn = CBool(xmlNode.SelectSingleNode("TransparentPicOn_p").InnerText)
        oPropC.PixelWidth_MM = CSng(ValFromXML(xmlNode.SelectSingleNode("PixelWidth_MM_p").InnerText))
        oPropC.RoundEndCapOn = CBool(xmlNode.SelectSingleNode("RoundEndCapOn_p").InnerText)
        'V700
        oPropC.OnlyLinesACADExportOn = CBool(xmlNode.SelectSingleNode("OnlyLinesACADExportOn_p").InnerText)
        ' Elements in this and each later version-marked group are read unconditionally, so a
        ' document without them fails at the first missing one and returns False.
        oPropC.OnLoadAutoLimitsOn = CBool(xmlNode.SelectSingleNode("OnLoadAutoLimitsOn_p").InnerText)
        oPropC.TextWidthToHeightFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("TextWidthToHeightFactor_p").InnerText))
        oPropC.TextInitWidth = CSng(ValFromXML(xmlNode.SelectSingleNode("TextInitWidth_p").InnerText))
        oPropC.TextInitHeight = CSng(ValFromXML(xmlNode.SelectSingleNode("TextInitHeight_p").InnerText))
        oPropC.MouseDrawing = xmlNode.SelectSingleNode("MouseDrawing_p").InnerText
        oPropC.XMLencoding = xmlNode.SelectSingleNode("XMLencoding_p").InnerText
        oPropC.CrossHairOff = CBool(xmlNode.SelectSingleNode("CrossHairOff_p").InnerText)
        oPropC.ZoomFactor = CSng(ValFromXML(xmlNode.SelectSingleNode("ZoomFactor_p").InnerText))
        oPropC.PltTextQuality = CShort(xmlNode.SelectSingleNode("PltTextQuality_p").InnerText)
        oPropC.TextAlignWidth = CSng(ValFromXML(xmlNode.SelectSingleNode("TextAlignWidth_p").InnerText))
        oPropC.VectorTextExportOn = CBool(xmlNode.SelectSingleNode("VectorTextExportOn_p").InnerText)
        oPropC.PltUnit = CSng(ValFromXML(xmlNode.SelectSingleNode("PltUnit_p").InnerText))
        oPropC.PrintAllBlackOn = CBool(xmlNode.SelectSingleNode("PrintAllBlackOn_p").InnerText)
        oPropC.ACADPaperSpaceOn = CBool(xmlNode.SelectSingleNode("ACADPaperSpaceOn_p").InnerText)
        ' This value is applied to the control itself rather than stored in oPropC.
        Me.OLEDropMode = CShort(xmlNode.SelectSingleNode("OLEDropMode_p").InnerText)
        oPropC.ShowRealPixelWidth = CBool(xmlNode.SelectSingleNode("ShowRealPixelWidth_p").InnerText)
        oPropC.MagnifyScale = CSng(ValFromXML(xmlNode.SelectSingleNode("MagnifyScale_p").InnerText))
        oPropC.MagnifyLensSize = CShort(xmlNode.SelectSingleNode("MagnifyLensSize_p").InnerText)
        'V9000
        oPropC.SelectTextDitherOn = CBool(xmlNode.SelectSingleNode("SelectTextDitherOn_p").InnerText)
        oPropC.AutoOSnap = CInt(xmlNode.SelectSingleNode("AutoOSnap_p").InnerText)
        oPropC.AutoOSnapCircleRadiusInPixels = CShort(xmlNode.SelectSingleNode("AutoOSnapCircleRadiusInPixels_p").InnerText)
        oPropC.AutoOSnapApproachInPixels = CShort(xmlNode.SelectSingleNode("AutoOSnapApproachInPixels_p").InnerText)
        ' These three integer formats go through ValFromXML before CInt, unlike the other integer
        ' fields, which convert InnerText directly.
        oPropC.DimUnitFormat = CInt(ValFromXML(xmlNode.SelectSingleNode("DimUnitFormat_p").InnerText))
        oPropC.DimFractionalTick = CInt(ValFromXML(xmlNode.SelectSingleNode("DimFractionalTick_p").InnerText))
        oPropC.DimAngularUnitFormat = CInt(ValFromXML(xmlNode.SelectSingleNode("DimAngularUnitFormat_p").InnerText))
        oPropC.DXFCurveArcOn = CBool(xmlNode.SelectSingleNode("DXFCurveArcOn_p").InnerText)
        'V9300
        oPropC.JPGCompressQuality = CShort(ValFromXML(xmlNode.SelectSingleNode("JPGCompressQuality_p").InnerText))
        oPropC.ZoomMemoryOn = CBool(xmlNode.SelectSingleNode("ZoomMemoryOn_p").InnerText)
        'V10300
        oPropC.DXFAttribAsTextOn = CBool(xmlNode.SelectSingleNode("DXFAttribAsTextOn_p").InnerText)
        oPropC.DXFAttdefAsTextOn = CBool(xmlNode.SelectSingleNode("DXFAttdefAsTextOn_p").InnerText)
        oPropC.BackgroundPictureFile = xmlNode.SelectSingleNode("BackgroundPictureFile_p").InnerText
        oPropC.BackgroundPictureAlignment = CInt(xmlNode.SelectSingleNode("BackgroundPictureAlignment_p").InnerText)
        'V10600
        oPropC.ComplexLineTypesSupport = CBool(xmlNode.SelectSingleNode("ComplexLineTypesSupport_p").InnerText)
        oPropC.ScaleSensitivity = CSng(ValFromXML(xmlNode.SelectSingleNode("ScaleSensitivity_p").InnerText))
        'V10800
        oPropC.FixedDocumentTextSizeOn = CBool(xmlNode.SelectSingleNode("FixedDocumentTextSizeOn_p").InnerText)
        oPropC.VectorTextPresentationOn = CBool(xmlNode.SelectSingleNode("VectorTextPresentationOn_p").InnerText)
        oPropC.BackBitmapDrawingOn = CBool(xmlNode.SelectSingleNode("BackBitmapDrawingOn_p").InnerText)
        'V11200
        oPropC.TransparentSelectBoxOn = CBool(xmlNode.SelectSingleNode("TransparentSelectBoxOn_p").InnerText)
        oPropC.TransparentSelectBoxRGB = CInt(xmlNode.SelectSingleNode("TransparentSelectBoxRGB_p").InnerText)
        ' Unlike most Single fields, the opacity percentage is converted by CSng directly rather
        ' than through ValFromXML.
        oPropC.TransparentSelectBoxOpacityPercentage = CSng(xmlNode.SelectSingleNode("TransparentSelectBoxOpacityPercentage_p").InnerText)
        oPropC.TouchScreenOn = CBool(xmlNode.SelectSingleNode("TouchScreenOn_p").InnerText)
        oPropC.SilenceOn = CBool(xmlNode.SelectSingleNode("SilenceOn_p").InnerText)
        oPropC.BackBitmapSize = CInt(xmlNode.SelectSingleNode("BackBitmapSize_p").InnerText)
        'V11700
        oPropC.CyrazoControlShrinkInvisibleOn = CBool(xmlNode.SelectSingleNode("CyrazoControlShrinkInvisibleOn_p").InnerText)
        'V11900
        oPropC.CurveArcOn = CBool(xmlNode.SelectSingleNode("CurveArcOn_p").InnerText)
        'V15300
        oPropC.AntiAliasingOn = CBool(xmlNode.SelectSingleNode("AntiAliasingOn_p").InnerText)
        'V16600
        oPropC.FitOnResize = CBool(xmlNode.SelectSingleNode("FitOnResize_p").InnerText)
        'V16900
        oPropC.OpenGL = CBool(xmlNode.SelectSingleNode("OpenGL_p").InnerText)
        'V17600
        oPropC.ArcSegmentsLength = CSng(ValFromXML(xmlNode.SelectSingleNode("ArcSegmentsLength_p").InnerText))
        ' Minimum and maximum sector counts are stored independently; no check here requires the
        ' minimum to be at or below the maximum.
        oPropC.MinCircleSectors = CShort(xmlNode.SelectSingleNode("MinCircleSectors_p").InnerText)
        oPropC.MaxCircleSectors = CShort(xmlNode.SelectSingleNode("MaxCircleSectors_p").InnerText)
        'V18200
        oPropC.TextExcessSpaceFactor = CSng(xmlNode.SelectSingleNode("TextExcessSpaceFactor_p").InnerText)
        oPropC.TextExcessBackgroundColor = CInt(xmlNode.SelectSingleNode("TextExcessBackgroundColor_p").InnerText)
        'V21500
        oPropC.SVGImportConvertToShapeOn = CBool(xmlNode.SelectSingleNode("SVGImportConvertToShapeOn_p").InnerText)
        ' Runs after every complete parse, whether or not the refresh block below executes.
        EraseZoomFiles()
        ' Releases the Properties node reference before the optional refresh.
        xmlNode = Nothing
        'OnCreate
        If fStart And Me.Enabled Then
            ' Runs only when fStart is set and the control is enabled; otherwise the new
            ' properties are stored without a refresh or redraw. And evaluates both operands, so
            ' Me.Enabled is read even when fStart is False.
            oModSxdC.RefreshProprerties()
            'correzzione properties-------
            If oDimC.MagnifyOn Then EndMagnify()
            ' Zoom files are erased a second time after a possible EndMagnify, then the redraw
            ' comes last so it uses the refreshed properties.
            EraseZoomFiles()
            ExecCommand(CyrazoCommand.Redraw_c)
        End If
        ' Reached only when every read and the optional refresh succeeded.
        LoadCyrazoPropertiesFromXML = True
' Both the success path and every error jump arrive here, so this cleanup runs in either case.
err_Renamed:
        xmlRootElementNode = Nothing
    End Function
    ''' <summary>
    ''' Turns a Boolean into the Short form used in the XML: True becomes -1 and False becomes 0.
    ''' CBool reads "-1" back as True and "0" as False, so the values round-trip through the loader
    ''' above.
    ''' </summary>
    Private Function BoolToXML(ByVal bValue As Boolean) As Short

        ' -1 is the numeric value VB gives True, so a written value converts back to the same
        ' Boolean.
        If bValue Then
            BoolToXML = CShort(-1)
        Else
            BoolToXML = CShort(0)
        End If

    End Function
#End Region
End Class

Option Strict Off
Option Explicit On
Partial Public Class cCyrazo
	Inherits System.Windows.Forms.UserControl

    ' END_PRO

    ' BEGIN_PRO
#Region "cCyrazoDesign - Properties"
	' from Cyrazo.ctl 

    Function SaveCyrazoPropertiesToXML() As System.Xml.XmlDocument


        ' Builds a new document on every call with nothing shared between calls. It holds the xml
        ' declaration, a fixed comment, then the root CYRAZO-Properties. The root contains
        ' General (version, date, time) and Properties (one <Name>_p element per setting). Nothing
        ' is written to disk here; the caller receives the document and decides where it goes.
        Dim oXML As New Xml.XmlDocument()
        ' oSubElement first holds the declaration and, from the root insert on, the root element.
        ' The appends to the root further down depend on it still pointing at the root, so don't
        ' reuse it for anything else.
        Dim oComment, oMainElement, oSubElement, oPropElement As Xml.XmlNode
        Dim oAttribute As Xml.XmlAttribute


        Call SetIndex()

        ' Prepend the document with a processing instruction.
        If oPropC.XMLencoding <> Nothing Then
            ' set by user definition
            oSubElement = oXML.CreateProcessingInstruction("xml", _
                                                           " version='1.0' encoding='" & oPropC.XMLencoding & "'")
        Else
            ' This branch runs when XMLencoding is Nothing or an empty string, because VB string
            ' comparison treats Nothing as empty. Both cases give a declaration with a version and
            ' no encoding.
            oSubElement = oXML.CreateProcessingInstruction("xml", _
                                                           " version='1.0'")
        End If

        ' The declaration has to be the document's first node. It is appended while the document
        ' is still empty, and everything after it is added behind it.
        oXML.AppendChild(oSubElement)


        ' This comment goes between the declaration and the root. A comment placed ahead of the
        ' declaration would make the document invalid.
        oComment = oXML.CreateComment("Created by CYRAZO.DLL (http://www.cadcontrol.example)")

        ' Insert the comment before the root node.
        oXML.InsertBefore(oComment, Nothing)


        ' insert Root element
        oSubElement = oXML.CreateElement("CYRAZO-Properties")
        ' InsertBefore with Nothing as the reference node appends at the end of the child list, so
        ' the root lands after the comment. It returns the node it inserted, so oSubElement now
        ' refers to the root. An XmlDocument accepts only one document element, so a second root
        ' insert would throw.
        oSubElement = oXML.InsertBefore(oSubElement, Nothing)
        '
        ' end Root elemet


        ' insert GeneralElement
        oMainElement = oXML.CreateElement("General")
        ' General is attached before its attributes are set. The node is live in the tree, so the
        ' attributes added next still show up in the output.
        oSubElement.InsertBefore(oMainElement, Nothing)

        ' attribute Version
        oAttribute = oXML.CreateAttribute("Version")
        ' Written as a constant. It is not derived from the property elements that follow, so
        ' adding or removing an element below leaves it unchanged.
        oAttribute.Value = "1.0"
        ' SetNamedItem replaces an attribute that has the same name rather than adding a second
        ' one. Each attribute name therefore appears once on General.
        oMainElement.Attributes.SetNamedItem(oAttribute)

        ' attribute Date
        oAttribute = oXML.CreateAttribute("Date")
        ' DateString is the local system date in MM-dd-yyyy form. Two saves of identical settings
        ' differ here and in Time, so files cannot be compared byte for byte.
        oAttribute.Value = DateString
        oMainElement.Attributes.SetNamedItem(oAttribute)

        ' attribute Time
        oAttribute = oXML.CreateAttribute("Time")
        ' TimeString is read separately from DateString and uses the 24-hour HH:mm:ss form. If the
        ' date is read just before midnight and the time just after, the file pairs the old day
        ' with 00:00:00.
        oAttribute.Value = TimeString
        oMainElement.Attributes.SetNamedItem(oAttribute)

        oSubElement.InsertBefore(oMainElement, Nothing)
        ' end General

        ' create Element Property

        oMainElement = oXML.CreateElement("Properties")

        ' "SaveOnExit",
        oPropElement = oXML.CreateElement("SaveOnExit_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SaveOnExit))
        ' Every setting follows the same three steps: create <Name>_p, set its text, append it to
        ' Properties. The Nothing reference makes each insert an append, so the elements appear in
        ' the order of this code. The element names are the saved format, and renaming one changes
        ' what a later reader finds. Setting InnerText escapes markup characters, so values
        ' containing & or < are stored as text, not as markup.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Select Points Properties
        ' "SelectContinuousOn",
        oPropElement = oXML.CreateElement("SelectContinuousOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectContinuousOn))
        ' Flags go through BoolToXML before CStr, so every flag in this list uses the same text
        ' form, whatever BoolToXML returns.
        oMainElement.InsertBefore(oPropElement, Nothing)


        'Color Pen Index
        ' "ColorPenIndex",
        oPropElement = oXML.CreateElement("ColorPenIndex_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.ColorPenIndex)
        ' Integer-style settings are written with plain CStr, giving their decimal text.
        oMainElement.InsertBefore(oPropElement, Nothing)


        'Print Paper Color
        ' "PrintPaperRGBColor",
        oPropElement = oXML.CreateElement("PrintPaperRGBColor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.PrintPaperRGBColor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        'Width Approx
        ' "WidthPen",
        oPropElement = oXML.CreateElement("WidthPen_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.WidthPen)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Line properties
        ' "LineStyle",
        oPropElement = oXML.CreateElement("LineStyle_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.LineStyle)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Point style
        ' "PointStyle",
        oPropElement = oXML.CreateElement("PointStyle_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = (CStr(oPropC.PointStyle))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Divide Points
        ' "DividePointType",
        oPropElement = oXML.CreateElement("DividePointType_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DividePointType)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Divide Points Radius
        ' "PointRadius",
        oPropElement = oXML.CreateElement("PointRadius_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PointRadius)
        ' Fractional measurements are routed through ValToXML rather than CStr. CStr formats a
        ' floating value with the current culture's decimal separator, so 1.5 can come out as
        ' "1,5" on another machine's settings. Keep new fractional settings on ValToXML so they
        ' share one form.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Elevation3D
        ' "Elevation3D",
        oPropElement = oXML.CreateElement("Elevation3D_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.Elevation3D)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Hehgt3D
        ' "Height3D",
        oPropElement = oXML.CreateElement("Height3D_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.Height3D)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Snap on
        ' "SnapOn",
        oPropElement = oXML.CreateElement("SnapOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SnapOn))
        ' Snap and grid are each saved as an on flag plus separate X and Y steps. No check here
        ' ties a step to its flag or requires it to be positive; the file holds whatever the
        ' settings hold.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' SnapStepX
        ' "SnapStepX",
        oPropElement = oXML.CreateElement("SnapStepX_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.SnapStepX)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Snap Step Y
        ' "SnapStepY",
        oPropElement = oXML.CreateElement("SnapStepY_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.SnapStepY)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Grid on
        ' "GridOn",
        oPropElement = oXML.CreateElement("GridOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.GridOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Grid Step X
        ' "GridStepX",
        oPropElement = oXML.CreateElement("GridStepX_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.GridStepX)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Grid Step Y
        ' "GridStepY",
        oPropElement = oXML.CreateElement("GridStepY_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.GridStepY)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Hatch Distance
        ' "HatchDistance",
        oPropElement = oXML.CreateElement("HatchDistance_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.HatchDistance)
        ' Hatch distance and angle are fractional and go through ValToXML; the hatch inside and
        ' border flags below go through BoolToXML.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Hatch Angle
        ' "HatchAngle",
        oPropElement = oXML.CreateElement("HatchAngle_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.HatchAngle)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Hatch Inside
        ' "HatchInside",
        oPropElement = oXML.CreateElement("HatchInside_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.HatchInside))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Hatch Border
        ' "HatchBorder",
        oPropElement = oXML.CreateElement("HatchBorder_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.HatchBorder))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Hatch Mask
        ' "HatchMask",
        oPropElement = oXML.CreateElement("HatchMask_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.HatchMask
        ' HatchMask is assigned directly without CStr, so its text is exactly the string the
        ' setting returns.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Mirror stay
        ' "MirrorStay",
        oPropElement = oXML.CreateElement("MirrorStay_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.MirrorStay))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Select stay
        ' "SelectStay",
        oPropElement = oXML.CreateElement("SelectStay_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectStay))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Scale Stay
        ' "ScaleStay",
        oPropElement = oXML.CreateElement("ScaleStay_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.ScaleStay))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Scale equal 
        ' "ScaleEqual",
        oPropElement = oXML.CreateElement("ScaleEqual_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.ScaleEqual))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Rotate cursor Stay
        ' "RotateStay",
        oPropElement = oXML.CreateElement("RotateStay_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.RotateStay))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Select Cursor Size
        ' "SelectCursorSize",
        oPropElement = oXML.CreateElement("SelectCursorSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.SelectCursorSize)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Cross Circle Size
        ' "CrossCircleSize",
        oPropElement = oXML.CreateElement("CrossCircleSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.CrossCircleSize)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' ScreenXFactor
        ' "ScreenXFactor",
        oPropElement = oXML.CreateElement("ScreenXFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.ScreenXFactor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Polygon sectors
        ' "CircleSectors",
        oPropElement = oXML.CreateElement("CircleSectors_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.CircleSectors)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' xmin value left limit
        ' "xMin",
        oPropElement = oXML.CreateElement("xMin_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.xMin)
        ' The six limits are written as independent elements. Nothing here checks that xMin is
        ' below xMax, or the same for y and z, so an inverted range is saved as it stands.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' y min value left limit
        ' "yMin",
        oPropElement = oXML.CreateElement("yMin_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.yMin)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' z min value left limit
        ' "zMin",
        oPropElement = oXML.CreateElement("zMin_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.zMin)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' xmax value right limit
        ' "xMax",
        oPropElement = oXML.CreateElement("xMax_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.xMax)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' y max value right limit
        ' "yMax",
        oPropElement = oXML.CreateElement("yMax_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.yMax)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' z max value right limit
        ' "zMax",
        oPropElement = oXML.CreateElement("zMax_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.zMax)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' DownLeftFactor
        ' "DownLeftFactor",
        oPropElement = oXML.CreateElement("DownLeftFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DownLeftFactor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' UpRightFactor
        ' "UpRightFactor",
        oPropElement = oXML.CreateElement("UpRightFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.UpRightFactor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' WallWidth
        ' "WallWidth",
        oPropElement = oXML.CreateElement("WallWidth_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.WallWidth)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' CopyInOutWidth
        ' "CopyInOutWidth",
        oPropElement = oXML.CreateElement("CopyInOutWidth_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.CopyInOutWidth)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Font style
        ' "FontNumber",
        oPropElement = oXML.CreateElement("FontNumber_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FontNumber)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Text1Scale
        ' "TextScale",
        oPropElement = oXML.CreateElement("TextScale_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.TextScale)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Line Style Scale
        ' "LineStyleScale",
        oPropElement = oXML.CreateElement("LineStyleScale_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.LineStyleScale)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim style scale
        ' "DimScale",
        oPropElement = oXML.CreateElement("DimScale_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimScale)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim distance between two dim lines
        ' "DimDist",
        oPropElement = oXML.CreateElement("DimDist_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimDist)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' DimText vertical to Line
        oPropElement = oXML.CreateElement("DimTextVerticalToLine_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DimTextVerticalToLine))
        ' DimTextVerticalToLine has no quoted name comment like its neighbours, but it follows the
        ' same pattern and element naming as the rest.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' dimension line above or below 
        ' "DimTextAbove",
        oPropElement = oXML.CreateElement("DimTextAbove_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DimTextAbove))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Hori
        ' "DimTextHorizontal",
        oPropElement = oXML.CreateElement("DimTextHorizontal_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DimTextHorizontal))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim Arrow size
        ' "DimArrowSize",
        oPropElement = oXML.CreateElement("DimArrowSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimArrowSize)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim tick size 
        ' "DimTickSize",
        oPropElement = oXML.CreateElement("DimTickSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimTickSize)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Dim outer ext line 
        ' "DimOutExtLines",
        oPropElement = oXML.CreateElement("DimOutExtLines_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimOutExtLines)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Inner ext line 
        ' "DimInExtLines",
        oPropElement = oXML.CreateElement("DimInExtLines_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimInExtLines)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim font
        ' "DimTextFont",
        oPropElement = oXML.CreateElement("DimTextFont_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DimTextFont)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' Dim font scale 
        ' "DimTextScale",
        oPropElement = oXML.CreateElement("DimTextScale_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimTextScale)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim decimals
        ' "DimDecimal",
        oPropElement = oXML.CreateElement("DimDecimal_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DimDecimal)

        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim defined Text
        ' "DimDefText",
        oPropElement = oXML.CreateElement("DimDefText_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.DimDefText
        ' DimDefText is free text; InnerText escaping keeps any markup characters in it from
        ' breaking the document.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim factor 
        ' "DimFactor",
        oPropElement = oXML.CreateElement("DimFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.DimFactor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Dim arrow type
        ' "DimArrowType",
        oPropElement = oXML.CreateElement("DimArrowType_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DimArrowType)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Angle defined text
        ' "AngleDefText",
        oPropElement = oXML.CreateElement("AngleDefText_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.AngleDefText
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Angle text factor
        ' "AngleFactor",
        oPropElement = oXML.CreateElement("AngleFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.AngleFactor)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' PRINT-PROPERTIES
        ' "PrintUnit_MM",
        oPropElement = oXML.CreateElement("PrintUnit_MM_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PrintUnit_MM)
        ' PrintUnit_MM is fractional and uses ValToXML, like the other print measurements that
        ' follow.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "PrintLandScapeOn",
        oPropElement = oXML.CreateElement("PrintLandScapeOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.PrintLandScapeOn))

        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintFactorX",
        oPropElement = oXML.CreateElement("PrintFactorX_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PrintFactorX)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintFactorY",
        oPropElement = oXML.CreateElement("PrintFactorY_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PrintFactorY)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintAllOn",
        oPropElement = oXML.CreateElement("PrintAllOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.PrintAllOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "PrintExtendsOn",
        oPropElement = oXML.CreateElement("PrintExtendsOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.PrintExtendsOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintPaperX_MM",
        oPropElement = oXML.CreateElement("PrintPaperX_MM_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PrintPaperX_MM)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintPaperY_MM",
        oPropElement = oXML.CreateElement("PrintPaperY_MM_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PrintPaperY_MM)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintPaperMarginXY_MM",
        oPropElement = oXML.CreateElement("PrintPaperMarginXY_MM_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PrintPaperMarginXY_MM)
        ' The paper size and margin are stored in the units their names carry. The file records no
        ' unit of its own, so a reader has to take them from the element names.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' END - PRINT-PROPERTIES

        ' "SelectEnabled",
        oPropElement = oXML.CreateElement("SelectEnabled_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectEnabled))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "DialogEnabled",
        oPropElement = oXML.CreateElement("DialogEnabled_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DialogEnabled))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "LayerPen",
        oPropElement = oXML.CreateElement("LayerPen_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.LayerPen)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "Language",
        oPropElement = oXML.CreateElement("Language_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.Language)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' Name As String of Font to print
        ' "FontName",
        oPropElement = oXML.CreateElement("FontName_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.FontName
        ' FontName is assigned without CStr, so its text is exactly the string the setting
        ' returns. A name with spaces or & is kept intact by InnerText escaping.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "FontBold",
        oPropElement = oXML.CreateElement("FontBold_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.FontBold))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "FontItalic",
        oPropElement = oXML.CreateElement("FontItalic_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.FontItalic))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "FontStrikethrough",
        oPropElement = oXML.CreateElement("FontStrikethrough_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.FontStrikethrough))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "FontUnderline",
        oPropElement = oXML.CreateElement("FontUnderline_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.FontUnderline))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "FontCharset",
        oPropElement = oXML.CreateElement("FontCharset_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FontCharset)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "FontSize",
        oPropElement = oXML.CreateElement("FontSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FontSize)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "WinFontsEnabled",
        oPropElement = oXML.CreateElement("WinFontsEnabled_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.WinFontsEnabled))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "FillType",
        oPropElement = oXML.CreateElement("FillType_p")
        ' InnerText is the INPUT text.

        Dim oFillType As CyrazoFill_t
        ' These locals start at 0 or Nothing. Any value GetFillType leaves unset is written with
        ' that default rather than being left out.
        Dim psCurType, psInForeColor, psInBackColor As Short
        Dim plHatchIndex As Integer
        Dim psPattern As String
        Dim piZOrder, plFlag As Integer

        ' The fill is read in a single call and then copied, so all seven attributes describe the
        ' same fill state.
        Call oPropC.GetFillType(psCurType, psInForeColor, psInBackColor, plHatchIndex, _
                                 psPattern, piZOrder, plFlag)
        ' The copy into CyrazoFill_t is used only to build the attributes below. Changing the
        ' struct does not touch the settings.
        oFillType.iType = psCurType
        oFillType.iInForeColor = psInForeColor
        oFillType.iInBackColor = psInBackColor
        oFillType.lHatchIndex = plHatchIndex
        oFillType.sPattern = psPattern
        oFillType.zOrder = piZOrder
        oFillType.lFlags = plFlag


        ' "Type",
        oAttribute = oXML.CreateAttribute("Type")
        ' FillType_p is the only property element written as attributes instead of text. A reader
        ' has to look at Type, ForeColor, BackColor, HatchIndex, Pattern, zOrder and Flags on this
        ' element.
        oAttribute.Value = CStr(oFillType.iType)
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' "ForeColor",
        oAttribute = oXML.CreateAttribute("ForeColor")
        ' ForeColor and BackColor come from Short locals. Their text is therefore a signed decimal
        ' between -32768 and 32767.
        oAttribute.Value = CStr(oFillType.iInForeColor)
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' "BackColor",
        oAttribute = oXML.CreateAttribute("BackColor")
        oAttribute.Value = CStr(oFillType.iInBackColor)
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' "HatchIndex",
        oAttribute = oXML.CreateAttribute("HatchIndex")
        oAttribute.Value = CStr(oFillType.lHatchIndex)
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' "Pattern",
        oAttribute = oXML.CreateAttribute("Pattern")
        ' Pattern is assigned without CStr. Attribute values are escaped when the document is
        ' written out, so quotes and & in the pattern do not break the attribute.
        oAttribute.Value = oFillType.sPattern
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' "zOrder",
        oAttribute = oXML.CreateAttribute("zOrder")
        ' The attribute is named zOrder with a lower-case z, unlike the other attributes. A reader
        ' matching names exactly must use this spelling.
        oAttribute.Value = CStr(oFillType.zOrder)
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' "Flags",
        oAttribute = oXML.CreateAttribute("Flags")
        oAttribute.Value = CStr(oFillType.lFlags)
        oPropElement.Attributes.SetNamedItem(oAttribute)

        ' The element is appended only after all seven attributes are set. Its position in
        ' Properties is therefore the same as any text element at this point in the sequence.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "ShapeZorderOn",
        oPropElement = oXML.CreateElement("ShapeZorderOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.ShapeZorderOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "SelectRegionOn",
        oPropElement = oXML.CreateElement("SelectRegionOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectRegionOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "SelectInsideShapeOn",
        oPropElement = oXML.CreateElement("SelectInsideShapeOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectInsideShapeOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "RegionMarkWidth",
        oPropElement = oXML.CreateElement("RegionMarkWidth_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.RegionMarkWidth)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "RegionRGBColor",
        oPropElement = oXML.CreateElement("RegionRGBColor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.RegionRGBColor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "RegionBoundingBoxOn",
        oPropElement = oXML.CreateElement("RegionBoundingBoxOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.RegionBoundingBoxOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "AnimationOn",
        oPropElement = oXML.CreateElement("AnimationOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.AnimationOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "AnimationInterVal",
        oPropElement = oXML.CreateElement("AnimationInterVal_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.AnimationInterVal)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "TilePictureFile",
        oPropElement = oXML.CreateElement("TilePictureFile_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.TilePictureFile
        ' TilePictureFile is stored as the path text only. No file content is embedded, so the
        ' saved settings refer to a file that has to exist when they are used.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "PatternsOn",
        oPropElement = oXML.CreateElement("PatternsOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.PatternsOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "CheckBackColorOn",
        oPropElement = oXML.CreateElement("CheckBackColorOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.CheckBackColorOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "FixedSizeText",
        oPropElement = oXML.CreateElement("FixedSizeText_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FixedSizeText)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "GridLinesOn", 
        oPropElement = oXML.CreateElement("GridLinesOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.GridLinesOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "CrossHairStyle", 
        oPropElement = oXML.CreateElement("CrossHairStyle_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.CrossHairStyle)
        ' The numeric style is written with plain CStr, so every style value is kept as saved.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "SelectCursorHideOn",
        oPropElement = oXML.CreateElement("SelectCursorHideOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectCursorHideOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "SelectCursorMousePointer",
        oPropElement = oXML.CreateElement("SelectCursorMousePointer_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.SelectCursorMousePointerNum)
        ' The element is named SelectCursorMousePointer_p but holds SelectCursorMousePointerNum,
        ' the numeric form of the pointer.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "SelectCursorFile",
        oPropElement = oXML.CreateElement("SelectCursorFile_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.SelectCursorFile
        ' Like TilePictureFile, this is stored as a path, not as the cursor data itself.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "UndoRedoOn",
        oPropElement = oXML.CreateElement("UndoRedoOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.UndoRedoOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "RegionDragDisable",
        oPropElement = oXML.CreateElement("RegionDragDisable_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.RegionDragDisable))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "FixedSizePoint",
        oPropElement = oXML.CreateElement("FixedSizePoint_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FixedSizePoint)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "MinTextSize",
        oPropElement = oXML.CreateElement("MinTextSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.MinTextSize)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "MinPointSize",
        oPropElement = oXML.CreateElement("MinPointSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.MinPointSize)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "CrossHairRGBColor",
        oPropElement = oXML.CreateElement("CrossHairRGBColor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.CrossHairRGBColor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "GridRGBColor",
        oPropElement = oXML.CreateElement("GridRGBColor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.GridRGBColor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "ACADVersion",
        oPropElement = oXML.CreateElement("ACADVersion_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.ACADVersion)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "OriginTopLeft",
        oPropElement = oXML.CreateElement("OriginTopLeft_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.OriginTopLeft))
        ' OriginTopLeft is saved among the display flags. It only records the setting and changes
        ' no coordinate written above.
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "TransparentPicOn",
        oPropElement = oXML.CreateElement("TransparentPicOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.TransparentPicOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "PixelWidth_MM",
        oPropElement = oXML.CreateElement("PixelWidth_MM_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PixelWidth_MM)
        ' PixelWidth_MM is fractional and goes through ValToXML, like the other measurements.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "RoundEndCapOn",
        oPropElement = oXML.CreateElement("RoundEndCapOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.RoundEndCapOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "OnlyLinesACADExportOn",
        oPropElement = oXML.CreateElement("OnlyLinesACADExportOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.OnlyLinesACADExportOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "OnLoadAutoLimitsOn",
        oPropElement = oXML.CreateElement("OnLoadAutoLimitsOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.OnLoadAutoLimitsOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "TextWidthToHeightFactor",
        oPropElement = oXML.CreateElement("TextWidthToHeightFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.TextWidthToHeightFactor)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "TextInitWidth",
        oPropElement = oXML.CreateElement("TextInitWidth_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.TextInitWidth)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "TextInitHeight",
        oPropElement = oXML.CreateElement("TextInitHeight_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.TextInitHeight)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "MouseDrawing",
        oPropElement = oXML.CreateElement("MouseDrawing_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.MouseDrawing)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "XMLencoding",
        oPropElement = oXML.CreateElement("XMLencoding_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.XMLencoding
        ' This is the same XMLencoding that decided the declaration at the top. It is also written
        ' as an ordinary element, so it is available from the properties as well as from the
        ' declaration.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "CrossHairOff",
        oPropElement = oXML.CreateElement("CrossHairOff_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.CrossHairOff))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "ZoomFactor",
        oPropElement = oXML.CreateElement("ZoomFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.ZoomFactor)
        ' ZoomFactor is fractional and goes through ValToXML, so it shares one text form with the
        ' limits and scales.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PltTextQuality",
        oPropElement = oXML.CreateElement("PltTextQuality_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.PltTextQuality)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "TextAlignWidth",
        oPropElement = oXML.CreateElement("TextAlignWidth_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.TextAlignWidth)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "VectorTextExportOn",
        oPropElement = oXML.CreateElement("VectorTextExportOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.VectorTextExportOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "PltUnit",
        oPropElement = oXML.CreateElement("PltUnit_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.PltUnit)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "PrintAllBlackOn",
        oPropElement = oXML.CreateElement("PrintAllBlackOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.PrintAllBlackOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "ACADPaperSpaceOn",
        oPropElement = oXML.CreateElement("ACADPaperSpaceOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.ACADPaperSpaceOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "OLEDropMode",
        oPropElement = oXML.CreateElement("OLEDropMode_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(OLEDropMode)
        ' This is the only value taken from the control itself instead of from oPropC, so it
        ' reflects the control's own OLEDropMode at the moment of saving.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "ShowRealPixelWidth",
        oPropElement = oXML.CreateElement("ShowRealPixelWidth_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.ShowRealPixelWidth))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "MagnifyScale",
        oPropElement = oXML.CreateElement("MagnifyScale_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = modUpgradeFunctions.ValToXML(oPropC.MagnifyScale)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "MagnifyLensSize",
        oPropElement = oXML.CreateElement("MagnifyLensSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.MagnifyLensSize)
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "SelectTextDitherOn",
        oPropElement = oXML.CreateElement("SelectTextDitherOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.SelectTextDitherOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "AutoOSnap",
        oPropElement = oXML.CreateElement("AutoOSnap_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.AutoOSnap)
        ' AutoOSnap and its two pixel sizes use plain CStr. The pixel values are stored as counts
        ' and are not converted to drawing units.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "AutoOSnapCircleRadiusInPixels",
        oPropElement = oXML.CreateElement("AutoOSnapCircleRadiusInPixels_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.AutoOSnapCircleRadiusInPixels)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "AutoOSnapApproachInPixels",
        oPropElement = oXML.CreateElement("AutoOSnapApproachInPixels_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.AutoOSnapApproachInPixels)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "DimUnitFormat",
        oPropElement = oXML.CreateElement("DimUnitFormat_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DimUnitFormat)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "DimFractionalTick",
        oPropElement = oXML.CreateElement("DimFractionalTick_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DimFractionalTick)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "DimAngularUnitFormat",
        oPropElement = oXML.CreateElement("DimAngularUnitFormat_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.DimAngularUnitFormat)
        ' The three dimension unit formats are stored with plain CStr, so the file holds their
        ' values and not names.
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "DXFCurveArcOn",
        oPropElement = oXML.CreateElement("DXFCurveArcOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DXFCurveArcOn))
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "JPGCompressQuality",
        oPropElement = oXML.CreateElement("JPGCompressQuality_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.JPGCompressQuality)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "ZoomMemoryOn",
        oPropElement = oXML.CreateElement("ZoomMemoryOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.ZoomMemoryOn))
        oMainElement.InsertBefore(oPropElement, Nothing)


        ' "DXFAttribAsTextOn",
        oPropElement = oXML.CreateElement("DXFAttribAsTextOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DXFAttribAsTextOn))
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' "DXFAttdefAsTextOn",
        oPropElement = oXML.CreateElement("DXFAttdefAsTextOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(BoolToXML(oPropC.DXFAttdefAsTextOn))
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "BackgroundPictureFile",
        oPropElement = oXML.CreateElement("BackgroundPictureFile_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = oPropC.BackgroundPictureFile
        ' BackgroundPictureFile is a path only, in the same way as the tile and cursor files.
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "BackgroundPictureAlignment",
        oPropElement = oXML.CreateElement("BackgroundPictureAlignment_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.BackgroundPictureAlignment)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "ComplexLineTypesSupport",
        oPropElement = oXML.CreateElement("ComplexLineTypesSupport_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.ComplexLineTypesSupport)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "ScaleSensitivity",
        oPropElement = oXML.CreateElement("ScaleSensitivity_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.ScaleSensitivity)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "FixedDocumentTextSizeOn",
        oPropElement = oXML.CreateElement("FixedDocumentTextSizeOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FixedDocumentTextSizeOn)
        ' From this block on, values use plain CStr even where the name ends in On. Their text is
        ' whatever CStr produces for each value's type, not BoolToXML's form. A reader has to
        ' accept both forms across this list.
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "VectorTextPresentationOn",
        oPropElement = oXML.CreateElement("VectorTextPresentationOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.VectorTextPresentationOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "BackBitmapDrawingOn",
        oPropElement = oXML.CreateElement("BackBitmapDrawingOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.BackBitmapDrawingOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "TransparentSelectBoxOn",
        oPropElement = oXML.CreateElement("TransparentSelectBoxOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.TransparentSelectBoxOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "TransparentSelectBoxRGB",
        oPropElement = oXML.CreateElement("TransparentSelectBoxRGB_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.TransparentSelectBoxRGB)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "TransparentSelectBoxOpacityPercentage",
        oPropElement = oXML.CreateElement("TransparentSelectBoxOpacityPercentage_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.TransparentSelectBoxOpacityPercentage)
        ' The opacity is written as given. No range such as 0 to 100 is enforced at this point.
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "TouchScreenOn",
        oPropElement = oXML.CreateElement("TouchScreenOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.TouchScreenOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "SilenceOn",
        oPropElement = oXML.CreateElement("SilenceOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.SilenceOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "BackBitmapSize",
        oPropElement = oXML.CreateElement("BackBitmapSize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.BackBitmapSize)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "CyrazoControlShrinkInvisibleOn",
        oPropElement = oXML.CreateElement("CyrazoControlShrinkInvisibleOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.CyrazoControlShrinkInvisibleOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "CurveArcOn",
        oPropElement = oXML.CreateElement("CurveArcOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.CurveArcOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "AntiAliasingOn",
        oPropElement = oXML.CreateElement("AntiAliasingOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.AntiAliasingOn)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "ArcSegmentsLength",
        oPropElement = oXML.CreateElement("ArcSegmentsLength_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.ArcSegmentsLength)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "MinCircleSectors",
        oPropElement = oXML.CreateElement("MinCircleSectors_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.MinCircleSectors)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "MaxCircleSectors",
        oPropElement = oXML.CreateElement("MaxCircleSectors_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.MaxCircleSectors)
        ' MinCircleSectors and MaxCircleSectors are saved separately, with no check that the
        ' minimum does not exceed the maximum.
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "FitOnResize",
        oPropElement = oXML.CreateElement("FitOnResize_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.FitOnResize)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "OpenGL",
        oPropElement = oXML.CreateElement("OpenGL_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.OpenGL)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "TextExcessSpaceFactor",
        oPropElement = oXML.CreateElement("TextExcessSpaceFactor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.TextExcessSpaceFactor)
        ' TextExcessSpaceFactor uses plain CStr. If it holds a fractional value, its decimal
        ' separator follows the current culture.
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "TextExcessBackgroundColor",
        oPropElement = oXML.CreateElement("TextExcessBackgroundColor_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.TextExcessBackgroundColor)
        oMainElement.InsertBefore(oPropElement, Nothing)
        ' "SVGImportConvertToShapeOn",
        oPropElement = oXML.CreateElement("SVGImportConvertToShapeOn_p")
        ' InnerText is the INPUT text.
        oPropElement.InnerText = CStr(oPropC.SVGImportConvertToShapeOn)
        oMainElement.InsertBefore(oPropElement, Nothing)

        ' Properties is built while detached and attached last, so in the document General comes
        ' before Properties. After this the root has exactly these two children.
        oSubElement.InsertBefore(oMainElement, Nothing)

        ' Assigning to the function name sets the return value. The returned reference is held
        ' separately from the local variable.
        SaveCyrazoPropertiesToXML = oXML

        ' These assignments only drop the local references. The document and every node in it stay
        ' reachable through the returned value.
        oComment = Nothing
        oMainElement = Nothing
        oSubElement = Nothing
        oPropElement = Nothing
        oAttribute = Nothing

        ' Clearing oXML after the return value was set does not affect what the caller receives.
        oXML = Nothing

    End Function


#End Region
	' END_PRO
End Class

' Writes an SVG drawing as a text file, one element per line. OpenSVG opens the file and writes
' the XML and DOCTYPE header and the root svg element, which gets its size and a viewBox enlarged
' around the given box, plus a placeholder where the defs block will go. The block and shape
' methods then append lines at the current indentation; each of them returns False and writes
' nothing while no file is open. CloseSVG adds the demo text if needed and closes the root
' element, then reads the whole file back, swaps the placeholder for the collected defs text and
' writes the file again. The file number m_Fr is the shared open/closed state, so calls must run
' OpenSVG, then the additions, then CloseSVG.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Xml
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cSVG

    ''' <summary>
    ''' 567 is 1440 twips per inch divided by 2.54 cm per inch (566.9), rounded.
    ''' </summary>
    Public Const C_TwipsPerCm As Integer = 567

    ''' <summary>
    ''' Zero means no file is open: every writing method tests it before printing, OpenSVG sets it
    ''' from FreeFile and CloseSVG puts it back to 0.
    ''' </summary>
    Private m_Fr As Short                           'File Number
    Private m_Unit As String                        'Unit cm,mm,in,...
    ''' <summary>
    ''' Starts as one C_Tab in OpenSVG, gains one C_Tab per BeginBlock and loses one per EndBlock,
    ''' so nested groups are indented by three spaces per level.
    ''' </summary>
    Private m_Tab As String                         'Spaces at the beginning of each line
    Private m_Dx As Single                          'x- Text Offset
    Private m_Dy As Single                          'y- Text Offset
    Private m_Index As Integer                      'Index in oDim
    Private sProp() As String                       'Text properties
    Private m_iLayer As Short                       'Actual Layer
    Private m_iFontNumber As Short                      'Actual Font number
    Private m_DefStrokeWidth As Single              'Default Strokewidth
    Private m_SvgFile As String                     'Name of SVG file
    Private m_SvgPath As String                     'Pfad der Gruppe
    Private m_z As Single                           'Absolute height
    Private m_sGenStyle As String                   'Generated style for selection
    Private m_DefUnit As String                     'Default Unit
    Private m_InitUnit As String                    'Init Unit
    Private fNoViewBox As Boolean                   'Is TRUE if SVG file has no viewbox

    Private m_WidthCM As Single                     'Width of SVG field in cm
    Private m_HeightCM As Single                    'Height of SVG field in cm  
    Private m_ViewBoxXmin As Single                 'Upper left of viewbox x-coordinate
    Private m_ViewBoxYmin As Single                 'Upper left of viewbox y-coordinate
    Private m_ViewBoxWidth As Single                'Width of viewbox
    Private m_ViewBoxHeight As Single               'Height of viewbox
    Private m_OriginTopLeft As Boolean              'Is TRUE if Ypositive down
    Private m_FontSize As Single                    'Font size

    ''' <summary>
    ''' Filled during drawing and written in place of the [##DEFS##] placeholder by CloseSVG;
    ''' OpenSVG clears it together with sDefsIds.
    ''' </summary>
    Private sDefs As String                         'Collecting variable for defs 
    Private sDefsIds() As String                    'Array for all Ids defined in defs 
    Private sPatterns() As String                   'Array for all defined patterns 
    Private lMaxPatterns As Integer                 'Last used number in array

    'Polyline
    Private PolyDataXYZ(,) As Single                'Polyline Data
    Private CurPolyLine As Short                    'Actual Polyline
    Private fContinuePolyline As Boolean            'Data of last Polyline

    Private m_Def As String
    Private Const C_Tab As String = "   "
    Private Const C_FontFamily As String = "Verdana"

    ''' <summary>
    ''' These factors agree with each other: 90 pixels per inch / 25.4 mm gives C_MMToPixel
    ''' 3.543307, C_PixelToMM is its reciprocal (3.543307 × 0.2822222 ≈ 1), C_CMToPixel is ten times
    ''' C_MMToPixel and C_PointToPixel is 90/72.
    ''' </summary>
    Private Const C_PixelToMM As Single = 0.2822222                 '(CorelDraw)
    Private Const C_PointToPixel As Single = 1.25                   '(CorelDraw)
    Private Const C_MMToPixel As Single = 3.543307                  '(CorelDraw)
    Private Const C_CMToPixel As Single = 35.43307                  'Nach Coreldraw ausgemessen (35.43307)
    Private Const C_InchToPixel As Single = 90                      '(CorelDraw)

    Private m_xmlDoc As Xml.XmlDocument
    Private m_sTextSpan As String
    Private m_FirstTSpanX As Single
    Private m_FirstTSpanY As Single
    Private m_IgnoreViewbox As Boolean

    ''' <summary>
    '''  Simply sets the original index for the base class structures.
    ''' </summary>
    Public Property avIndex() As Integer
        Get
            ' The index is taken from o_index lazily while it is still 0, so assigning 0 makes the
            ' next read load it again.
            If (m_Index = 0) Then
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property

    Public Property OriginTopLeft() As Boolean
        Get
            OriginTopLeft = m_OriginTopLeft
        End Get
        Set(ByVal Value As Boolean)
            m_OriginTopLeft = Value
        End Set
    End Property

    Public Sub New()
        ' The index chosen here later selects the oDim entry whose fDemoMode flag CloseSVG checks.
        avIndex = o_index
        OriginTopLeft = False
        m_iLayer = 1
        m_iFontNumber = 1
        m_IgnoreViewbox = True
    End Sub

    Public Function OpenSVG(ByRef sSVGFile As String, ByRef WidthCm As Single, ByRef HeightCm As Single, ByRef ViewBoxXmin As Single, ByRef ViewBoxYmin As Single, ByRef ViewBoxXmax As Single, ByRef ViewBoxYmax As Single) As Boolean
        Dim ViewBoxXa As Single, ViewBoxYa As Single, ViewBoxWidtha As Single, ViewBoxHeighta As Single
        Dim s As String
        Dim STmp As String
        Dim sViewBoxStroke As Single        'New Strokewidth relativ to  viewbox
        Dim sCmStroke As Single             'New Strokewidth relativ to  cm

        ' Precondition: an empty file name or a zero size returns False before any file or field
        ' is touched.
        If Len(sSVGFile) = 0 Or WidthCm = 0 Or HeightCm = 0 Then Exit Function

        'Save the viewbox as seen in Illustrator
        m_WidthCM = WidthCm
        m_HeightCM = HeightCm
        m_ViewBoxXmin = ViewBoxXmin
        m_ViewBoxYmin = ViewBoxYmin
        ' The viewBox arguments arrive as min/max corners, so width and height are their
        ' differences.
        m_ViewBoxWidth = ViewBoxXmax - ViewBoxXmin
        m_ViewBoxHeight = ViewBoxYmax - ViewBoxYmin

        'Adapt the viewbox (Coordinates in coordinate system of Illustrator
        ViewBoxXa = CSng(m_ViewBoxXmin - 0.1 * m_ViewBoxWidth)
        ViewBoxYa = CSng(-(m_ViewBoxYmin + 1.1 * m_ViewBoxHeight))
        ViewBoxWidtha = CSng(1.2 * m_ViewBoxWidth)
        ViewBoxHeighta = CSng(1.2 * m_ViewBoxHeight)

        ' Opening again while a file is still open first finishes the old one through CloseSVG, so
        ' it still receives its defs and closing tag.
        If m_Fr <> 0 Then CloseSVG()
        m_Tab = C_Tab

        'Default value
        Dim sUnit As String = Nothing

        If Len(sUnit) Then
            'Check the unit
            m_Unit = LCase(Trim(sUnit))
            If InStr("em/ex/px/pt/pc/cm/mm/in/", m_Unit & "/") <> 0 Then m_Unit = "cm"
        Else
            ' With m_Unit empty, the attributes written by AddRect, AddCircle and the other shape
            ' methods carry bare numbers, which SVG reads as viewBox user units.
            m_Unit = Nothing
        End If

        m_Fr = CShort(FreeFile())
        m_SvgFile = sSVGFile
        FileOpen(m_Fr, sSVGFile, OpenMode.Output)
        ' The declared encoding is the name of the system default encoding, so the header names
        ' the same code page the text output is written in.
        PrintLine(m_Fr, "<?xml version=" & frIn("1.0") & " encoding=" & frIn(System.Text.Encoding.Default.WebName) & " standalone=" & frIn("no") & "?>")

        'Standartheader
        PrintLine(m_Fr, "<!DOCTYPE svg PUBLIC " & frIn("-//W3C//DTD SVG 20001102 Stylable//EN"))
        PrintLine(m_Fr, m_Tab & frIn("http://www.w3.org/TR/2000/CR-SVG-20001102/DTD/svg-20001102.dtd") & ">")
        PrintLine(m_Fr, "<!-- Created by CYRAZO-Software.cyrazo.DLL -->")

        STmp = "<svg xmlns=" & frIn("http://www.w3.org/2000/svg") & " xmlns:xlink=" & _
                             frIn("http://www.w3.org/1999/xlink") & vbCrLf
        s = STmp & _
            " xmlns:ev=" & frIn("http://www.w3.org/2001/xml-events") & _
            " version=" & frIn("1.1") & " baseProfile=" & frIn("full") & vbCrLf


        ' And binds tighter than Or, so this is true when the width is positive, or when the
        ' height is positive and the enlarged width is nonzero.
        If m_ViewBoxWidth > 0 Or m_ViewBoxHeight > 0 And ViewBoxWidtha <> 0 Then
            'Speciell für Bilder mit Vergößerung der ViewBox
            s = s & " width=" & frIn(Trim(Str(WidthCm)) & "cm") & _
                  " height=" & frIn(Trim(Str(HeightCm)) & "cm")
            s = s & " viewBox=" & frIn(Trim(Str(ViewBoxXa)) & " " & _
                                       Trim(Str(ViewBoxYa)) & _
                                       " " & Trim(Str(ViewBoxWidtha)) & _
                                       " " & Trim(Str(ViewBoxHeighta)))

            ' The stroke width is the ratio of the two diagonals (viewBox units per cm) scaled by
            ' 1/10 and C_PixelToMM. For example, a 120 × 120 viewBox (diagonal 169.7) on 10 × 10
            ' cm (diagonal 14.14) gives 12 / 10 × 0.2822222 ≈ 0.339.
            sCmStroke = Sqrt(ViewBoxWidtha ^ 2 + ViewBoxHeighta ^ 2)   'Size of drawing area in pixel
            sViewBoxStroke = Sqrt(WidthCm ^ 2 + HeightCm ^ 2)         'Size of drawing area in cm
            m_DefStrokeWidth = sCmStroke / sViewBoxStroke / 10 * C_PixelToMM

        Else
            ' Without a viewBox, width and height carry m_Unit, and the fixed default stroke
            ' 0.028222222 equals C_PixelToMM / 10.
            s = s & " width=" & frIn(Trim(Str(WidthCm)) & m_Unit) & _
                    " height=" & frIn(Trim(Str(HeightCm)) & m_Unit)

            'Default StrokeWidth
            m_DefStrokeWidth = 0.028222222
        End If

        ' The marker stays in the file until CloseSVG, because defs gathered while drawing can
        ' only be inserted once all elements are written.
        s = s & ">[##DEFS##]"                   'DEFS for colors and styles
        PrintLine(m_Fr, s)
        sDefs = Nothing : ReDim sDefsIds(0)

        OpenSVG = True

    End Function

    ''' <summary>
    ''' Places the demo message at the viewBox's upper left with a text height of one twentieth of
    ''' the viewBox height, e.g. 2.5 for a height of 50. Its empty id means no id attribute, and
    ''' layer 0 sets the colours.
    ''' </summary>
    Private Function AddDemoMode() As Integer
        Dim z As String = ""
        Dim D_DemoMSG As String = prgGlobals.D_DemoMSG
        Const D_FontName As String = "Arial"
        Const fCxInMiddle As Boolean = False    '... x in Mitte der Elementbox
        Const fCyInMiddle As Boolean = False    '... y in Mitte der Elementbox
        Const fPosPixel As Boolean = False      'x,y ist in Pixel der Viewbox
        Const fHeightPixel As Boolean = False   'z ist in Pixel der Viewbox
        Const iRotation As Single = 0           'Clockwise in Degree
        Const iAxRGB As Integer = 0             'Vordergrundfarbe vom Text schwarz
        Const iLayer As Short = 0                  'Immer einsetzbar
        'Hintergrundfarbe oder Rahmenfarbe und Rahmenbreite werden automatisch errechnet

        'DEMO Message, Farbe werden über Layer festgelegt
        AddText(z, D_DemoMSG, D_FontName, m_ViewBoxXmin, m_ViewBoxYmin, m_ViewBoxHeight / 20, _
                fCxInMiddle, fCyInMiddle, fPosPixel, fHeightPixel, iRotation, iAxRGB, iLayer)
    End Function


    Public Function CloseSVG() As Boolean

        ' Only an open file is finished; a second call does nothing and returns False.
        If m_Fr <> 0 Then
            'Füge ggf. DemoMode-MSG hinzu
            If oDim(avIndex).fDemoMode Then AddDemoMode()

            PrintLine(m_Fr, "</svg>")
            PrintLine(m_Fr, vbNullString)
            LibFileIO.FileClose(m_Fr)

            Dim BinStr As String

            ' The finished file is read back whole: BinStr is sized to the file length, so FileGet
            ' in binary mode fills it with every byte.
            m_Fr = CShort(FreeFile())
            FileOpen(m_Fr, m_SvgFile, OpenMode.Binary)
            BinStr = Space(FileLen(m_SvgFile))
            FileGet(m_Fr, BinStr)
            LibFileIO.FileClose(m_Fr)

            ' With no defs collected, the placeholder is simply removed, leaving the root start
            ' tag closed by ">".
            If sDefs <> Nothing Then
                Replacement(BinStr, "[##DEFS##]", vbCrLf & "   <defs>" & vbCrLf & "      " & sDefs & "   </defs>")
            Else
                Replacement(BinStr, "[##DEFS##]", Nothing)
            End If

            ' The old file is deleted before rewriting because binary-mode output overwrites bytes
            ' in place without truncating. When the placeholder is removed, the text is 10
            ' characters shorter, and the old tail bytes would otherwise remain.
            DeleteFile(m_SvgFile)

            m_Fr = CShort(FreeFile())
            FileOpen(m_Fr, m_SvgFile, OpenMode.Binary)
            FilePut(m_Fr, BinStr)
            LibFileIO.FileClose(m_Fr)

            ' Success is judged only by whether the file exists after the rewrite.
            CloseSVG = IsFile(m_SvgFile)

            ' Resetting the file number makes every later Add or Block call return False until
            ' OpenSVG runs again.
            m_Fr = 0
        End If

    End Function


    ''' <summary>
    '''Creates the id attribute for an element
    ''' </summary>
    Public Function MyID(ByRef sId As String) As String

        ' An empty sId yields an empty result, so no id attribute is written and the remembered id
        ' stays unchanged.
        If Len(sId) Then
            'Add a number if the element Id is consecutive
            Static sIDLast As String
            Static lIdCnt As Integer

            ' Only back-to-back repeats get a suffix: ids "a", "a", "a", "b", "a" become "a",
            ' "a-1", "a-2", "b", "a". The counters are Static, so they persist per instance across
            ' calls.
            If sIDLast = sId Then
                lIdCnt = lIdCnt + 1
                MyID = " id=" & LibMath.Chr(34) & sId & "-" & VB6.Format(lIdCnt) & LibMath.Chr(34)
            Else
                MyID = " id=" & LibMath.Chr(34) & sId & LibMath.Chr(34)
                lIdCnt = 0
            End If
            sIDLast = sId
        End If

    End Function

    ''' <summary>
    ''' Each BeginBlock needs a matching EndBlock so the g elements nest and the indentation returns
    ''' to its level.
    ''' </summary>
    Public Function BeginBlock(ByRef sId As String) As Boolean
        If m_Fr = 0 Then Exit Function
        PrintLine(m_Fr, m_Tab & "<g" & MyID(sId) & ">")
        m_Tab = m_Tab & C_Tab
        BeginBlock = True
    End Function

    Public Function EndBlock() As Boolean
        On Error Resume Next

        If m_Fr = 0 Then Exit Function

        ' The indentation never shrinks below one C_Tab, so an unmatched EndBlock still writes
        ' </g> at the base indent.
        If Len(m_Tab) - Len(C_Tab) > 0 Then
            m_Tab = Mid(m_Tab, 1, Len(m_Tab) - Len(C_Tab))
        End If

        PrintLine(m_Fr, m_Tab & "</g>")
        EndBlock = True

    End Function


    Public Function AddDescription(ByRef sDescription As String) As Boolean
        If m_Fr = 0 Then Exit Function
        ' SecurityElement.Escape turns <, >, &, quotes and apostrophes into entities, so free text
        ' cannot break the markup.
        PrintLine(m_Fr, m_Tab & "<desc>" & System.Security.SecurityElement.Escape(sDescription) & "</desc>")
        AddDescription = True
    End Function

    Public Function AddRect(ByRef sId As String, ByRef xm As Single, _
                             ByRef ym As Single, ByRef Widthm As Single, _
                             ByRef Heightm As Single, Optional ByRef RGBFill As Integer = 0, _
                             Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, _
                             Optional ByRef rxm As Single = 0, Optional ByRef rym As Single = 0) As Boolean

        If m_Fr = 0 Then Exit Function

        ' When only one corner radius is given, the other takes its value. Because the parameters
        ' are ByRef, a variable passed by the caller receives that copy too.
        If rxm <> 0 Or rym <> 0 Then
            If rxm = 0 Then rxm = rym
            If rym = 0 Then rym = rxm
            ' Only the position passes through SVGx and SVGy; width, height and radii are written
            ' as given.
            PrintLine(m_Fr, m_Tab & "<rect" & MyID(sId) & " x=" & frIn(Trim(Str(SVGx(xm))) & m_Unit) & " y=" & frIn(Trim(Str(SVGy(ym, False))) & m_Unit) & _
                  " width=" & frIn(Trim(Str(Widthm)) & m_Unit) & " height=" & frIn(Trim(Str(Heightm)) & m_Unit) & _
                  " rx=" & frIn(Trim(Str(rxm)) & m_Unit) & " ry=" & frIn(Trim(Str(rym)) & m_Unit) & _
                  ShapeStyle(RGBFill, RGBStroke, iStrokeWidth) & " />")
        Else
            PrintLine(m_Fr, m_Tab & "<rect" & MyID(sId) & " x=" & frIn(Trim(Str(SVGx(xm))) & m_Unit) & " y=" & frIn(Trim(Str(SVGy(ym, False))) & m_Unit) & _
                  " width=" & frIn(Trim(Str(Widthm)) & m_Unit) & " height=" & frIn(Trim(Str(Heightm)) & m_Unit) & _
                  ShapeStyle(RGBFill, RGBStroke, iStrokeWidth) & " />")
        End If
        AddRect = True
    End Function


    Public Function AddCircle(ByRef sId As String, ByRef xCm As Single, _
                              ByRef yCm As Single, ByRef rm As Single, Optional ByRef RGBFill As Integer = -1, _
                              Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, _
                              Optional ByRef iLineStyle As Short = 0) As Boolean
        If m_Fr = 0 Then Exit Function
        ' The centre is converted with SVGx/SVGy while the radius is written unchanged; the
        ' default fill is -1, unlike AddRect's 0.
        PrintLine(m_Fr, m_Tab & "<circle" & MyID(sId) & " cx=" & frIn(Trim(Str(SVGx(xCm))) & m_Unit) & " cy=" & frIn(Trim(Str(SVGy(yCm, False))) & m_Unit) & _
                  " r=" & frIn(Trim(Str(rm)) & m_Unit) & _
                  ShapeStyle(RGBFill, RGBStroke, iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " />")
        AddCircle = True
    End Function

    Public Function AddEllipse(ByRef sId As String, ByRef xCm As Single, _
                               ByRef yCm As Single, ByRef rxm As Single, ByRef rym As Single, _
                               Optional ByRef RGBFill As Integer = -1, _
                               Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, _
                               Optional ByRef iLineStyle As Short = 0) As Boolean

        If m_Fr = 0 Then Exit Function
        PrintLine(m_Fr, m_Tab & "<ellipse" & MyID(sId) & " cx=" & frIn(Trim(Str(SVGx(xCm))) & m_Unit) & " cy=" & frIn(Trim(Str(SVGy(yCm, False))) & m_Unit) & _
                  " rx=" & frIn(Trim(Str(rxm)) & m_Unit) & " ry=" & frIn(Trim(Str(rym)) & m_Unit) & _
                  ShapeStyle(RGBFill, RGBStroke, iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " />")
        AddEllipse = True
    End Function

    Public Function AddPoint(ByRef sId As String, ByRef x1m As Single, _
                                ByRef y1m As Single, Optional ByRef RGBStroke As Integer = 0, _
                                Optional ByRef iStrokeWidth As Short = 0) As Boolean
        Dim x2m As Single, y2m As Single

        ' A point is drawn as a line whose end equals its start, so only the stroke settings from
        ' ShapeStyle shape it, and no LineStyle is added.
        x2m = x1m
        y2m = y1m

        If m_Fr = 0 Then Exit Function
        PrintLine(m_Fr, m_Tab & "<line" & MyID(sId) & " x1=" & frIn(Trim(Str(SVGx(x1m))) & m_Unit) & " y1=" & frIn(Trim(Str(SVGy(y1m, False))) & m_Unit) & _
                                   " x2=" & frIn(Trim(Str(SVGx(x2m))) & m_Unit) & " y2=" & frIn(Trim(Str(SVGy(y2m, False))) & m_Unit) & _
                                   ShapeStyle(-1, RGBStroke, iStrokeWidth) & " />")
        AddPoint = True
    End Function

    Public Function AddLine(ByRef sId As String, ByRef x1m As Single, _
                            ByRef y1m As Single, ByRef x2m As Single, ByRef y2m As Single, _
                            Optional ByRef RGBStroke As Integer = 0, Optional ByRef iStrokeWidth As Short = 0, _
                            Optional ByRef iLineStyle As Short = 0) As Boolean
        If m_Fr = 0 Then Exit Function
        ' Same line output as AddPoint with separate endpoints, plus LineStyle built from
        ' iLineStyle and the stroke width.
        PrintLine(m_Fr, m_Tab & "<line" & MyID(sId) & " x1=" & frIn(Trim(Str(SVGx(x1m))) & m_Unit) & " y1=" & frIn(Trim(Str(SVGy(y1m, False))) & m_Unit) & _
                                   " x2=" & frIn(Trim(Str(SVGx(x2m))) & m_Unit) & " y2=" & frIn(Trim(Str(SVGy(y2m, False))) & m_Unit) & _
                                   ShapeStyle(-1, RGBStroke, iStrokeWidth) & LineStyle(iLineStyle, iStrokeWidth) & " />")
        AddLine = True
    End Function


End Class

' Walks an SVG element tree and turns each drawable element into shapes in the current Cyrazo
' document, recursing into svg, g and a containers. Each element's colours, stroke width, font
' size and font flags come from the style sheet held in m_Def, its style attribute and its
' presentation attributes. The inherited values are put back after each element, so they reach
' only that element and its children. A transform attribute composes into the shared mat2d, and
' handles of shapes created under a transform are queued in hTrans and moved together by
' GS_Lab_Trans before the previous matrix returns. Groups that yield more than one shape are
' passed to CreateBlock, images go through a temporary file, and NearestPaletteIndexColor maps RGB
' values onto the palette, growing it when there is room.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.Math
Imports Cyrazo.LibGen
Imports Cyrazo.LibMath
Imports Cyrazo.LibFileIO
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cSVG

    ''' <summary>
    ''' Processes one level of sibling nodes. mat2d is ByRef and shared with the recursive calls, so
    ''' a child starts with its ancestors' transforms already in the matrix. FillRGB, StrokeRGB,
    ''' StrokeWidth and FontSize arrive as inherited values, are changed per element, and are reset
    ''' from the tmp copies at the end of each iteration.
    ''' </summary>
    Private Sub ScanSVGDocument(ByVal xmlList As System.Xml.XmlNodeList, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single, ByVal FontSize As Single, ByRef mat2d(,) As Single)

        ' Any runtime error jumps to the handler, whose Resume Next continues with the statement
        ' after the failing one. A bad attribute or failed import therefore leaves the affected
        ' variables as they were, and scanning goes on.
        On Error GoTo err_Renamed

        Dim xmlE As XmlElement
        Dim sElemName As String
        Dim sID As String
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        Dim sPath As String
        Dim sPoints As String
        Dim nValue As Single
        Dim sFileName As String
        Dim bUnderLine As Boolean
        Dim Width1 As Single
        Dim Height1 As Single
        Dim ShapeWidth As Single
        Dim ShapeHeight As Single
        Dim RX As Single
        Dim Ry As Single
        Dim I As Integer
        Dim strtmp5 As String
        Dim n As Integer
        Dim strDef As String
        Dim beginstylePos As Integer
        Dim endstylePos As Integer
        Dim sCls() As String
        Dim nCnt As Integer
        Dim bxx As Boolean

        Dim locvarA As String

        Dim tmpFillRGB As Integer
        Dim tmpStrokeRGB As Integer
        Dim tmpStrokeWidth As Single
        Dim tmpFontSize As Single

        Dim AFP_Bold As Boolean 'Font Properties
        Dim AFP_Italic As Boolean 'Font Properties
        Dim AFP_Underline As Boolean 'Font Properties
        Dim AFP_StrikeThrough As Boolean 'Font Properties
        Dim SpaceHandling As Boolean
        Dim AFP_FontNumber As Short 'Font Properties
        Dim AFP_ShapeLineStyle As Short
        Dim AFP_CoordTransform As Boolean
        Dim dHexLab As Integer
        Dim hTransCnt As Integer
        ' Handles waiting for the current matrix, stored from index 1 up to hTransCnt with index 0
        ' unused; it is local, so each recursion level keeps and flushes its own list.
        Dim hTrans() As Integer
        Dim nIndx As Integer
        Dim bUserData As Boolean

        Dim dIn() As Integer
        Dim tArrX() As Single
        Dim tArrY() As Single
        Dim nDim As Integer
        Dim nDim2 As Integer
        Dim hBlock As Integer
        Dim dArr() As CyrazoItemType
        Dim fld1() As Object
        Dim fld2() As Object
        ' Copy of mat2d taken just before this element's transform is composed in, so the matrix
        ' can be put back once the element and its children are done.
        Dim MAT_SAVE(3, 3) As Single


        ReDim hTrans(0)
        hTransCnt = 0

        ' A null list ends the call at once, before any flush or text refresh.
        If xmlList Is Nothing Then
            Exit Sub
        End If


        For n = 0 To xmlList.Count - 1

            'XMLELEM gestito come un oggetto per controllare il name  e gli attributes

            If TypeOf xmlList(n) Is System.Xml.XmlElement = False Then

                'gerarchia
                'file
                '             ->attribute
                '             ->element
                '                             ->inner text
                '                             ->atribute
                'end file
            Else

                xmlE = CType(xmlList(n), XmlElement)
                sElemName = xmlE.Name 'ELEMENT

                ' Elements with an empty name are skipped whole, with no style or transform
                ' handling.
                If Len(sElemName) = 0 Then Continue For

                ' Set True for the container elements a, g and svg so their dIn is not queued at
                ' the end of the iteration; shapes inside them are queued by the recursive call
                ' instead.
                bUserData = False

                'CLEAR LOCAL VARIABLES STYLE
                ReDim dIn(1)
                ' Font flags, font number and dHexLab start fresh for every element and are not
                ' inherited, unlike colours and sizes, which come in as parameters.
                AFP_Bold = False : AFP_Italic = False : AFP_Underline = False : AFP_StrikeThrough = False
                AFP_FontNumber = 0 : dHexLab = 0

                ' Remember the inherited values; they are copied back near the end of the
                ' iteration so this element's styling does not leak to its later siblings.
                tmpFillRGB = FillRGB
                tmpStrokeRGB = StrokeRGB
                tmpStrokeWidth = StrokeWidth
                tmpFontSize = FontSize


                '17/07/12
                'se trova class si importano lo stile
                locvarA = xmlE.GetAttribute("class")

                ' When a general style string exists but no defs style has been read, the first
                ' element carrying a class adopts it; m_Def is class-level, so it stays in force
                ' for the rest of the import.
                If m_sGenStyle <> vbNullString And m_Def = vbNullString And locvarA <> vbNullString Then
                    m_Def = m_sGenStyle
                End If

                'quì si prevedono i casi in cui gli stili sono separati da spazio

                If Len(m_Def) Then
                    If Len(locvarA) Then
                        ' GetToken splits the class list on spaces into sCls from index 1; each
                        ' class is looked up and applied in turn, so a later class can overwrite
                        ' what an earlier one set.
                        nCnt = GetToken(locvarA, sCls, " ")
                        For I = 1 To nCnt
                            sCls(I) = Trim(sCls(I))
                            ' The selector is matched case-insensitively as a dot and the class
                            ' name followed by a space or an opening brace. For m_Def
                            ' '.st0{fill:red}' and class st0, the match is at 1, '{' at 5 and '}'
                            ' at 14, giving Mid(m_Def, 6, 8) = 'fill:red'.
                            beginstylePos = InStr(UCase(m_Def), "." & UCase(sCls(I)) & " ")
                            If beginstylePos = 0 Then
                                beginstylePos = InStr(UCase(m_Def), "." & UCase(sCls(I)) & "{")
                            End If
                            If beginstylePos Then
                                beginstylePos = InStr(beginstylePos, UCase(m_Def), "{")
                                If beginstylePos Then
                                    endstylePos = InStr(beginstylePos, UCase(m_Def), "}")
                                    If endstylePos Then
                                        ' An empty rule body such as '{}' gives a length of 0 and
                                        ' is skipped.
                                        If endstylePos - beginstylePos - 1 > 0 Then
                                            ' The body is cut from the original m_Def, not the
                                            ' upper-cased copy, so values such as font names keep
                                            ' their case; the positions line up because both
                                            ' strings have the same length.
                                            strtmp5 = Mid(m_Def, beginstylePos + 1, endstylePos - beginstylePos - 1)
                                            If Len(strtmp5) > 0 Then
                                                GetStyle(strtmp5, FillRGB, dHexLab, StrokeRGB, StrokeWidth, FontSize, AFP_Bold, AFP_Italic, AFP_Underline, AFP_StrikeThrough, AFP_FontNumber, False, False, False, False, False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        'cerca solo tag
                        beginstylePos = InStr(UCase(m_Def), UCase(xmlE.Name) & " ")
                        ' Without a class, the tag name is searched instead, at its first
                        ' occurrence in m_Def followed by a space or a brace. The rule body is
                        ' extracted the same way as for classes.
                        If beginstylePos = 0 Then
                            beginstylePos = InStr(UCase(m_Def), UCase(xmlE.Name) & "{")
                        End If
                        If beginstylePos Then
                            beginstylePos = InStr(beginstylePos, UCase(m_Def), "{")
                            If beginstylePos Then
                                endstylePos = InStr(beginstylePos, UCase(m_Def), "}")
                                If endstylePos Then
                                    If endstylePos - beginstylePos - 1 > 0 Then
                                        strtmp5 = Mid(m_Def, beginstylePos + 1, endstylePos - beginstylePos - 1)
                                        If Len(strtmp5) > 0 Then
                                            GetStyle(strtmp5, FillRGB, dHexLab, StrokeRGB, StrokeWidth, FontSize, AFP_Bold, AFP_Italic, AFP_Underline, AFP_StrikeThrough, AFP_FontNumber, False, False, False, False, False)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If


                'STYLE
                'Legge e imposta le proprieta' correnti
                strDef = xmlE.GetAttribute("style")
                ' The inline style attribute is parsed after the style-sheet rules, so its
                ' declarations win over class or tag rules.
                If Len(strDef) Then GetStyle(strDef, FillRGB, dHexLab, StrokeRGB, StrokeWidth, FontSize, AFP_Bold, AFP_Italic, AFP_Underline, AFP_StrikeThrough, AFP_FontNumber, False, False, False, False, False)



                ' Shapes already queued under the old matrix are transformed first. The old matrix
                ' is then saved, and AnalyzeTransform composes the element's transform into mat2d.
                ' Its result decides whether the queue is flushed and the matrix restored at the
                ' end of the iteration.
                If Len(xmlE.GetAttribute("transform")) Then
                    'salva le propr. della matrice iniziale (assoluta)
                    GS_Lab_Trans(hTransCnt, hTrans, mat2d)
                    MAT_SAVE = CType(mat2d.Clone, Single(,))

                    'se ci sono transformazioni nelle proprieta' del gruppo corrente
                    'ricalcola la matrice (corrente)
                    AFP_CoordTransform = AnalyzeTransform(xmlE.GetAttribute("transform"), mat2d)
                End If

                'Stile explicito
                'fill , stroke, stroke-width

                'FILL
                'Prende il Fill del singolo shape per i Colori dello shape correntemente importato
                strDef = xmlE.GetAttribute("fill")
                ' fill, stroke and stroke-width are read after both style sources, so their
                ' converted values replace whatever the style steps produced.
                If Len(strDef) Then FillRGB = lColorByName(strDef)

                'STROKE
                'Prende lo Stroke del singolo shape per i Colori dello shape correntemente importato
                strDef = xmlE.GetAttribute("stroke")
                If Len(strDef) Then StrokeRGB = lColorByName(strDef)

                'STROKE-WIDTH
                'Prende lo Stroke-Width del singolo shape per lo spessore dello Stroke
                strDef = xmlE.GetAttribute("stroke-width")
                If Len(strDef) Then StrokeWidth = lStrokeWidthByName(strDef)


                'FONT-SIZE
                strDef = xmlE.GetAttribute("font-size")
                ' Values containing 'pt' go through pFontSize after SVGValY; other values are used
                ' as SVGValY returns them. m_FontSize keeps the resulting size at class level.
                If Len(strDef) Then
                    'Prende lo FontSize della singola scritta per le dimensioni in punti del carattere
                    If InStr(strDef, "pt") Then
                        FontSize = pFontSize(SVGValY(strDef))
                    Else
                        FontSize = SVGValY(strDef)
                    End If
                End If
                m_FontSize = FontSize

                'font-weight
                'font-style
                'font-family
                'text-decoration

                'si possono derogare

                If xmlE.GetAttribute("font-weight") <> vbNullString Then
                    ' font-weight and font-style change the flag only when present, by exact
                    ' case-sensitive comparison, so values such as 'Bold' or '700' clear the flag
                    ' rather than set it.
                    If xmlE.GetAttribute("font-weight") = "bold" Then
                        AFP_Bold = True
                    Else
                        AFP_Bold = False
                    End If
                End If

                If xmlE.GetAttribute("font-style") <> vbNullString Then
                    If xmlE.GetAttribute("font-style") = "italic" Then
                        AFP_Italic = True
                    Else
                        AFP_Italic = False
                    End If
                End If

                If xmlE.GetAttribute("font-family") <> vbNullString Then
                    strDef = xmlE.GetAttribute("font-family")
                    AFP_FontNumber = GetFontNumber(strDef)
                End If

                If xmlE.GetAttribute("text-decoration") <> vbNullString Then
                    ' Underline and line-through are each compared with the whole attribute value,
                    ' so each clears the other flag, and a combined value such as 'underline
                    ' line-through' sets neither.
                    If xmlE.GetAttribute("text-decoration") = "underline" Then
                        AFP_Underline = True
                    Else
                        AFP_Underline = False
                    End If
                    If xmlE.GetAttribute("text-decoration") = "line-through" Then
                        AFP_StrikeThrough = True
                    Else
                        AFP_StrikeThrough = False
                    End If
                End If

                '21-07-2014
                'space
                strDef = xmlE.GetAttribute("xml:space")
                ' Only the exact value 'preserve' keeps leading and trailing spaces in text
                ' content; the flag is also passed on to the tspan importer.
                SpaceHandling = (strDef = "preserve")

                ' Without stroke-dasharray the line style is 0 (continuous); it is not inherited
                ' from the parent.
                If xmlE.GetAttribute("stroke-dasharray") <> vbNullString Then
                    strDef = xmlE.GetAttribute("stroke-dasharray")
                    AFP_ShapeLineStyle = GetLineStyle(strDef)
                Else
                    AFP_ShapeLineStyle = 0 'continuous
                End If


                'ID
                'Prende l'Attr ID del singolo shape per il Titolo Primario attribuito alla shape correntemente importato
                'Per avere un riferimento sul componente originale SVG, viene inserito come Titolo Primario di ciascuna shape.
                If xmlE.GetAttribute("id") <> vbNullString Then
                    sID = xmlE.GetAttribute("id")
                Else
                    sID = vbNullString
                End If


                ' A value of 0 in dIn(1) means nothing was created. Each case below stores its new
                ' handle there, except path, which replaces the whole array.
                dIn(1) = 0

                ' Tags are compared trimmed and upper-cased, so matching ignores case. Unknown
                ' elements create nothing but still pass through the key, queue and restore steps
                ' below.
                Select Case Trim(UCase(sElemName))

                    'FIGURE
                    Case "LINE"
                        'Prende le quattro coordinate sia X che Y per lo shape del segmento singolo
                        X1 = SVGValX(xmlE.GetAttribute("x1"))
                        Y1 = SVGValY(xmlE.GetAttribute("y1"))
                        X2 = SVGValX(xmlE.GetAttribute("x2"))
                        Y2 = SVGValY(xmlE.GetAttribute("y2"))
                        ' x values go through SVGValX and y values through SVGValY before the
                        ' segment is imported with the element's stroke and line style.
                        dIn(1) = ImportLineToCyrazo(X1, Y1, X2, Y2, FillRGB, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle)

                    Case "POLYLINE"
                        'Prende i vertici del segmento in formato punto sussequenti per lo shape della polilinea singola
                        sPoints = xmlE.GetAttribute("points")
                        ' GetPoints fills tArrX and tArrY from the points string; when it returns
                        ' False no polyline is created and dIn(1) stays 0.
                        If GetPoints(sPoints, tArrX, tArrY) Then
                            dIn(1) = ImportPolylineToCyrazo(tArrX, tArrY, FillRGB, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle)
                        End If

                    Case "POLYGON"
                        'Prende i vertici del segmento in formato punto sussequenti per lo shape dello Shape singolo.
                        If xmlE.GetAttribute("fill-opacity") <> vbNullString Then
                            ' Opacity becomes a percentage, with fill-opacity taking precedence
                            ' over opacity: '0.5' gives 50, and 100 is used when neither attribute
                            ' is present.
                            nValue = CSng(100 * Val(xmlE.GetAttribute("fill-opacity")))
                        ElseIf xmlE.GetAttribute("opacity") <> vbNullString Then
                            nValue = CSng(100 * Val(xmlE.GetAttribute("opacity")))
                        Else
                            nValue = 100
                        End If

                        sPoints = xmlE.GetAttribute("points")
                        If GetPoints(sPoints, tArrX, tArrY) Then
                            dIn(1) = ImportShapeToCyrazo(tArrX, tArrY, FillRGB, dHexLab, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle, nValue)
                        End If

                    Case "TEXT"

                        ' Records that this level contained text, so the text refresh after the
                        ' loop runs.
                        bUnderLine = True

                        strDef = xmlE.InnerText

                        ' Carriage returns and line feeds are removed from the content before any
                        ' trimming takes place.
                        Replacement(strDef, Chr(13), "")
                        Replacement(strDef, Chr(10), "")

                        'leading and trailing whitespaces are trimmed. leading and trailing tabs, newlines and carriage returns are converted to spaces.
                        If Not SpaceHandling Then strDef = strDef.Trim()

                        'riporta in cyrazo quello letto in xml
                        'Prende la singola scritta con le coordinate x,y, con relative proprieta' standard
                        'Prende le coordinate del primo punto singolo come X1 (angolo in basso a sx del riquadro che contiene il testo), per il testo della label
                        nIndx = -1
                        If xmlE.NodeType = XmlNodeType.Attribute Then
                            Exit Select
                        Else
                            X1 = SVGValX(xmlE.GetAttribute("x"))
                            Y1 = SVGValY(xmlE.GetAttribute("y"))
                            ' The font size serves as the width passed to both text importers.
                            Width1 = FontSize

                            bxx = False
                            ' Only direct element children named tspan, in any case, count; text
                            ' nodes and deeper descendants are not checked.
                            For l As Integer = 0 To xmlE.ChildNodes.Count - 1
                                If xmlE.ChildNodes(l).NodeType = XmlNodeType.Element Then
                                    If UCase(xmlE.ChildNodes(l).Name) = "TSPAN" Then
                                        bxx = True
                                        Exit For

                                    End If
                                End If
                            Next l
                            'Prende la singola scirtta con le coordinate x,y, con relative proprieta' standard
                            If Not bxx Then
                                dIn(1) = ImportTextToCyrazo(strDef, X1, Y1, Width1, Height1, FillRGB, StrokeRGB, StrokeWidth, AFP_Bold, AFP_Italic, AFP_Underline, AFP_StrikeThrough, AFP_FontNumber, nIndx)
                            Else
                                ' For text with tspan children, a zero width becomes 1 and any
                                ' other width is divided by 0.9; font size 9 gives 10.
                                If Width1 = 0 Then
                                    Width1 = 1
                                Else
                                    Width1 = Width1 / 0.9F
                                End If


                                'ELEMENTO CON TSPAN
                                'chiama uno scanner specifico per collect valore text e tspan

                                dIn(1) = ImportDocumentToCyrazo(xmlE, X1, Y1, Width1, Height1, FillRGB, StrokeWidth, AFP_Bold, AFP_Italic, AFP_Underline, AFP_StrikeThrough, AFP_FontNumber, SpaceHandling)

                            End If
                        End If

                    Case "RECT"
                        'Prende la coordinata del primo punto, L'altezza, la larghezza, e i Raggi, XE e YE per lo shape del rettangolo

                        X1 = SVGValX(xmlE.GetAttribute("x"))
                        Y1 = SVGValY(xmlE.GetAttribute("y"))
                        ShapeWidth = SVGValX(xmlE.GetAttribute("width"))
                        ShapeHeight = SVGValY(xmlE.GetAttribute("height"))
                        RX = SVGValX(xmlE.GetAttribute("rx"))
                        Ry = SVGValY(xmlE.GetAttribute("ry"))


                        ' Missing x, y, width, height, rx or ry attributes reach SVGValX and
                        ' SVGValY as empty strings, since GetAttribute returns an empty string for
                        ' an absent attribute.
                        dIn(1) = ImportRectToCyrazo(X1, Y1, ShapeWidth, ShapeHeight, RX, Ry, FillRGB, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle)


                        'cerchio
                    Case "CIRCLE"
                        'Prende la coordinata del primo punto, L'altezza, la larghezza, e i Raggi, per lo shape del Cerchio
                        'Coppia di coordinate del PC e il Raggio
                        X1 = SVGValX(xmlE.GetAttribute("cx"))
                        Y1 = SVGValY(xmlE.GetAttribute("cy"))
                        RX = SVGValX(xmlE.GetAttribute("r"))
                        ' The single radius r goes through SVGValX like an x value and is passed
                        ' on as one radius.
                        dIn(1) = ImportCircleToCyrazo(X1, Y1, RX, FillRGB, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle)


                        'Ellisse
                    Case "ELLIPSE"
                        'Prende la coordinata del primo punto, L'altezza, la larghezza, e i Raggi, per lo shape dell' Ellisse
                        'Coppia di coordinate del PC e Raggi

                        X1 = SVGValX(xmlE.GetAttribute("cx"))
                        Y1 = SVGValY(xmlE.GetAttribute("cy"))
                        RX = SVGValX(xmlE.GetAttribute("rx"))
                        Ry = SVGValY(xmlE.GetAttribute("ry"))
                        dIn(1) = ImportEllipseToCyrazo(X1, Y1, RX, Ry, FillRGB, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle)

                    Case "PATH"
                        'Prende la serie di punti, dello shape correntemente importato, con relative ParentI
                        'n base alla continuita', ad una single Polilinea, l'array   resta uno,
                        'in base alle spezzature, quindi i suoi punti di Vertice, l'array si suddivide
                        sPath = xmlE.GetAttribute("d")
                        ' A path can be split at its breaks into several pieces, so the importer
                        ' returns an array of handles that replaces dIn; all of its entries from
                        ' index 1 are queued below.
                        dIn = ImportPathToCyrazo(sPath, FillRGB, StrokeRGB, StrokeWidth, AFP_ShapeLineStyle)


                        'struttura elemento caricato da un elem Xml
                    Case "A"

                        ' Every attribute whose name starts with 'xlink:' is appended to the
                        ' class-level sProp as 'name=value', filling from index 1. Shapes created
                        ' by the recursive call below then receive these entries, for example in
                        ' ImportImageToCyrazo.
                        For I = 0 To xmlE.Attributes.Count - 1
                            If xmlE.Attributes(I).Name.IndexOf("xlink:") = 0 Then

                                'ASSOCIA FILE A X CYRAZO-TOP - A-OTHER
                                If sProp Is Nothing Then
                                    ReDim sProp(1)
                                Else
                                    ' sProp grows by one each time: with a length of 2, ReDim
                                    ' Preserve to 2 gives a length of 3, and the new entry goes
                                    ' into index 2.
                                    ReDim Preserve sProp(sProp.Length)
                                End If
                                strDef = xmlE.GetAttribute(xmlE.Attributes(I).Name)
                                sProp(sProp.Length - 1) = xmlE.Attributes(I).Name &
                                    "=" & frIn(strDef)

                                bUserData = True
                            End If
                        Next

                        ScanSVGDocument(xmlE.ChildNodes, FillRGB, StrokeRGB, StrokeWidth, FontSize, mat2d)

                        ' Once the children are done, sProp is cut back to a single empty entry so
                        ' later siblings get no link properties.
                        ReDim sProp(0)

                    Case "G"
                        bUserData = True

                        '17.01.05
                        nDim = oHandle(avIndex).Handle
                        ' The document's handle counter is read before and after scanning the
                        ' children; the difference is how many shapes the group produced. The
                        ' block is built from the consecutive handles nDim+1 through nDim2.
                        ScanSVGDocument(xmlE.ChildNodes, FillRGB, StrokeRGB, StrokeWidth, FontSize, mat2d)

                        'crea un blocco
                        nDim2 = oHandle(avIndex).Handle

                        '19.12.04
                        If nDim2 - nDim > 1 Then

                            ' Only a group that produced at least two shapes reaches this point;
                            ' with one shape or none, its shapes are left as they are.
                            Dim nSvgKeys() As String
                            Dim sKeyProp() As String
                            ReDim sKeyProp(1)

                            Dim sKeyArr As String
                            Dim bChk As Boolean
                            Dim hHandleArr() As Integer

                            sKeyArr = oDim(avIndex).sLibDir
                            Dim sBlky As String = GetSVGBlockName()

                            ' hHandleArr is 1-based. With a counter of 10 before and 13 after, it
                            ' holds 11, 12 and 13 in indices 1 to 3.
                            ReDim hHandleArr(nDim2 - nDim)

                            For I = 1 To nDim2 - nDim
                                hHandleArr(I) = nDim + I
                            Next

                            ' nSvgKeys receives each handle's key aligned with hHandleArr. If any
                            ' key is non-empty, every shape's fld1 entry is replaced by a
                            ' two-element array whose index 1 is '@SVGKEY=' plus that shape's key,
                            ' which may be empty.
                            oHandle(avIndex).oKeys.GetKeyArrByHandlesArr(hHandleArr, nSvgKeys)

                            For I = 1 To nDim2 - nDim
                                If nSvgKeys(I) <> vbNullString Then
                                    bChk = True
                                    Exit For
                                End If
                            Next

                            If bChk Then
                                'crea cmq get document fields array e inserisce nelle properties 
                                'delle shape la @SVGKEY 
                                oCyrazo(avIndex).GetProperties(hHandleArr, dArr, fld1, fld2)
                                For I = 1 To nDim2 - nDim
                                    ReDim sKeyProp(1)
                                    sKeyProp(1) = "@SVGKEY=" & nSvgKeys(I)
                                    fld1(I) = sKeyProp
                                Next
                                oCyrazo(avIndex).SetProperties(hHandleArr, dArr, fld1, fld2, True)
                            End If


                            ' The block is named by GetSVGBlockName and created at 0,0. A zero
                            ' handle means no block, and the group's id is then not stored.
                            hBlock = oCyrazo(avIndex).CreateBlock(hHandleArr, sBlky, 0, 0)

                            If hBlock Then
                                'associa le chiavi al nuovo gruppo

                                If sID <> vbNullString Then
                                    oHandle(avIndex).oKeys.SetHandleKey(hBlock, sID)
                                End If
                            End If
                        End If


                        'new 25/11/2009
                    Case "DEFS"
                        ' Reads the first style child of defs into m_Def, removing CR/LF pairs,
                        ' tabs and lone CRs so selectors and braces can be searched on one line.
                        ' Because m_Def is class-level, only elements scanned after this defs are
                        ' styled by it.
                        If xmlE.ChildNodes.Count > 0 Then
                            For nCnt = 0 To xmlE.ChildNodes.Count - 1


                                If UCase(xmlE.ChildNodes.Item(nCnt).Name) = "STYLE" Then

                                    m_Def = xmlE.ChildNodes.Item(nCnt).InnerText

                                    Replacement(m_Def, vbCrLf, vbNullString)
                                    Replacement(m_Def, vbTab, vbNullString)
                                    Replacement(m_Def, vbCr, vbNullString)
                                    Exit For
                                End If
                            Next
                        End If

                    Case "IMAGE"
                        'il file va copiato
                        X1 = SVGValX(xmlE.GetAttribute("x"))
                        Y1 = SVGValY(xmlE.GetAttribute("y"))
                        ShapeWidth = SVGValX(xmlE.GetAttribute("width"))
                        ShapeHeight = SVGValY(xmlE.GetAttribute("height"))

                        ' The image reference comes from xlink:href, falling back to d2p1:href
                        ' when that is empty.
                        sFileName = xmlE.GetAttribute("xlink:href")
                        If sFileName = String.Empty Then
                            sFileName = xmlE.GetAttribute("d2p1:href")
                        End If


                        If InStr(sFileName, "/") Then
                            sFileName = sFileName.Replace("/", "\")
                        End If

                        ' A name with no backslash, or one starting with '.\', is taken relative
                        ' to m_SvgPath, so 'a.png' becomes m_SvgPath & 'a.png'. Any other path is
                        ' kept if the file exists, otherwise m_SvgPath is tried in front;
                        ' 'img/a.png' ends as 'img\a.png' or as m_SvgPath & 'img\a.png'.
                        If InStr(sFileName, "\") = 0 Or InStr(sFileName, ".\") = 1 Then
                            sFileName = m_SvgPath & sFileName

                        ElseIf Not IsFile(sFileName) Then
                            If IsFile(m_SvgPath & sFileName) Then sFileName = m_SvgPath & sFileName
                        End If

                        ' When no candidate path points to an existing file, nothing is imported
                        ' and dIn(1) stays 0.
                        If IsFile(sFileName) Then

                            dIn(1) = ImportImageToCyrazo(sFileName, X1, Y1, ShapeWidth, ShapeHeight, FillRGB, StrokeRGB, StrokeWidth)

                        End If


                    Case "SVG"
                        ' A nested svg element is scanned like a group but is never turned into a
                        ' block.
                        bUserData = True
                        ScanSVGDocument(xmlE.ChildNodes, FillRGB, StrokeRGB, StrokeWidth, FontSize, mat2d)

                End Select ' sElemName

RestoreStyle:
                'dIn(1)  puo' essere una qualunque CyrazoShape differente da img
                If dIn(1) Then
                    ' The id becomes the key of the first created handle only; for a path, further
                    ' pieces in dIn get no key.
                    If sID <> vbNullString Then oHandle(avIndex).oKeys.SetHandleKey(dIn(1), sID)
                End If

                ' Leaf shapes created while ArrayHasTrans reports a transform in mat2d are queued.
                ' With hTransCnt 2 and a path that returned handles in dIn(1..3), hTrans is
                ' resized to 5 and entries 3 to 5 receive the new handles.
                If Not bUserData And UBound(dIn) Then

                    'AGGIORNAMENTO MATRICE GRUPPO
                    If ArrayHasTrans(mat2d) Then

                        ReDim Preserve hTrans(hTransCnt + UBound(dIn))
                        For I = 1 To UBound(dIn)
                            hTrans(hTransCnt + I) = dIn(I)
                        Next
                        hTransCnt = hTransCnt + UBound(dIn)
                    End If
                End If


                'restore XForm
                FillRGB = tmpFillRGB
                ' Colours, width and size return to the inherited values only after any children
                ' of a container have been scanned with this element's own values.
                StrokeRGB = tmpStrokeRGB
                StrokeWidth = tmpStrokeWidth
                FontSize = tmpFontSize

                'ANCHE NEL CASO DI GRUPPO CE NE SONO SEGUITI DA TRIGGER PER CUI AL PUNTO
                'DEL RITORNO FORZERA' LA GENERAZIONE DEL NUOVO XFORM SUI CONTROLLI
                'NON NEI FOGLIE
                If AFP_CoordTransform Then
                    ' When this element applied a transform, everything queued at this level is
                    ' transformed with the element's matrix before mat2d is restored from the
                    ' saved copy; flushing after the restore would give those shapes the parent's
                    ' matrix.
                    GS_Lab_Trans(hTransCnt, hTrans, mat2d)
                    mat2d = VB6.CopyArray(MAT_SAVE)
                End If
            End If
        Next

        'may be dopo aver processato un prt con trans e non triggerati
        GS_Lab_Trans(hTransCnt, hTrans, mat2d)

        ' Shapes still queued after the last sibling have just been transformed with the matrix as
        ' it stands. If this level contained text, the text is regenerated and redrawn, and the
        ' explode string is set back to its earlier value.
        If bUnderLine Then
            Dim s As String = prgGlobals.oModSxd(avIndex).GetExplodeStr

            prgGlobals.oModSxd(avIndex).SetNewText()
            prgGlobals.oModSxd(avIndex).RedrawNewText()

            prgGlobals.oModSxd(avIndex).SetExplodeStr(s)
        End If

        Exit Sub

err_Renamed:
        Resume Next

    End Sub
    'questa serve per poter refreshare il mat2D in sede di trigger per ogni gruppo
    Public Sub GS_Lab_Trans(ByRef hTransCnt As Integer, ByRef hTrans() As Integer, ByRef mat2d(,) As Single)
        ' Applies mat2d to every handle queued in hTrans in one TransformItems call, then empties
        ' the queue through the ByRef counter and array; with hTransCnt 0 it does nothing. The
        ' explode string is read before the call and written back after it.
        Dim sExplStr As String


        If hTransCnt Then

            sExplStr = oModSxd(avIndex).GetExplodeStr
            oCyrazo(avIndex).TransformItems(hTrans, mat2d, False)

            oModSxd(avIndex).SetExplodeStr(sExplStr)
            hTransCnt = 0
            ReDim hTrans(0)

        End If


    End Sub

    ''' <summary>
    ''' Adds an existing image file as a filled-mesh shape covering the given rectangle and returns
    ''' its handle. It returns 0 when the file is missing, the TMP folder cannot be created or
    ''' IncludePictureFile fails. The stored pattern is built from a temporary file that is deleted
    ''' once the shape exists.
    ''' </summary>
    Private Function ImportImageToCyrazo(ByVal sFile As String, ByVal x1 As Single, ByVal y1 As Single, ByVal Width1 As Single, ByVal Height1 As Single, ByVal FillRGB As Integer, ByVal StrokeRGB As Integer, ByVal StrokeWidth As Single) As Integer

        Dim ColorIndex As Short
        Dim nLineWidth As Short
        Dim Obm_Level As Short

        Dim I As Integer
        Dim oGdi As CyrazoFill_t
        Dim hatchId As Integer
        Dim nZOrder As Integer
        Dim sPattern As String
        Dim imgX() As Single
        Dim imgY() As Single
        Dim imgH() As Single
        Dim ShpType As CyrazoShapeType
        Dim nLev As Short
        Dim matPat As Win.XFORM
        Dim tmpPath As String
        Dim tmpsFile As String
        Dim tmpNam As String

        If IsFile(sFile) Then
            hatchId = 8

            ReDim imgX(4), imgY(4), imgH(4)

            ' Corners are stored from index 1: the start point, the point along the width, then
            ' the far corner and back, with the height subtracted when OriginTopLeft is set. For
            ' x1 10, y1 20, width 30, height 5 and OriginTopLeft, the corners are (10,20),
            ' (40,20), (40,15) and (10,15).
            imgX(1) = x1
            imgY(1) = y1
            imgX(2) = x1 + Width1
            imgY(2) = y1
            imgX(3) = x1 + Width1
            If OriginTopLeft Then
                imgY(3) = y1 - Height1
            Else
                imgY(3) = y1 + Height1
            End If
            imgX(4) = x1
            If OriginTopLeft Then
                imgY(4) = y1 - Height1
            Else
                imgY(4) = y1 + Height1
            End If

            For I = 1 To 4
                imgX(I) = avxX(imgX(I))
                imgY(I) = avxY(imgY(I))
            Next I

            ' An identity matrix, so the pattern is set with no scaling, rotation or offset.
            matPat.eDx = 0 : matPat.eDy = 0
            matPat.eM11 = 1 : matPat.eM12 = 0
            matPat.eM21 = 0 : matPat.eM22 = 1

            sPattern = SetShapePatternData(sFile, matPat)

            oGdi.lFlags = 0
            oGdi.iType = 254
            oGdi.zOrder = nZOrder
            oGdi.lHatchIndex = hatchId

            tmpPath = oDim(avIndex).sWorkDir & "TMP\"

            ' The TMP folder under the work directory is created when missing; if that fails, the
            ' function ends and returns 0.
            If isDirectory(tmpPath) Then
            ElseIf Not MakeDirectory(tmpPath) Then
                Exit Function
            End If

            tmpNam = sTrimFileName(sFile)
            AllagiCha(tmpNam, ".", "_")

            tmpsFile = tmpPath & "~" & tmpNam & ".TMP"

            If IncludePictureFile(sFile, tmpsFile, hatchId) Then

                ' Pattern data is taken again from the temporary file, replacing the value
                ' computed from the source file earlier; only this second value is stored in oGdi.
                sPattern = SetShapePatternData(tmpsFile, matPat)
                oGdi.sPattern = sPattern

                ' For the line width, px units cast the stroke width straight to Short. Other
                ' units divide it by m_DefStrokeWidth, which is guarded from zero by 0.001, so 0.5
                ' over 0.25 gives 2. Results outside 1 to 255 fall back to 1.
                nLev = m_iLayer
                ShpType = Shape_TypeFilledMesh
                'set Line Width
                If m_InitUnit = "px" Then
                    nLineWidth = CType(StrokeWidth, Short)
                Else
                    If m_DefStrokeWidth = 0.0F Then m_DefStrokeWidth = 0.001
                    nLineWidth = CType(StrokeWidth / m_DefStrokeWidth, Short)
                End If
                If nLineWidth <= 0 Or nLineWidth > 255 Then nLineWidth = 1
                ' A stroke of -1 is replaced by 0 before the palette lookup.
                If StrokeRGB = -1 Then StrokeRGB = &H0S
                ColorIndex = NearestPaletteIndexColor(StrokeRGB) 'Stroke

                ' ExtractOff is raised only around Add_Shape and lowered right after; the link
                ' entries in sProp are passed with the new shape.
                prgGlobals.oDim(avIndex).ExtractOff = True
                ImportImageToCyrazo = oCyrazo(avIndex).Add_Shape(imgX, imgY, imgH, oGdi, sProp, ColorIndex, nLineWidth, Obm_Level, nLev, ShpType)
                prgGlobals.oDim(avIndex).ExtractOff = False

                prgGlobals.oModSxd(avIndex).MainExplodeStr()

                'delete tmp file
                DeleteFile(tmpsFile)

            End If
        End If


    End Function

    ''' <summary>
    ''' Returns the palette index of an RGB value, with an exact match taking precedence. Otherwise
    ''' the colour is appended while the palette has fewer than 255 entries, so a palette of 3
    ''' without it grows to 4 and 3 is returned. When the palette is full or SetPalette fails,
    ''' oProp's own NearestPaletteIndexColor supplies the index.
    ''' </summary>
    Public Function NearestPaletteIndexColor(ByVal RGBColor As Integer) As Short

        Dim cncFillStyles() As Integer
        Dim hPaletteSize As Integer

        hPaletteSize = prgGlobals.oProp(avIndex).GetPalette(cncFillStyles)
        For I As Integer = 0 To hPaletteSize - 1
            ' The search runs from index 0, so the first of several equal entries is returned.
            If cncFillStyles(I) = RGBColor Then
                NearestPaletteIndexColor = I
                Exit Function
            End If
        Next I

        If hPaletteSize < 255 Then
            ReDim Preserve cncFillStyles(hPaletteSize)
            cncFillStyles(hPaletteSize) = RGBColor
            If prgGlobals.oProp(avIndex).SetPalette(cncFillStyles) Then
                NearestPaletteIndexColor = hPaletteSize
            Else
                NearestPaletteIndexColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(RGBColor)
            End If
        Else
            NearestPaletteIndexColor = prgGlobals.oProp(avIndex).NearestPaletteIndexColor(RGBColor)
        End If

    End Function

End Class

' Manages SVG pattern definitions, reading them from files and building the one-line markup for
' one, and provides helpers for XML entity escaping and numbered block names.
' ScanSVGforDefPatterns first passes the file path through pRemoveDoctype, which may point it at a
' temporary copy. It then loads the document and hands each pattern's markup to
' ReadSVGPatternHatchString to get its id. GetSVGBlockName and CleanSVGBlockFiles share the
' SVGBlockCnt counter: the first issues names in increasing order, and the second rebuilds every
' name up to that count to delete its file.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO

Imports Cyrazo.LibGen

Module modSVG

    ''' <summary>
    ''' Written by GetSVGBlockName and read by CleanSVGBlockFiles, so cleanup covers every name
    ''' issued since the count was last at zero.
    ''' </summary>
    Public SVGBlockCnt As Integer = 0   'global count of xml blocks used by cyrazo

    Public Const c_KeepSVGBlockKeys As Boolean = True
    Public Const c_KeyStartFrace As String = "@SVGKEY="

    '<pattern id="" x="" y="" width="" height="">
    '  --
    '</pattern>
    Function CreateSVGPatternHatchString(ByVal sPatternName As String, ByVal x As Single, ByVal y As Single, ByVal pWidth As Single, ByVal pHeight As Single, ByVal SvgPattern As String) As String
        ' Str puts a leading space before non-negative numbers, which Trim removes, and it always
        ' writes "." as the decimal separator; Val in ReadSVGPatternHatchString reads that same
        ' form back. SvgPattern is inserted as raw markup, not escaped.
        Return "<pattern id='" & Trim(sPatternName) & "' x='" & Trim(Str(x)) & "' y='" & Trim(Str(y)) & "' width='" & Trim(Str(pWidth)) & "' height='" & Trim(Str(pHeight)) & "'>" & SvgPattern & "</pattern>"

    End Function

    Function ReadSVGPatternHatchString(ByVal SVGPattern As String, ByRef sPatternName As String, ByRef x As Single, ByRef y As Single, ByRef pWidth As Single, ByRef pHeight As Single, ByRef sSvgPat As String) As Boolean

' Any exception jumps to the handler at the end, which resumes at the statement after the one that
' failed.
Flash:    On Error GoTo READ_SVGPatternHatchString_Error


        Dim oXmlDoc As New XmlDocument

        ReadSVGPatternHatchString = False
        If SVGPattern Is Nothing Then Exit Function


        ' A single svg root that declares the svg and xlink namespaces lets a bare pattern
        ' fragment parse, including one that uses xlink-prefixed attributes.
        SVGPattern = "<svg xmlns='http://www.w3.org/2000/svg' xmlns:xlink='http://www.w3.org/1999/xlink'>" & SVGPattern & "</svg>"
        oXmlDoc.LoadXml(SVGPattern)
        Dim LstNode1 As XmlNodeList = oXmlDoc.GetElementsByTagName("pattern")

        If LstNode1.Count > 0 Then

            ' Only the first pattern element is read; any further ones in the input are ignored.
            Dim oElement As XmlElement = LstNode1.Item(0)
            sPatternName = oElement.GetAttribute("id")
            x = Val(oElement.GetAttribute("x"))
            y = Val(oElement.GetAttribute("y"))
            pWidth = Val(oElement.GetAttribute("width"))
            pHeight = Val(oElement.GetAttribute("height"))

            ' Only the first child node becomes sSvgPat, so content spread across several sibling
            ' elements is cut to the first one.
            Dim oNode As XmlNode = oElement.ChildNodes.Item(0)
            sSvgPat = oNode.OuterXml.ToString

            Return True

        End If
        Return False

READ_SVGPatternHatchString_Error:
        ' If LoadXml fails, the document stays empty, the pattern count is 0, and the result is
        ' False; the ByRef outputs keep whatever they held before.
        Resume Next
    End Function

    Function ScanSVGforDefPatterns(ByVal sSVGFile As String, ByRef sDefsIds() As String, ByRef sPatterns() As String) As Integer

Flash:   On Error GoTo ScanSVGforDefs_Error


        Dim oXmlDoc As New XmlDocument
        Dim sVal As String
        Dim n As Integer
        Dim p1x As Single, p1y As Single, pWidth As Single, p2x As Single

        ScanSVGforDefPatterns = 0
        If sSVGFile Is Nothing Then Exit Function

        ' Can replace sSVGFile with a temporary copy, so the Load below may read that copy rather
        ' than the caller's file.
        pRemoveDoctype(sSVGFile)

        oXmlDoc.Load(sSVGFile)
        Dim LstNode1 As XmlNodeList = oXmlDoc.GetElementsByTagName("svg")
        If LstNode1.Count > 0 Then

            Dim oElement As XmlElement = LstNode1.Item(0)

            ' Only the first defs under the first svg element is searched, but patterns at any
            ' depth inside it are found.
            LstNode1 = oElement.GetElementsByTagName("defs")

            Dim sVname As String
            If LstNode1.Count > 0 Then

                oElement = LstNode1.Item(0)

                LstNode1 = oElement.GetElementsByTagName("pattern")
                ' The output arrays are filled from index 1, so index 0 is never set; after three
                ' patterns, both have upper bound 3.
                For n = 1 To LstNode1.Count

                    ReDim Preserve sDefsIds(n)
                    ReDim Preserve sPatterns(n)

                    sPatterns(n) = LstNode1.Item(n - 1).OuterXml

                    ' When the markup cannot be read, sDefsIds(n) is left unset while sPatterns(n)
                    ' still holds that pattern's markup.
                    If ReadSVGPatternHatchString(sPatterns(n), sVname, p1x, p1y, pWidth, p2x, sVal) Then
                        sDefsIds(n) = sVname
                    End If

                Next n

                ' The return value equals the highest filled index; it stays 0 when there is no
                ' svg, no defs or no pattern, or when the input path is Nothing.
                ScanSVGforDefPatterns = LstNode1.Count

            End If

        End If

        Exit Function

ScanSVGforDefs_Error:

        Resume Next

    End Function

    ''' <summary>
    ''' When a DOCTYPE is found, writes a copy without it, or with only its internal subset, to a
    ''' new temporary file and points sFile there; otherwise sFile is unchanged.
    ''' </summary>
    Sub pRemoveDoctype(ByRef sFile As String)

        Dim sr As StreamReader = Nothing
        Dim sw As StreamWriter = Nothing
        Dim sText As String
        Dim sNewText As String

        Dim sTempPath As String

        Try
            sr = File.OpenText(sFile)
            sText = sr.ReadToEnd
            'Remove start of file and doctype node
            'remove junk at begining of document
            Dim nIdx As Integer = sText.IndexOf("<!DOCTYPE")
            If nIdx = -1 Then Exit Sub
            ' The DOCTYPE is taken to end at its first ">".
            Dim n2 As Integer = sText.IndexOf(">", nIdx)
            Dim n1 As Integer = sText.IndexOf("[", nIdx)
            sNewText = sText.Substring(0, nIdx)
            ' A "[" only counts as an internal subset when it comes before that ">". For
            ' `<!DOCTYPE svg PUBLIC "a" "b" [ ... ]>`, the output starts with `<!DOCTYPE svg [ ...
            ' ]>` and keeps the rest of the text.
            If n1 <> -1 And n1 < n2 Then
                ' An internal subset in [ ] is kept, so that the entities it declares stay
                ' defined; only the external DTD is cut.
                sNewText = sNewText & "<!DOCTYPE svg " & sText.Substring(n1)
            Else
                sNewText = sNewText & sText.Substring(n2 + 1)
            End If

            sTempPath = Path.GetTempFileName

            ' The copy is written in the encoding the reader detected, so it matches the XML
            ' declaration that is kept before the DOCTYPE.
            sw = New StreamWriter(File.OpenWrite(sTempPath), sr.CurrentEncoding)
            sw.Write(sNewText)
            sFile = sTempPath
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The "&amp;amp;" replacement comes last; otherwise "&amp;amp;lt;" would become "&amp;lt;" and
    ''' then "&lt;", decoding twice.
    ''' </summary>
    Function StringFromXML(ByVal sString As String) As String

        '&gt;	>	greater than
        LibGen.Replacement(sString, "&gt;", ">")
        '&lt;	<	less than
        LibGen.Replacement(sString, "&lt;", "<")
        '&apos;
        LibGen.Replacement(sString, "&apos;", "'")
        ' &euro;, which renders as €, and its numeric reference &#8364;
        LibGen.Replacement(sString, "&euro;", "€")
        ' The numeric form is the one XmlString writes, so text encoded there decodes back here.
        LibGen.Replacement(sString, "&#8364;", "€")
        '&quot;	"	double quote
        LibGen.Replacement(sString, "&quot;", LibMath.Chr(34))
        '&amp;
        LibGen.Replacement(sString, "&amp;", "&")
        StringFromXML = sString
    End Function

    ''' <summary>
    ''' "&amp;" is escaped first so that the ampersands in entities added by later steps are not
    ''' escaped again; "a&lt;b" gives "a&amp;lt;b", not "a&amp;amp;lt;b".
    ''' </summary>
    Function XmlString(ByVal sString As String) As String

        '&	&amp;
        LibGen.Replacement(sString, "&", "&amp;")
        '>	&gt;	greater than
        LibGen.Replacement(sString, ">", "&gt;")
        '<	&lt;	less than
        LibGen.Replacement(sString, "<", "&lt;")
        ''	&apos;
        LibGen.Replacement(sString, "'", "&apos;")
        ' €	&#8364;	, which renders as euro (XML predefines no &euro;)
        LibGen.Replacement(sString, "€", "&#8364;")
        '"	&quot;	double quote
        LibGen.Replacement(sString, LibMath.Chr(34), "&quot;")
        XmlString = sString
    End Function

    Function GetSVGBlockName() As String

        Dim i As Integer
        Dim sVal As String

        Const nMaxSize As Integer = 7

        ' The counter is raised before formatting, so the first name issued is "@0000001".
        SVGBlockCnt = SVGBlockCnt + 1

        sVal = Trim(Str(SVGBlockCnt))
        ' Pads with zeros to seven digits: a count of 42 gives "@0000042".
        If Len(sVal) <= nMaxSize Then
            For i = 1 To nMaxSize - Len(sVal)
                sVal = "0" & sVal
            Next i
        Else
            ' Counts longer than seven digits keep only their leading seven: 12345678 gives
            ' "@1234567".
            sVal = Mid(sVal, 1, nMaxSize)
        End If

        sVal = "@" & sVal

        GetSVGBlockName = sVal

    End Function

    ''' <summary>
    ''' Rebuilds the names of GetSVGBlockName with the same padding, then deletes sDirBlock &amp;
    ''' name &amp; ".BLK". sDirBlock must therefore end with a path separator. SVGBlockCnt is not
    ''' reset here.
    ''' </summary>
    Sub CleanSVGBlockFiles(ByVal sDirBlock As String)

        Dim n As Integer, m As Integer
        Dim sVal As String

        Const nMaxSize As Integer = 7
        For n = 1 To SVGBlockCnt

            sVal = Trim(Str(n))
            If Len(sVal) <= nMaxSize Then
                For m = 1 To nMaxSize - Len(sVal)
                    sVal = "0" & sVal
                Next m
            Else
                sVal = Mid(sVal, 1, nMaxSize)
            End If

            sVal = "@" & sVal

            DeleteFile(sDirBlock & sVal & ".BLK")

        Next n

    End Sub

    Function pBeginSVGLinks(ByRef sSVGLinks() As String, ByRef mIndex As Integer) As Boolean


        ' BeginLink is called only when the links array is not empty; otherwise the function keeps
        ' its default result of False.
        If aLen(sSVGLinks, -1) > 0 Then
            oCyrazo(mIndex).oSVG.BeginLink(sSVGLinks)
            pBeginSVGLinks = True
        End If

    End Function

    Sub pEndSVGLinks(ByRef mIndex As Integer)

        ' Closes the link on the same oCyrazo(mIndex).oSVG that pBeginSVGLinks opened it on.
        oCyrazo(mIndex).oSVG.EndLink()
    End Sub

    ''' <summary>
    ''' Case-insensitive test for text that begins with xlink:href=; the same text found later in
    ''' the string does not count.
    ''' </summary>
    Public Function HasLink(ByVal slink As String) As Boolean
        'xlink:href="http://www.microsoft.com/"

        If InStr(LCase(slink), "xlink:href=") = 1 Then

            HasLink = True

        Else

            HasLink = False

        End If
    End Function

End Module

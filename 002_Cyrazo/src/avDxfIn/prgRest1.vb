' Parses comma-separated line style strings of the form name,value,value and supplies a default
' color table. TokenTextLines is the general splitter, returning a field count and a 1-based
' array. AnalyzeLineStyle builds on it and stores the fields in the shared prgGlobals.sProperties
' array, while GetLineStyleName splits only at the first comma and isValidLineStyle only checks
' that a comma is present.
Imports VB = Microsoft.VisualBasic
Namespace avDxfIn
Module prgRest1
    ''' <summary>
    ''' InStr gives the 1-based position or 0, and any nonzero position converts to True; without a
    ''' comma the default False is returned.
    ''' </summary>
    Public Function isValidLineStyle(ByRef sLineStyle As String) As Boolean
        If InStr(sLineStyle, ",") Then
            isValidLineStyle = True
        End If
    End Function

    ''' <summary>
    ''' Fails when the comma is missing or comes first, clearing both outputs. Example:
    ''' "DASH,0.5,-0.25" has its comma at 5, giving name "DASH" and rest "0.5,-0.25"; "DASH," gives
    ''' an empty rest.
    ''' </summary>
    Public Function GetLineStyleName(ByRef sLineStyleStr As String, ByRef sName As String, ByRef sRestData As String) As Boolean
        Dim curScompos As Short = InStr(sLineStyleStr, ",")
        If curScompos > 1 Then
            GetLineStyleName = True

            sName = Mid(sLineStyleStr, 1, curScompos - 1)
            If Len(sLineStyleStr) - curScompos > 0 Then
                sRestData = Mid(sLineStyleStr, curScompos + 1, Len(sLineStyleStr) - curScompos)
            Else
                sRestData = vbNullString
            End If
        Else
            sName = vbNullString
            sRestData = vbNullString
        End If
    End Function
    ''' <summary>
    ''' Returns the number of values after the name, or 0 when the string is empty or has no field
    ''' after the name, in which case sName and StyleData are left unchanged. Example: "dash,
    ''' 0.5,-0.25" splits into 3 fields, so the name becomes DASH, the result is 2 and StyleData(1)
    ''' and (2) hold 0.5 and -0.25, with index 0 left at 0; Val turns non-numeric fields into 0.
    ''' </summary>
    Public Function AnalyzeLineStyle(ByRef sLineStyleStr As String, ByRef sName As String, ByRef StyleData() As Single) As Integer
        On Error Resume Next
        Dim i, rright As Integer
        If sLineStyleStr = vbNullString Then Return AnalyzeLineStyle
        rright = TokenTextLines(sLineStyleStr, ",", sProperties)
        If rright > 1 Then
            sName = UCase(Trim(sProperties(1)))
            rright = rright - 1
            AnalyzeLineStyle = rright
            ReDim StyleData(0 To rright)
            For i = 1 To rright
                StyleData(i) = Val(sProperties(i + 1))
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns the field count and fills a 1-based array whose slot 0 is unused. Trailing spaces
    ''' are trimmed and a closing delimiter is added if missing, so every field ends at a delimiter
    ''' and empty fields between adjacent delimiters become empty strings. Example: "a,,b" becomes
    ''' "a,,b," and yields 3 fields: a, empty, b. An empty input or a lone delimiter gives count 1
    ''' with field 1 unset.
    ''' </summary>
    Public Function TokenTextLines(ByRef sKeimeno As String, ByRef pDel As String, ByRef vText() As String) As Integer

        Dim lResul As Integer
        Dim sKeim As String
        Dim SzTemp As Integer

        sKeim = RTrim(sKeimeno)
        If sKeim = vbNullString Or sKeim = pDel Then
            lResul = 1
            ReDim vText(0 To 1)

        ElseIf Len(sKeim) < Len(pDel) Then
            lResul = 1
            ReDim vText(0 To 1)
            vText(1) = sKeim
        Else
            If Microsoft.VisualBasic.Right(sKeim, Len(pDel)) <> pDel Then sKeim = sKeim & pDel

            Dim ix As Integer

            SzTemp = 1
            ix = 1
            lResul = 0
            ' This first pass only counts delimiters to size the array; the second pass repeats
            ' the same scan to fill it.
            While SzTemp <> 0
                SzTemp = InStr(ix, sKeim, pDel)
                If SzTemp <> 0 Then
                    lResul = lResul + 1
                    ix = SzTemp + Len(pDel)
                End If
            End While

            If lResul = 0 Then
                lResul = 1
                ReDim vText(0 To 1)
            Else
                ReDim vText(0 To lResul)
                SzTemp = 1
                ix = 1
                lResul = 0
                While SzTemp <> 0
                    SzTemp = InStr(ix, sKeim, pDel)
                    If SzTemp <> 0 Then
                        lResul = lResul + 1
                        If SzTemp - ix > 0 Then
                            vText(lResul) = Mid(sKeim, ix, SzTemp - ix)
                        Else
                            vText(lResul) = vbNullString
                        End If
                        ix = SzTemp + Len(pDel)
                    End If
                End While

            End If
        End If
        TokenTextLines = lResul
    End Function
    ''' <summary>
    ''' Fills indices 0 to c_MinCyrazoColors (16 entries) with fixed RGB values and returns the
    ''' highest index, 15, rather than the count.
    ''' </summary>
    Public Function GetDefaultColors(ByRef RGBColors() As Integer) As Integer

        Dim ii As Integer
        ii = c_MinCyrazoColors
        ReDim RGBColors(0 To ii)
        RGBColors(0) = RGB(255, 255, 255)
        RGBColors(1) = RGB(255, 0, 0)
        RGBColors(2) = RGB(255, 255, 0)
        RGBColors(3) = RGB(0, 255, 0)
        RGBColors(4) = RGB(0, 255, 255)
        RGBColors(5) = RGB(0, 0, 255)
        RGBColors(6) = RGB(255, 0, 255)
        RGBColors(7) = RGB(0, 0, 0)
        RGBColors(8) = RGB(128, 128, 128)
        RGBColors(9) = RGB(192, 192, 192)
        RGBColors(10) = RGB(76, 0, 0)
        RGBColors(11) = RGB(76, 19, 0)
        RGBColors(12) = RGB(76, 38, 0)
        RGBColors(13) = RGB(76, 57, 0)
        RGBColors(14) = RGB(76, 76, 0)
        RGBColors(15) = RGB(57, 76, 0)
        GetDefaultColors = ii
    End Function
End Module
End Namespace

' Converts SVG length strings and transform attribute text into numbers and matrices for the rest
' of cSVG, and prepares picture files for inclusion. SVGValX and SVGValY turn a length with an
' optional unit suffix into a value scaled by m_Dx/m_WidthCM or m_Dy/m_HeightCM, using the
' class-level IsNumeric to decide whether a unit is present. AnalyzeTransform reads each transform
' function in turn, converts translation and centre arguments through SVGValX/SVGValY and then
' AVXx/AVXy, builds a 4x4 matrix with the oMath(avIndex) helpers and combines it with the caller's
' mat2d. IncludePictureFile copies AVI and WMF files unchanged and writes other images to a
' temporary file through SavePictureToWMF2.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Timers

Partial Friend Class cSVG

    ''' <summary>
    ''' Produces sTmpBmpFile from sBmpFile and returns whether that succeeded; nMapMode is passed
    ''' through unchanged to SavePictureToWMF2.
    ''' </summary>
    Private Function IncludePictureFile(ByRef sBmpFile As String, ByRef sTmpBmpFile As String, ByRef nMapMode As Integer) As Boolean
        On Error GoTo EH

        Dim BmpCopy As FrmImageX
        Dim bmpMain As Graphics

        BmpCopy = New FrmImageX

        ' AVI and WMF sources need no conversion; any existing temporary file is deleted first so
        ' that the IsFile check reflects this copy and not a leftover from an earlier run.
        If IsAVIFile(sBmpFile) Then
            DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = IsFile(sTmpBmpFile)

        ElseIf IsWMFFile(sBmpFile) Then
            DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = IsFile(sTmpBmpFile)

        Else

            ' Errors are ignored while loading so that a failure of Picture1.Load or
            ' Graphics.FromImage can be detected through Err.Number and retried with
            ' LoadImageFromFile, instead of jumping straight to cleanup.
            On Error Resume Next

            BmpCopy.Picture1.Load(sBmpFile)
            bmpMain = Graphics.FromImage(BmpCopy.Picture1.Image)
            If Err.Number <> 0 Then

                LoadImageFromFile(sBmpFile, BmpCopy.Picture1.Image)

                bmpMain = Graphics.FromImage(BmpCopy.Picture1.Image)

                Err.Clear()
                On Error GoTo EH

            End If

            ' The device context taken here is held across the save and released with ReleaseHdc
            ' before Dispose, since Graphics requires each GetHdc to be paired with ReleaseHdc.
            bmpMain.GetHdc()


            ' Source and destination rectangles both cover the whole image from 0,0, so the
            ' picture is written at its own pixel size with the SRCCOPY raster operation; avIndex
            ' is the same index used for oMath elsewhere in the class.
            IncludePictureFile = SavePictureToWMF2(sBmpFile, sTmpBmpFile, BmpCopy.Picture1.Image, 0, 0, BmpCopy.Picture1.Image.Width, BmpCopy.Picture1.Image.Height, 0, 0, BmpCopy.Picture1.Image.Width, BmpCopy.Picture1.Image.Height, avIndex, nMapMode, SRCCOPY)

            bmpMain.ReleaseHdc()
            bmpMain.Dispose()

        End If

' Both the normal path and the error path arrive here, so the loaded image and the FrmImageX form
' are disposed either way; the return value stays False if an error interrupted before it was
' assigned.
EH:
        If Not BmpCopy Is Nothing Then
            If Not BmpCopy.Picture1.Image Is Nothing Then BmpCopy.Picture1.Image.Dispose()
            BmpCopy.Dispose()
        End If

        Exit Function
    End Function

    ''' <summary>
    ''' A character-set test rather than a full number parser: it returns True only when the trimmed
    ''' text is non-empty and every character is a digit or one of . + - E D, so "1.5E3" and "-2"
    ''' pass while "12px", "50%" and "" fail. Inside cSVG this private member hides the VB IsNumeric
    ''' for unqualified calls.
    ''' </summary>
    Private Function IsNumeric(ByRef s1 As String) As Boolean
        Dim iLen As Short
        Dim i2 As Short
        Dim s As String
        Dim sChar As String

        s = VB.Trim(s1)
        If VB.Len(s) <> 0 Then

            iLen = VB.Len(s)
            For i2 = 1 To iLen
                sChar = VB.Mid(s, i2, 1)
                If InStr("0123456789.+-ED", sChar) = 0 Then Exit Function
            Next i2
            IsNumeric = True

        End If

    End Function

    ''' <summary>
    ''' Converts an SVG horizontal length to drawing units: absolute units are converted to
    ''' centimetres and multiplied by Scale, px uses its own factor with Scale forced to 1, em uses
    ''' m_FontSize and a percentage uses m_Dx.
    ''' </summary>
    Public Function SVGValX(ByVal sStr As String) As Double
        Dim sUnit As String
        Dim Scale As Double

        sStr = VB.Trim(sStr)

        If VB.Len(sStr) > 0 Then

            ' A purely numeric value, or a single character, carries no unit, so m_DefUnit
            ' decides; otherwise the last two characters are taken as the unit, e.g. "12mm" gives
            ' "mm" and "50%" gives "0%", which falls to Case Else.
            If IsNumeric(sStr) Or VB.Len(sStr) = 1 Then
                sUnit = m_DefUnit
            Else
                sUnit = VB.Right(sStr, 2)
            End If

            ' Scale is m_Dx divided by m_WidthCM divided by 10; for example m_Dx = 1000 and
            ' m_WidthCM = 20 give 5. It stays 1 when either field is zero or the unit is "px".
            If m_Dx * m_WidthCM <> 0 And sUnit <> "px" Then
                Scale = m_Dx / m_WidthCM / 10
            Else
                Scale = 1
            End If

            Select Case VB.LCase(sUnit)
                Case "em"
                    ' If m_FontSize is zero this case ends without assigning, so the function
                    ' returns 0.
                    If m_FontSize <> 0 Then
                        SVGValX = m_FontSize * Val(sStr)
                        Exit Function
                    End If
                ' Each case converts to centimetres before applying Scale: pt uses 2.54/72 and pc
                ' twelve times that, so "12mm" with Scale 5 gives 12 / 10 * 5 = 6 and "1in" with
                ' Scale 1 gives 2.54.
                Case "px" : SVGValX = Val(sStr) * 0.028 * Scale : Exit Function
                Case "pt" : SVGValX = Val(sStr) * 0.035277777777777776 * Scale : Exit Function
                Case "pc" : SVGValX = Val(sStr) * 0.42333333333333334 * Scale : Exit Function
                Case "cm" : SVGValX = Val(sStr) * Scale : Exit Function
                Case "mm" : SVGValX = Val(sStr) / 10 * Scale : Exit Function
                Case "in" : SVGValX = Val(sStr) * 2.54 * Scale : Exit Function

                Case Else
                    ' Percentages are relative to m_Dx and ignore Scale: "50%" with m_Dx = 800
                    ' gives 400. Any other suffix is read by Val from its leading number without
                    ' conversion, so "12q" gives 12.
                    If VB.Right(sStr, 1) = "%" Then
                        SVGValX = Val(sStr) * m_Dx / 100
                    Else
                        SVGValX = Val(sStr)
                    End If

            End Select

        End If

    End Function

    ''' <summary>
    ''' Same rules as SVGValX, using m_Dy and m_HeightCM.
    ''' </summary>
    Public Function SVGValY(ByVal sStr As String) As Double
        Dim sUnit As String
        Dim Scale As Double

        sStr = VB.Trim(sStr)

        If VB.Len(sStr) > 0 Then

            If IsNumeric(sStr) Or VB.Len(sStr) = 1 Then
                sUnit = m_DefUnit
            Else
                sUnit = VB.Right(sStr, 2)
            End If

            ' Uses the vertical field size, so when the horizontal and vertical ratios differ the
            ' same string yields different X and Y results.
            If m_Dy * m_HeightCM <> 0 And sUnit <> "px" Then
                Scale = m_Dy / m_HeightCM / 10
            Else
                Scale = 1
            End If

            Select Case VB.LCase(sUnit)
                Case "em"
                    If m_FontSize <> 0 Then
                        SVGValY = m_FontSize * Val(sStr)
                        Exit Function
                    End If
                Case "px" : SVGValY = Val(sStr) * 0.028 * Scale : Exit Function
                Case "pt" : SVGValY = Val(sStr) * 0.035277777777777776 * Scale : Exit Function
                Case "pc" : SVGValY = Val(sStr) * 0.42333333333333334 * Scale : Exit Function
                Case "cm" : SVGValY = Val(sStr) * Scale : Exit Function
                Case "mm" : SVGValY = Val(sStr) / 10 * Scale : Exit Function
                Case "in" : SVGValY = Val(sStr) * 2.54 * Scale : Exit Function

                Case Else
                    ' Example: "25%" with m_Dy = 600 gives 150.
                    If VB.Right(sStr, 1) = "%" Then
                        SVGValY = Val(sStr) * m_Dy / 100
                    Else
                        SVGValY = Val(sStr)
                    End If

            End Select

        End If

    End Function

    ''' <summary>
    ''' Parses an SVG transform list and folds each recognised function into mat2d, returning True
    ''' if at least one function was applied; text matching no keyword is skipped, and translate or
    ''' matrix calls with an unsupported argument count are removed without effect.
    ''' </summary>
    Public Function AnalyzeTransform(ByVal sTransform As String, ByRef mat2d(,) As Single) As Boolean

        Dim Pos As Integer
        Dim Pos1 As Integer
        Dim Pos2 As Integer
        Dim sPar As String
        Dim cc(-1) As String
        Dim cRetVal As Integer

        Dim Degree As Single
        Dim TanSkewX As Single
        Dim TanSkewY As Single
        Dim ScaleX As Single
        Dim ScaleY As Single
        Dim mat2dTemp4x4(3, 3) As Single
        Dim dx, dy As Single
        Dim ax, ay As Single
        Dim DefaultSeparator As String

        On Error GoTo EH

        ' Locals start at zero, so ScaleX and ScaleY begin at 1 here.
        If ScaleX = 0 Then ScaleX = 1
        If ScaleY = 0 Then ScaleY = 1
        ' Commas and doubled spaces in each argument list are normalised to single spaces before
        ' GetToken splits on this separator; tokens are then read from cc(1) upward.
        DefaultSeparator = " "

' Each handled function is cut out of sTransform, from its keyword through its closing
' parenthesis, and the scan restarts here at i = 1, so functions are applied left to right until
' the last one ends the string or no keyword remains. Example: "translate(5) scale(2)" becomes "
' scale(2)" after the first pass.
nextTransform:

        For i As Integer = 1 To VB.Len(sTransform)

            ' A keyword counts only when it starts exactly at i; matching is case-insensitive
            ' because both sides are upper-cased, while "(" and ")" are searched in the original
            ' text.
            Pos = InStr(i, VB.UCase(sTransform), VB.UCase("translate"))
            If Pos <> 0 Then
                If Pos = i Then
                    Pos1 = InStr(Pos + 1, sTransform, "(")
                    If Pos1 <> 0 Then
                        Pos2 = InStr(Pos1 + 1, sTransform, ")")
                        If Pos2 <> 0 Then
                            sPar = Trim(VB.Mid(sTransform, Pos1 + 1, Pos2 - Pos1 - 1))
                            Replacement(sPar, ", ", ",")
                            Replacement(sPar, " ,", ",")
                            Replacement(sPar, "  ", " ")
                            Replacement(sPar, ",", DefaultSeparator)
                            cRetVal = GetToken(sPar, cc, DefaultSeparator)
                            ' translate() with one value is read as ty = 0.
                            If cRetVal = 1 Or cRetVal = 2 Then
                                dx = SVGValX(cc(1))
                                ax = AVXx(dx)
                                ' Values pass through SVGValX/SVGValY for units and then AVXx/AVXy
                                ' into drawing coordinates, so translate(10 20) moves by
                                ' AVXx(SVGValX("10")) and AVXy(SVGValY("20")).
                                dy = 0 : If cRetVal = 2 Then dy = SVGValY(cc(2))
                                ay = AVXy(dy)
                                oMath(avIndex).MATidn(mat2dTemp4x4)
                                'Translate identity matrix
                                oMath(avIndex).Move2dMat(ax, ay, 3, mat2dTemp4x4)
                                ' The translation matrix is the first operand of MATmul here,
                                ' whereas rotate and scale put mat2d first.
                                oMath(avIndex).MATmul(mat2dTemp4x4, mat2d, 3)
                                oMath(avIndex).MATputRes(mat2d, 1)
                                AnalyzeTransform = True
                            End If
                            If Pos2 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos2)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        Else
                            ' A keyword with "(" but no ")" is removed only up to the "(", leaving
                            ' its arguments in the text to be scanned as ordinary characters.
                            If Pos1 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos1)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            Pos = InStr(i, VB.UCase(sTransform), VB.UCase("rotate"))
            If Pos <> 0 Then
                If Pos = i Then
                    Pos1 = InStr(Pos + 1, sTransform, "(")
                    If Pos1 <> 0 Then
                        Pos2 = InStr(Pos1 + 1, sTransform, ")")
                        If Pos2 <> 0 Then
                            sPar = Trim(VB.Mid(sTransform, Pos1 + 1, Pos2 - Pos1 - 1))
                            Replacement(sPar, ", ", ",")
                            Replacement(sPar, " ,", ",")
                            Replacement(sPar, "  ", " ")
                            Replacement(sPar, ",", DefaultSeparator)
                            cRetVal = GetToken(sPar, cc, DefaultSeparator)
                            ' The pivot is the centre of "rotate(a cx cy)", or else the origin, put
                            ' through the current mat2d.
                            Degree = CSng(Val(cc(1)))
                            Dim zx, zy As Single
                            zx = 0
                            zy = 0
                            ' Only a three-value rotate supplies a centre; rotate(a) and rotate(a
                            ' cx) pivot on the transformed origin.
                            If cRetVal = 3 Then zx = AVXx(SVGValX(cc(2))) : zy = AVXy(SVGValY(cc(3)))
                            oMath(avIndex).Transform2xy(zx, zy, mat2d)
                            oMath(avIndex).MATidn(mat2dTemp4x4)
                            ' The angle is negated before Rot2dMat is called.
                            oMath(avIndex).Rot2dMat(-Degree, zx, zy, 3, mat2dTemp4x4)
                            oMath(avIndex).MATmul(mat2d, mat2dTemp4x4, 3)
                            oMath(avIndex).MATputRes(mat2d, 1)
                            AnalyzeTransform = True
                            If Pos2 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos2)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        Else
                            If Pos1 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos1)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            Pos = InStr(i, VB.UCase(sTransform), VB.UCase("scale"))
            If Pos <> 0 Then
                If Pos = i Then
                    Pos1 = InStr(Pos + 1, sTransform, "(")
                    If Pos1 <> 0 Then
                        Pos2 = InStr(Pos1 + 1, sTransform, ")")
                        If Pos2 <> 0 Then
                            sPar = Trim(VB.Mid(sTransform, Pos1 + 1, Pos2 - Pos1 - 1))
                            Replacement(sPar, ", ", ",")
                            Replacement(sPar, " ,", ",")
                            Replacement(sPar, "  ", " ")
                            Replacement(sPar, ",", DefaultSeparator)
                            cRetVal = GetToken(sPar, cc, DefaultSeparator)

                            ' One value scales both axes equally; with any other count ScaleX and
                            ' ScaleY keep their earlier values.
                            If cRetVal = 2 Then
                                ScaleX = CSng(Val(cc(1)))
                                ScaleY = CSng(Val(cc(2)))
                            ElseIf cRetVal = 1 Then
                                ScaleX = CSng(Val(cc(1)))
                                ScaleY = ScaleX
                            End If

                            ' Zero factors become 1, so scale(0 3) gives ScaleX = 1 and ScaleY =
                            ' 3, and a call that leaves both at 1 changes nothing and does not set
                            ' the return value.
                            If ScaleX = 0 Then ScaleX = 1
                            If ScaleY = 0 Then ScaleY = 1

                            If ScaleX <> 1 Or ScaleY <> 1 Then
                                Dim zx, zy As Single
                                zx = 0
                                zy = 0
                                ' The scale pivot is the origin taken through the current mat2d,
                                ' the same way the rotate case finds its default pivot.
                                oMath(avIndex).Transform2xy(zx, zy, mat2d)

                                oMath(avIndex).MATidn(mat2dTemp4x4)
                                oMath(avIndex).Scale2dMat(ScaleX, ScaleY, zx, zy, 3, mat2dTemp4x4)
                                oMath(avIndex).MATmul(mat2d, mat2dTemp4x4, 3)
                                oMath(avIndex).MATputRes(mat2d, 1)
                                AnalyzeTransform = True
                            End If

                            If Pos2 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos2)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        Else
                            If Pos1 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos1)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            Pos = InStr(i, VB.UCase(sTransform), VB.UCase("skewX"))
            If Pos <> 0 Then
                If Pos = i Then
                    Pos1 = InStr(Pos + 1, sTransform, "(")
                    If Pos1 <> 0 Then
                        Pos2 = InStr(Pos1 + 1, sTransform, ")")
                        If Pos2 <> 0 Then
                            sPar = Trim(VB.Mid(sTransform, Pos1 + 1, Pos2 - Pos1 - 1))
                            ' skewX takes the whole parameter text as one number without
                            ' tokenising; its negation is given to FnTan and the result stored at
                            ' (2,1) before multiplying with mat2d.
                            TanSkewX = CSng(-Val(sPar))
                            oMath(avIndex).MATidn(mat2dTemp4x4)
                            mat2dTemp4x4(2, 1) = oMath(avIndex).FnTan(TanSkewX)
                            oMath(avIndex).MATmul(mat2dTemp4x4, mat2d, 3)
                            oMath(avIndex).MATputRes(mat2d, 1)
                            AnalyzeTransform = True
                            If Pos2 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos2)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        Else
                            If Pos1 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos1)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            ' Unlike the other keywords this search starts at the beginning of sTransform rather
            ' than at i, so it finds the first skewY in the string and acts only when that one
            ' starts at i.
            Pos = InStr(VB.UCase(sTransform), VB.UCase("skewY"))
            If Pos <> 0 Then
                If Pos = i Then
                    Pos1 = InStr(Pos + 1, sTransform, "(")
                    If Pos1 <> 0 Then
                        Pos2 = InStr(Pos1 + 1, sTransform, ")")
                        If Pos2 <> 0 Then
                            sPar = Trim(VB.Mid(sTransform, Pos1 + 1, Pos2 - Pos1 - 1))
                            ' skewY mirrors skewX, with the tangent stored at (1,2).
                            TanSkewY = CSng(-Val(sPar))
                            oMath(avIndex).MATidn(mat2dTemp4x4)
                            mat2dTemp4x4(1, 2) = oMath(avIndex).FnTan(TanSkewY)
                            oMath(avIndex).MATmul(mat2dTemp4x4, mat2d, 3)
                            oMath(avIndex).MATputRes(mat2d, 1)
                            AnalyzeTransform = True
                            If Pos2 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos2)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        Else
                            If Pos1 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos1)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            Pos = InStr(i, VB.UCase(sTransform), VB.UCase("matrix"))
            If Pos <> 0 Then
                If Pos = i Then
                    Pos1 = InStr(Pos + 1, sTransform, "(")
                    If Pos1 <> 0 Then
                        Pos2 = InStr(Pos1 + 1, sTransform, ")")
                        If Pos2 <> 0 Then
                            sPar = Trim(VB.Mid(sTransform, Pos1 + 1, Pos2 - Pos1 - 1))
                            Replacement(sPar, ", ", ",")
                            Replacement(sPar, " ,", ",")
                            Replacement(sPar, "  ", " ")
                            Replacement(sPar, ",", DefaultSeparator)
                            cRetVal = GetToken(sPar, cc, DefaultSeparator)
                            ' Exactly six values are required: a, b, c, d are stored unconverted
                            ' at (1,1), (2,1), (1,2), (2,2), while e and f go to row 3 through
                            ' AVXx/AVXy but without SVGValX/SVGValY, so unit suffixes are not
                            ' interpreted.
                            If cRetVal = 6 Then
                                oMath(avIndex).MATidn(mat2dTemp4x4)
                                mat2dTemp4x4(1, 1) = Val(cc(1))
                                mat2dTemp4x4(2, 1) = Val(cc(2))
                                mat2dTemp4x4(1, 2) = Val(cc(3))
                                mat2dTemp4x4(2, 2) = Val(cc(4))
                                mat2dTemp4x4(3, 1) = AVXx(CSng(Val(cc(5))))
                                mat2dTemp4x4(3, 2) = AVXy(CSng(Val(cc(6))))
                                oMath(avIndex).MATmul(mat2dTemp4x4, mat2d, 3)
                                oMath(avIndex).MATputRes(mat2d, 1)
                                AnalyzeTransform = True
                            End If
                            If Pos2 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos2)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        Else
                            If Pos1 < VB.Len(sTransform) Then
                                sTransform = VB.Left(sTransform, Pos - 1) & Right(sTransform, VB.Len(sTransform) - Pos1)
                                GoTo nextTransform
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
        Next i
        ' Reached when the scan runs past the end without a function closing the string.
        Exit Function

EH:
        ' Any runtime error, such as reading cc past the returned token count, is ignored and
        ' execution continues with the statement after the failing one.
        Resume Next

    End Function

End Class

' Turns numbers into dimension text: angles as degrees, degrees-minutes-seconds, gradians, gradian
' minutes and seconds, or radians, and lengths as decimal, engineering, architectural, scientific
' or fractional text. DimAngleToText and DimToText choose the format from an enum and hand off to
' one helper per format. Decimal parts go through UsingText together with DimAkr1, which is
' clamped to zero or more. The foot-and-inch formats use 12 inches to the foot, and the fractional
' formats use DimFractionalTick as the largest denominator. The helpers depend only on their
' arguments.
Namespace avVertex
Module modFormatText
    Public Enum CyrazoUnitFormat
        Decimal_u = 0 'UnitFormat.Decimal_u
        Engineering_u = 1 'UnitFormat.Engineering_u
        Architectural_u = 2 'UnitFormat.Architectural_u
        Scientific_u = 3 'UnitFormat.Scientific_u
        Fractional_u = 4 'UnitFormat.Fractional_u
    End Enum

    Public Enum CyrazoAngularUnitFormat
        Decimal_Degrees = 0 'UnitFormat.Decimal_Degrees
        Decimal_Degrees_Minutes_Seconds = 1 'UnitFormat.Decimal_Degrees_Minutes_Seconds
        Gradians = 2 'UnitFormat.Gradians
        Gradians_Minutes_Seconds = 3 'UnitFormat.Gradians_Minutes_Seconds
        Radians = 4 'UnitFormat.Radians
    End Enum

    ''' <summary>
    ''' Removed from the front of Architectural output when no feet part comes before the inches.
    ''' </summary>
    Const Diach As String = "-"
    Const PI As Double = 3.14159265358979

    ''' <summary>
    ''' Num is read as degrees. The gradian and radian forms convert it before calling UsingText,
    ''' while the two minutes/seconds forms ignore DimAkr1. For example, 90 in Radians becomes about
    ''' 1.5708 with an r suffix.
    ''' </summary>
    Function DimAngleToText(ByVal Num As Single, ByVal DimAkr1 As Single, ByRef DimAngularUnitFormat As CyrazoAngularUnitFormat) As String

        Dim Num0 As Double
        Dim DimAkrStr As String

        If DimAkr1 < 0 Then DimAkr1 = 0

        Select Case DimAngularUnitFormat
            Case CyrazoAngularUnitFormat.Decimal_Degrees
                Call UsingText(DimAkr1, Num, DimAkrStr)
                DimAngleToText = DimAkrStr & "°"
            Case CyrazoAngularUnitFormat.Decimal_Degrees_Minutes_Seconds
                DimAngleToText = DecimalDegreesMinutesSeconds(Num)
            Case CyrazoAngularUnitFormat.Gradians
                Num0 = Num * 400 / 360
                Call UsingText(DimAkr1, Num0, DimAkrStr)
                DimAngleToText = DimAkrStr & "g"
            Case CyrazoAngularUnitFormat.Gradians_Minutes_Seconds
                DimAngleToText = GradiansMinutesSeconds(Num)
            Case CyrazoAngularUnitFormat.Radians
                Num0 = (Num * PI / 180)
                Call UsingText(DimAkr1, Num0, DimAkrStr)
                DimAngleToText = DimAkrStr & "r"
        End Select

    End Function

    ''' <summary>
    ''' Minutes and seconds come from multiplying the fraction by 60 and truncating with Int, so
    ''' leftover seconds are dropped, not rounded. 30.5 gives 30° 30' 0" and a whole number gives
    ''' 30° 0' 0".
    ''' </summary>
    Function DecimalDegreesMinutesSeconds(ByVal Num As Single) As String

        Dim NemRet As String
        Dim sDegrees As Single

        sDegrees = Int(Num)
        Num = Num - sDegrees
        NemRet = sDegrees & "°"

        If Num > 0 Then
            Num = Num * 60
            sDegrees = Int(Num)
            Num = Num - sDegrees
            NemRet = NemRet & " " & sDegrees & "'"
            If Num > 0 Then
                Num = Num * 60
                sDegrees = Int(Num)
                NemRet = NemRet & " " & sDegrees & Chr(34)
            Else
                NemRet = NemRet & " 0" & Chr(34)
            End If
        Else
            NemRet = NemRet & " 0' 0" & Chr(34)
        End If

        DecimalDegreesMinutesSeconds = Trim(NemRet)

    End Function

    ''' <summary>
    ''' Degrees are first converted to gradians, and the fraction is then split by 100 instead of
    ''' 60. 45 becomes 50g 0' 0".
    ''' </summary>
    Function GradiansMinutesSeconds(ByVal Num As Single) As String

        Dim NemRet As String
        Dim sDegrees As Single

        Num = Num * 400 / 360

        sDegrees = Int(Num)
        Num = Num - sDegrees
        NemRet = sDegrees & "g"

        If Num > 0 Then
            Num = Num * 100
            sDegrees = Int(Num)
            Num = Num - sDegrees
            NemRet = NemRet & " " & sDegrees & "'"
            If Num > 0 Then
                Num = Num * 100
                sDegrees = Int(Num)
                NemRet = NemRet & " " & sDegrees & Chr(34)
            Else
                NemRet = NemRet & " 0" & Chr(34)
            End If
        Else
            NemRet = NemRet & " 0' 0" & Chr(34)
        End If

        GradiansMinutesSeconds = Trim(NemRet)

    End Function

    ''' <summary>
    ''' DimFractionalTick is ByRef, so a value of zero or less is also replaced by 2 in the caller's
    ''' variable. strogilS is called on Num before the format is chosen. The Engineering,
    ''' Architectural and Fractional forms read Num as inches.
    ''' </summary>
    Function DimToText(ByVal Num As Single, ByVal DimAkr1 As Single, ByRef DimUnitFormat As CyrazoUnitFormat, ByRef DimFractionalTick As Single) As String

        If DimFractionalTick <= 0 Then DimFractionalTick = 2
        If DimAkr1 < 0 Then DimAkr1 = 0

        'Round the number
        Call strogilS(Num, DimAkr1)

        Select Case DimUnitFormat
            Case CyrazoUnitFormat.Decimal_u 'UnitFormat.Decimal_u
                Dim sDecimals As String

                Call UsingText(DimAkr1, Num, sDecimals)
                DimToText = sDecimals

            Case CyrazoUnitFormat.Engineering_u 'UnitFormat.Engineering_u
                DimToText = Engineering(Num, DimAkr1)
            Case CyrazoUnitFormat.Architectural_u 'UnitFormat.Architectural_u

                DimToText = Architectural(Num, DimFractionalTick)

            Case CyrazoUnitFormat.Scientific_u 'UnitFormat.Scientific_u
                DimToText = Scientific(Num, DimAkr1)
            Case CyrazoUnitFormat.Fractional_u 'UnitFormat.Fractional_u
                DimToText = Fractional(Num, DimFractionalTick)
        End Select

    End Function

    ''' <summary>
    ''' Divides by 10 until the value is below 10 and counts the steps as a two-digit exponent: 1234
    ''' becomes 1.234 with E+03. Values already below 10, including those under 1, keep exponent 00.
    ''' </summary>
    Function Scientific(ByVal Num As Single, ByVal DimAkr1 As Single) As String
        Dim DimOutput As String
        Dim DimOutput2 As String
        Dim Mikos As Integer

        While Num >= 10
            Num = Num / 10
            Mikos = Mikos + 1
        End While

        Call UsingText(DimAkr1, Num, DimOutput)

        DimOutput2 = DimOutput
        DimOutput = CStr(Mikos)
        If Len(DimOutput) = 1 Then DimOutput = "0" & DimOutput
        Scientific = DimOutput2 & "E+" & DimOutput
    End Function


    ''' <summary>
    ''' Whole feet come from Num / 12, and leftover whole inches follow a dash. The remaining
    ''' fraction becomes Int(fraction * DimFractionalTick) over DimFractionalTick, halved while the
    ''' numerator is even. With tick 8, 30.5 gives 2' - 6 1/2".
    ''' </summary>
    Function Architectural(ByVal Num As Single, ByRef DimFractionalTick As Single) As String
        Dim Ana As Single, StringOut As String

        If Num = 0 Then
            Architectural = "0'"
            Exit Function
        End If

        Dim DimFractionalTickArc As Single

        DimFractionalTickArc = DimFractionalTick

        If Num >= 12 Then
            Dim quotient As Integer
            quotient = Int(Num / 12)
            Num = Num - quotient * 12
            StringOut = CStr(quotient) & "' "
        End If

        If Num > 0 Then
            If Num >= 1 Then
                StringOut = StringOut & "- " & Int(Num)
                Num = Num - Int(Num)
            End If

            If Num > 0 Then
                Ana = Int(Num * DimFractionalTickArc)
                Dim m1 As Integer
                m1 = DimFractionalTickArc
                ' For 4/8 the loop halves to 2/4 and then 1/2. A numerator of 0 skips the loop,
                ' and no fraction is added.
                While (Ana And 1) = 0 And Ana <> 0
                    Ana = Ana \ 2
                    m1 = m1 \ 2
                End While

                If Ana <> 0 Then StringOut = StringOut & Space(1) & Ana & "/" & m1

            End If
            StringOut = StringOut & """"

        End If

        ' When there is no feet part the text begins with the dash, so it is cut off here.
        If Left$(StringOut, 1) = Diach Then StringOut = Mid$(StringOut, 2, Len(StringOut) - 1)

        ' A remainder too small for one tick leaves 2' " (for example 24.01 with tick 8). The
        ' trailing space and quote are removed to give 2'.
        If Len(StringOut) > 3 Then
            If Right(StringOut, 3) = "' " & Chr(34) Then
                StringOut = Mid$(StringOut, 1, Len(StringOut) - 2)
            End If
        End If

        Architectural = StringOut

    End Function

    ''' <summary>
    ''' Uses the same feet split as Architectural, but the inch remainder is formatted by UsingText
    ''' with DimAkr1 instead of a fraction. 30 gives 2' - , then the inch text for 6, then a quote,
    ''' while 24 gives 2' followed by a trailing space.
    ''' </summary>
    Function Engineering(ByVal Num As Single, ByVal DimAkr1 As Single) As String
        Dim InchesOutput As String, sInches As String
        Dim Mikos As Integer

        If Num = 0 Then
            Engineering = "0'"
            Exit Function
        End If

        If Num >= 12 Then
            Mikos = Int(Num / 12)
            Num = Num - Mikos * 12
            InchesOutput = CStr(Mikos) & "' "
        End If

        If Num > 0 Then
            Call UsingText(DimAkr1, Num, sInches)
            If InchesOutput <> vbNullString Then
                InchesOutput = (InchesOutput) & "- " & sInches
            Else
                InchesOutput = (InchesOutput) & sInches
            End If
            InchesOutput = (InchesOutput) & """"
        End If

        If Left$(InchesOutput, 1) = Diach Then InchesOutput = Mid$(InchesOutput, 2, Len(InchesOutput) - 1)

        If Len(InchesOutput) > 3 Then
            If Right(InchesOutput, 3) = "' " & Chr(34) Then
                InchesOutput = Mid$(InchesOutput, 1, Len(InchesOutput) - 3)
            End If
        End If

        Engineering = InchesOutput

    End Function

    ''' <summary>
    ''' Works like Architectural without the feet split. 2.75 with tick 4 builds - 2 3/4" before the
    ''' leading dash is removed, and zero returns 0".
    ''' </summary>
    Function Fractional(ByVal Num As Single, ByRef DimFractionalTick As Single) As String
        Dim Ana As Single, StringOut As String

        If Num = 0 Then
            Fractional = "0" & Chr(34)
            Exit Function
        End If

        Dim DimFractionalTickFrac As Single

        DimFractionalTickFrac = DimFractionalTick

        If Num > 0 Then

            If Num >= 1 Then
                StringOut = StringOut & "- " & Int(Num)
                Num = Num - Int(Num)
            End If

            If Num > 0 Then

                Ana = Int(Num * DimFractionalTickFrac)
                Dim m1 As Integer
                m1 = DimFractionalTickFrac
                While (Ana And 1) = 0 And Ana <> 0
                    Ana = Ana \ 2
                    m1 = m1 \ 2
                End While

                If Ana <> 0 Then StringOut = StringOut & Space(1) & Ana & "/" & m1
            End If

            StringOut = StringOut & """"

        End If

        If Left$(StringOut, 1) = "-" Then StringOut = Mid$(StringOut, 2, Len(StringOut) - 1)

        Fractional = StringOut

    End Function

End Module
End Namespace

' Serial-number checking for the application, with a generator for the core key format. sCreate
' builds a 19-character core of four 4-character groups from an integer. The IsValidSN family
' checks a 29-character serial: a 4-character prefix, that core, and a 4-character suffix. It
' checks the core's layout and its check characters, rebuilds two groups from the third group, and
' calls a GetSNNumbers variant that derives two numbers from the core. NotDEMOMode tries serial
' sources in a fixed order and sets the shared g_ErgoApps, g_CNCApps and g_SerialNumber flags for
' the first serial that validates.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Module modKey1

    Const c_CompanyName As String = "Weldelia Software"

    ''' <summary>
    ''' The process-scope variable describes the running process, so a 32-bit process on 64-bit
    ''' Windows sees a value other than AMD64 here.
    ''' </summary>
    Public g_Win64_Program As Boolean = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE") = "AMD64"
    ''' <summary>
    ''' Reads the machine-scope value instead, so it reflects the installed Windows even when the
    ''' running process is 32-bit.
    ''' </summary>
    Public g_Win64_Machine As Boolean = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE", EnvironmentVariableTarget.Machine) = "AMD64"


    ''' <summary>
    ''' Builds a core key as four dash-separated groups. Groups 1 to 3 are 4-character hex strings
    ''' derived from aa, and group 4 holds check characters taken from groups 1 and 3. The result
    ''' matches the layout that the IsValidSN family checks.
    ''' </summary>
    Private Function sCreate(ByRef aa As Integer) As String
        'bereitet das aa ganze Zahl in HEX-Code
        Dim Tst1, Tst2, Tst3, Tst4, sTmp As String
        Dim ii As Short

        ' aa of 0 or above 32000 returns Nothing. Negative values pass this guard.
        If (aa = 0 Or aa > 32000) Then Exit Function

        ii = 4
        ' aa ^ (aa Mod 2) is aa for odd aa and 1 for even aa. For aa = 1 this gives 31678 - 1 + 1
        ' + 1 = 31679, Hex "7BBF", which LeftDigit keeps as Tst1.
        sTmp = Hex(Math.Abs((31678 - aa + (aa Mod 9) * (aa Mod 2)) + (aa ^ (aa Mod 2))))
        Tst1 = LeftDigit(ii, sTmp)

        ii = 4
        sTmp = Hex(Math.Abs((aa + 15978 - (aa Mod 9) * 10)) - (aa ^ (aa Mod 2)))
        sTmp = LeftDigit(ii, sTmp)
        ' Groups 2 and 3 are stored reversed. For aa = 1, group 3 is Hex(61998) = "F22E", stored
        ' as "E22F". The validators reverse group 3 back before parsing it.
        Tst2 = fReverseStr(sTmp)

        ii = 4
        sTmp = Hex(61999 - aa)
        sTmp = LeftDigit(ii, sTmp)
        Tst3 = fReverseStr(sTmp)

        ' Group 4 holds DigitSum(group 1), the 4th character of group 3, DigitSum(group 3), and
        ' the 2nd character of group 1. The validators test each of these positions.
        Tst4 = CStr(DigitSum(Tst1)) & Mid$(Tst3, 4, 1) & CStr(DigitSum(Tst3)) & Mid$(Tst1, 2, 1)

        sCreate = Tst1 & "-" & Tst2 & "-" & Tst3 & "-" & Tst4
    End Function

    ''' <summary>
    ''' Works like DigitSum, but each character's value is weighted by its position. Every term is
    ''' (position * value) Mod 255, because Mod binds tighter than +. For "AB" this is 65 + 132 =
    ''' 197. That becomes 1*1 + 2*9 + 3*7 = 40, and the loop continues until one character remains.
    ''' </summary>
    Private Function DigitSumX(ByRef S As String) As Integer
        'returns the Singel-Digit digit sum from the string represented as the sum of the 
        'alphanumeric value of character position
        Dim i As Short
        Dim sTmp, sTmp1 As String
        Dim iPosSlope As Integer

        ' -1 is the result for a blank or all-space string.
        DigitSumX = -1

        sTmp = Trim(S)
        If Len(sTmp) = 0 Then Exit Function
        If Len(sTmp) = 1 Then
            DigitSumX = Val(sTmp)
            Exit Function
        End If

        Do While Len(sTmp) > 1
            iPosSlope = 0
            For i = 1 To Len(sTmp)
                sTmp1 = Mid(sTmp, i, 1)
                If Val(sTmp1) = 0 And Len(Trim(sTmp1)) <> 0 Then
                    ' A character whose Val is 0 and that is not blank counts by its character
                    ' code. This covers letters and also "0", which adds 48 times its position
                    ' rather than nothing.
                    iPosSlope = iPosSlope + (i * Asc(sTmp1)) Mod 255
                Else
                    iPosSlope = iPosSlope + (i * Val(sTmp1)) Mod 255
                End If
            Next
            sTmp = VB6.Format(iPosSlope)
        Loop

        DigitSumX = Val(sTmp)
    End Function

    ''' <summary>
    ''' Pads with zeros on the right, or keeps the rightmost iDig characters. For example, Digit(4,
    ''' "12") is "1200" and Digit(4, "12345") is "2345".
    ''' </summary>
    Private Function Digit(ByRef iDig As Short, ByRef s1 As String) As String
        'returns the string with the iDig number of digit
        Dim sTmp As String

        sTmp = s1

        If Len(sTmp) > iDig Then
            Digit = Right((sTmp), iDig)
            Exit Function
        End If

        If Len(sTmp) < iDig Then
            Digit = sTmp & New String("0", (iDig - Len(sTmp)))
            Exit Function
        End If

        Digit = sTmp
    End Function

    ''' <summary>
    ''' Unlike Digit, pads with zeros on the left and truncates from the right. For example,
    ''' LeftDigit(4, "3F") is "003F" and LeftDigit(4, "1F3A0") is "1F3A". Every hex group in the key
    ''' is normalised through this function.
    ''' </summary>
    Private Function LeftDigit(ByRef iDig As Short, ByRef s1 As String) As String
        'returns the string with the iDig number of digit
        Dim sTmp As String

        sTmp = s1

        If Len(sTmp) < iDig Then
            LeftDigit = New String("0", (iDig - Len(sTmp))) & sTmp
            Exit Function
        End If

        If Len(sTmp) > iDig Then
            LeftDigit = Mid(s1, 1, iDig)
            Exit Function
        End If

        LeftDigit = sTmp
    End Function

    ''' <summary>
    ''' Each pass adds digit values, with non-digit characters counted by character code, and
    ''' formats the total back to text until one character remains. For example, "1A" gives 1 + 65 =
    ''' 66, then 12, then 3.
    ''' </summary>
    Private Function DigitSum(ByRef S As String) As Integer
        'returns the Singel-Digit digit sum from the string
        Dim i As Short
        Dim sTmp, sTmp1 As String
        Dim iPosSlope As Integer

        DigitSum = -1

        sTmp = Trim(S)
        If Len(sTmp) = 0 Then Exit Function
        If Len(sTmp) = 1 Then
            DigitSum = Val(sTmp)
            Exit Function
        End If

        Do While Len(sTmp) > 1
            iPosSlope = 0
            For i = 1 To Len(sTmp)
                sTmp1 = Mid(sTmp, i, 1)
                ' "0" passes this test, so a zero digit adds 48 rather than 0. "10" therefore
                ' gives 49, then 13, then 4.
                If Val(sTmp1) = 0 And Len(Trim(sTmp1)) <> 0 Then
                    iPosSlope = iPosSlope + Asc(sTmp1)
                Else
                    iPosSlope = iPosSlope + Val(sTmp1)
                End If
            Next
            sTmp = VB6.Format(iPosSlope)
        Loop

        DigitSum = Val(sTmp)
    End Function

    ''' <summary>
    ''' Maps a negative 16-bit value into the range 0 to 65535 by adding 65536, so -1 becomes 65535.
    ''' Non-negative input is returned unchanged. Used after Val parses a 4-digit "&amp;H" string.
    ''' </summary>
    Private Function FnrHex(ByRef int1 As Integer) As Single
        'int1 -e l o hely
        'return int1 ha int1>=0
        'negativ szambol atszamitja

        Dim sTmp As String

        If int1 < 0 Then
            FnrHex = 65536 + int1
        Else
            FnrHex = int1
        End If

    End Function 'FnrHex(int1)

    ''' <summary>
    ''' Builds the reversed string one character at a time, so "12AB" becomes "BA21". An empty input
    ''' returns Nothing, because the loop never runs.
    ''' </summary>
    Private Function fReverseStr(ByRef sTmp As String) As String

        ' az atadott  karaktersorozat  REVERSEt (inverz) adja vissza.

        Dim ii As Short
        Dim sCurrent As String

        For ii = Len(sTmp) To 1 Step -1
            fReverseStr = fReverseStr & Mid(sTmp, ii, 1)
        Next ii

    End Function

    ''' <summary>
    ''' Derives two numbers n1 and n2 from a 19-character core, returned through ByRef. The caller
    ''' must pass the core, not the full 29-character serial. Offset 5 separates this variant from
    ''' the student (7), education (9), ErgoApps (10) and CncApps (12) variants, which share the
    ''' same steps.
    ''' </summary>
    Private Function GetSNNumbersAVAXCAD(ByRef sSN As String, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
        Const iOffSet As Integer = 5
        Dim v1, v2, v3, v4, x As Integer
        Dim sTmp, newVal1, newVal2 As String

        'CompanyName maximum 128 carakter
        newVal1 = UCase(c_CompanyName)
        Replacement(newVal1, " ", "")
        Replacement(newVal1, "-", "")
        Replacement(newVal1, ".", "")
        Replacement(newVal1, ",", "")
        Replacement(newVal1, "_", "")

        newVal1 = Trim(newVal1)
        If newVal1 = "" Then Exit Function
        ' x mixes the two digit sums of the normalised constant name with half the digit sum of
        ' the core. Only the core part varies between serials.
        x = DigitSumX(newVal1) * DigitSum(newVal1) + (DigitSum(sSN) / 2)

        ' Each group is read back as hex after undoing the reversal, using positions 1, 6, 11 and
        ' 16, which skip the dashes.
        v1 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 1, 4))))
        v2 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 6, 4))))
        v3 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
        v4 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 16, 4))))

        ' Assigning the Double results of Sqrt and Pow to the Integer n1 rounds them. The same
        ' happens for n2.
        n1 = (v1 Mod 256) + (v2 Mod 128) + (v3 Mod 64) + (v4 Mod 32)
        n1 = n1 + (v1 Mod 3) * (v2 Mod 4) + (v3 Mod 5) * (v4 Mod 6)
        n1 = v1 + Math.Sqrt(n1) * 12 + 45 + Math.Pow((x Mod 500), 2) - x - iOffSet

        n2 = (v4 Mod 256) + (v3 Mod 128) + (v2 Mod 64) + (v1 Mod 32)
        n2 = n2 + (v4 Mod 3) * (v3 Mod 4) + (v2 Mod 5) * (v1 Mod 9)
        n2 = v2 + Math.Sqrt(n1) * 21 + 54 + Math.Pow((x Mod 600), 2) - x + iOffSet

        ' The decimal digits are reversed and scaled. For example, n1 = 1234 becomes 4321, then 2
        ' * 4321 / 3 + 5, which rounds to 2886 when assigned.
        n1 = 2 * Val(fReverseStr(VB6.Format(n1))) / 3 + iOffSet
        n2 = 4 * Val(fReverseStr(VB6.Format(n2))) / 5 + iOffSet

        ' Results of four digits or fewer, including negatives of up to three digits, are negated
        ' after adding a group value. The prefix and suffix checks then take the absolute value.
        If Not (Len(VB6.Format(n2)) > 4) Then n2 = 0 - (n2 + v1)
        If Not (Len(VB6.Format(n1)) > 4) Then n1 = 0 - (n1 + v2)
        GetSNNumbersAVAXCAD = True
    End Function

    ''' <summary>
    ''' Uses the same steps as GetSNNumbersAVAXCAD with offset 7. IsValidSN tries it second, and a
    ''' match marks the serial as a student edition.
    ''' </summary>
    Private Function GetSNNumbersAVAXCADStudentEdition(ByRef sSN As String, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
        Const iOffSet As Integer = 7
        Dim v1, v2, v3, v4, x As Integer
        Dim sTmp, newVal1, newVal2 As String

        'CompanyName maximum 128 carakter
        newVal1 = UCase(c_CompanyName)
        Replacement(newVal1, " ", "")
        Replacement(newVal1, "-", "")
        Replacement(newVal1, ".", "")
        Replacement(newVal1, ",", "")
        Replacement(newVal1, "_", "")

        newVal1 = Trim(newVal1)
        If newVal1 = "" Then Exit Function
        x = DigitSumX(newVal1) * DigitSum(newVal1) + (DigitSum(sSN) / 2)

        v1 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 1, 4))))
        v2 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 6, 4))))
        v3 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
        v4 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 16, 4))))

        n1 = (v1 Mod 256) + (v2 Mod 128) + (v3 Mod 64) + (v4 Mod 32)
        n1 = n1 + (v1 Mod 3) * (v2 Mod 4) + (v3 Mod 5) * (v4 Mod 6)
        n1 = v1 + Math.Sqrt(n1) * 12 + 45 + Math.Pow((x Mod 500), 2) - x - iOffSet

        n2 = (v4 Mod 256) + (v3 Mod 128) + (v2 Mod 64) + (v1 Mod 32)
        n2 = n2 + (v4 Mod 3) * (v3 Mod 4) + (v2 Mod 5) * (v1 Mod 9)
        n2 = v2 + Math.Sqrt(n1) * 21 + 54 + Math.Pow((x Mod 600), 2) - x + iOffSet

        n1 = 2 * Val(fReverseStr(VB6.Format(n1))) / 3 + iOffSet
        n2 = 4 * Val(fReverseStr(VB6.Format(n2))) / 5 + iOffSet

        If Not (Len(VB6.Format(n2)) > 4) Then n2 = 0 - (n2 + v1)
        If Not (Len(VB6.Format(n1)) > 4) Then n1 = 0 - (n1 + v2)
        GetSNNumbersAVAXCADStudentEdition = True
    End Function

    ''' <summary>
    ''' Uses the same steps with offset 9. IsValidSN tries it third, and a match also sets the
    ''' student flag.
    ''' </summary>
    Private Function GetSNNumbersCYRAZOEducation(ByRef sSN As String, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
        Const iOffSet As Integer = 9
        Dim v1, v2, v3, v4, x As Integer
        Dim sTmp, newVal1, newVal2 As String

        'CompanyName maximum 128 carakter
        newVal1 = UCase(c_CompanyName)
        Replacement(newVal1, " ", "")
        Replacement(newVal1, "-", "")
        Replacement(newVal1, ".", "")
        Replacement(newVal1, ",", "")
        Replacement(newVal1, "_", "")

        newVal1 = Trim(newVal1)
        If newVal1 = "" Then Exit Function
        x = DigitSumX(newVal1) * DigitSum(newVal1) + (DigitSum(sSN) / 2)

        v1 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 1, 4))))
        v2 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 6, 4))))
        v3 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
        v4 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 16, 4))))

        n1 = (v1 Mod 256) + (v2 Mod 128) + (v3 Mod 64) + (v4 Mod 32)
        n1 = n1 + (v1 Mod 3) * (v2 Mod 4) + (v3 Mod 5) * (v4 Mod 6)
        n1 = v1 + Math.Sqrt(n1) * 12 + 45 + Math.Pow((x Mod 500), 2) - x - iOffSet

        n2 = (v4 Mod 256) + (v3 Mod 128) + (v2 Mod 64) + (v1 Mod 32)
        n2 = n2 + (v4 Mod 3) * (v3 Mod 4) + (v2 Mod 5) * (v1 Mod 9)
        n2 = v2 + Math.Sqrt(n1) * 21 + 54 + Math.Pow((x Mod 600), 2) - x + iOffSet

        n1 = 2 * Val(fReverseStr(VB6.Format(n1))) / 3 + iOffSet
        n2 = 4 * Val(fReverseStr(VB6.Format(n2))) / 5 + iOffSet

        If Not (Len(VB6.Format(n2)) > 4) Then n2 = 0 - (n2 + v1)
        If Not (Len(VB6.Format(n1)) > 4) Then n1 = 0 - (n1 + v2)
        GetSNNumbersCYRAZOEducation = True
    End Function

    ''' <summary>
    ''' Uses the same steps with offset 10, but normalises a literal name instead of c_CompanyName.
    ''' </summary>
    Private Function GetSNNumbersErgoApps_V1(ByRef sSN As String, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
        Const iOffSet As Integer = 10
        Dim v1, v2, v3, v4, x As Integer
        Dim sTmp, newVal1, newVal2 As String

        newVal1 = UCase("Weldelia-Software")
        Replacement(newVal1, " ", "")
        Replacement(newVal1, "-", "")
        Replacement(newVal1, ".", "")
        Replacement(newVal1, ",", "")
        Replacement(newVal1, "_", "")

        newVal1 = Trim(newVal1)
        If newVal1 = "" Then Exit Function
        x = DigitSumX(newVal1) * DigitSum(newVal1) + (DigitSum(sSN) / 2)

        v1 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 1, 4))))
        v2 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 6, 4))))
        v3 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
        v4 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 16, 4))))

        n1 = (v1 Mod 256) + (v2 Mod 128) + (v3 Mod 64) + (v4 Mod 32)
        n1 = n1 + (v1 Mod 3) * (v2 Mod 4) + (v3 Mod 5) * (v4 Mod 6)
        n1 = v1 + Math.Sqrt(n1) * 12 + 45 + Math.Pow((x Mod 500), 2) - x - iOffSet

        n2 = (v4 Mod 256) + (v3 Mod 128) + (v2 Mod 64) + (v1 Mod 32)
        n2 = n2 + (v4 Mod 3) * (v3 Mod 4) + (v2 Mod 5) * (v1 Mod 9)
        n2 = v2 + Math.Sqrt(n1) * 21 + 54 + Math.Pow((x Mod 600), 2) - x + iOffSet

        n1 = 2 * Val(fReverseStr(VB6.Format(n1))) / 3 + iOffSet
        n2 = 4 * Val(fReverseStr(VB6.Format(n2))) / 5 + iOffSet

        If Not (Len(VB6.Format(n2)) > 4) Then n2 = 0 - (n2 + v1)
        If Not (Len(VB6.Format(n1)) > 4) Then n1 = 0 - (n1 + v2)
        GetSNNumbersErgoApps_V1 = True
    End Function

    ''' <summary>
    ''' Uses the same steps as the ErgoApps variant with offset 12.
    ''' </summary>
    Private Function GetSNNumbersCNCApps_V1(ByRef sSN As String, ByRef n1 As Integer, ByRef n2 As Integer) As Boolean
        Const iOffSet As Integer = 12
        Dim v1, v2, v3, v4, x As Integer
        Dim sTmp, newVal1, newVal2 As String

        newVal1 = UCase("Weldelia-Software")
        Replacement(newVal1, " ", "")
        Replacement(newVal1, "-", "")
        Replacement(newVal1, ".", "")
        Replacement(newVal1, ",", "")
        Replacement(newVal1, "_", "")

        newVal1 = Trim(newVal1)
        If newVal1 = "" Then Exit Function
        x = DigitSumX(newVal1) * DigitSum(newVal1) + (DigitSum(sSN) / 2)

        v1 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 1, 4))))
        v2 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 6, 4))))
        v3 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
        v4 = FnrHex(Val("&H" & fReverseStr(Mid(sSN, 16, 4))))

        n1 = (v1 Mod 256) + (v2 Mod 128) + (v3 Mod 64) + (v4 Mod 32)
        n1 = n1 + (v1 Mod 3) * (v2 Mod 4) + (v3 Mod 5) * (v4 Mod 6)
        n1 = v1 + Math.Sqrt(n1) * 12 + 45 + Math.Pow((x Mod 500), 2) - x - iOffSet

        n2 = (v4 Mod 256) + (v3 Mod 128) + (v2 Mod 64) + (v1 Mod 32)
        n2 = n2 + (v4 Mod 3) * (v3 Mod 4) + (v2 Mod 5) * (v1 Mod 9)
        n2 = v2 + Math.Sqrt(n1) * 21 + 54 + Math.Pow((x Mod 600), 2) - x + iOffSet

        n1 = 2 * Val(fReverseStr(VB6.Format(n1))) / 3 + iOffSet
        n2 = 4 * Val(fReverseStr(VB6.Format(n2))) / 5 + iOffSet

        If Not (Len(VB6.Format(n2)) > 4) Then n2 = 0 - (n2 + v1)
        If Not (Len(VB6.Format(n1)) > 4) Then n1 = 0 - (n1 + v2)
        GetSNNumbersCNCApps_V1 = True
    End Function

    ''' <summary>
    ''' Uses the core checks of IsValidSN but calls the ErgoApps number variant. It does not compare
    ''' the prefix and suffix against n1 and n2.
    ''' </summary>
    Public Function IsValidSNErgoApps_V1(ByVal sSN As String, ByRef StudentEdidion As Boolean) As Boolean
        'title: check on SN formality
        Dim resTst1, resTst2, n1, n2 As Integer
        Dim ti As Single
        Dim sTmp, sTmp1, sTmp2, sHex As String

        IsValidSNErgoApps_V1 = False
        '29 carakter
        If Len(sSN) <> 29 Then Exit Function
        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, Len(sSN) - 4, 1) <> "-" Then Exit Function

        StudentEdidion = False
        sTmp1 = Left(sSN, 4) 'Recipenr Number 
        sTmp2 = Right(sSN, 4)
        ' From here on, sSN holds only the 19-character core. It is ByVal, so the caller's string
        ' is unchanged.
        sSN = Mid(sSN, 6, 19)

        ti = 16000 * 4
        resTst1 = ti - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, 10, 1) <> "-" Then Exit Function
        If Mid(sSN, 15, 1) <> "-" Then Exit Function

        ' These are the two copied-character checks that sCreate's group 4 satisfies.
        If Mid(sSN, 2, 1) <> Mid(sSN, 19, 1) Then Exit Function
        If Mid(sSN, 14, 1) <> Mid(sSN, 17, 1) Then Exit Function

        If Mid(sSN, 16, 1) <> DigitSum(Mid(sSN, 1, 4)) Then Exit Function
        If Mid(sSN, 18, 1) <> DigitSum(Mid(sSN, 11, 4)) Then Exit Function

        ti = 16000 * 4
        resTst2 = ti - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        sTmp = Mid(sSN, 1, 4)
        ' Groups 1 and 2 must be what the rebuilt formulas produce from resTst2, which comes from
        ' group 3. Changing either formula here without changing sCreate rejects the keys it
        ' generates.
        sHex = Hex(Math.Abs((32000 - resTst2 + (resTst2 Mod 9) * (resTst2 Mod 2)) + (resTst2 ^ (resTst2 Mod 2))))
        If sTmp <> LeftDigit(4, sHex) Then Exit Function

        sTmp = Mid(sSN, 6, 4)
        sHex = Hex((Math.Abs(resTst2 + 16000 - (resTst2 Mod 9) * 10)) - (resTst2 ^ (resTst2 Mod 2)))
        sHex = LeftDigit(4, sHex)
        If sTmp <> fReverseStr(sHex) Then Exit Function

        ' The only check on the number step is its Boolean result.
        If Not GetSNNumbersErgoApps_V1(sSN, n1, n2) Then Exit Function

        IsValidSNErgoApps_V1 = True
    End Function

    ''' <summary>
    ''' Same checks as IsValidSNErgoApps_V1, with the CncApps number variant.
    ''' </summary>
    Public Function IsValidSNCncApps_V1(ByVal sSN As String, ByRef StudentEdidion As Boolean) As Boolean
        'title: check on SN formality
        Dim resTst1, resTst2, n1, n2 As Integer
        Dim ti As Single
        Dim sTmp, sTmp1, sTmp2, sHex As String

        IsValidSNCncApps_V1 = False
        '29 carakter
        If Len(sSN) <> 29 Then Exit Function
        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, Len(sSN) - 4, 1) <> "-" Then Exit Function

        StudentEdidion = False
        sTmp1 = Left(sSN, 4) 'Recipenr Number 
        sTmp2 = Right(sSN, 4)
        sSN = Mid(sSN, 6, 19)

        ti = 16000 * 4
        resTst1 = ti - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, 10, 1) <> "-" Then Exit Function
        If Mid(sSN, 15, 1) <> "-" Then Exit Function

        If Mid(sSN, 2, 1) <> Mid(sSN, 19, 1) Then Exit Function
        If Mid(sSN, 14, 1) <> Mid(sSN, 17, 1) Then Exit Function

        If Mid(sSN, 16, 1) <> DigitSum(Mid(sSN, 1, 4)) Then Exit Function
        If Mid(sSN, 18, 1) <> DigitSum(Mid(sSN, 11, 4)) Then Exit Function

        ti = 16000 * 4
        resTst2 = ti - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        sTmp = Mid(sSN, 1, 4)
        sHex = Hex(Math.Abs((32000 - resTst2 + (resTst2 Mod 9) * (resTst2 Mod 2)) + (resTst2 ^ (resTst2 Mod 2))))
        If sTmp <> LeftDigit(4, sHex) Then Exit Function

        sTmp = Mid(sSN, 6, 4)
        sHex = Hex((Math.Abs(resTst2 + 16000 - (resTst2 Mod 9) * 10)) - (resTst2 ^ (resTst2 Mod 2)))
        sHex = LeftDigit(4, sHex)
        If sTmp <> fReverseStr(sHex) Then Exit Function

        If Not GetSNNumbersCNCApps_V1(sSN, n1, n2) Then Exit Function

        IsValidSNCncApps_V1 = True
    End Function

    ''' <summary>
    ''' Full check for the main product. It checks length and dashes, then the core's check
    ''' characters and its groups 1 and 2 rebuilt from group 3. Finally the prefix and suffix must
    ''' equal the first four hex digits of |n1 + resTst1| and |n2 + resTst1|, trying the standard,
    ''' student and education variants in that order.
    ''' </summary>
    Public Function IsValidSN(ByVal sSN As String, ByRef StudentEdidion As Boolean) As Boolean
        'title: check on SN formality
        Dim resTst1, resTst2, n1, n2 As Integer
        Dim ti As Single
        Dim sTmp, sTmp1, sTmp2, sHex As String

        IsValidSN = False
        '29 carakter
        If Len(sSN) <> 29 Then Exit Function
        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, Len(sSN) - 4, 1) <> "-" Then Exit Function

        StudentEdidion = False
        sTmp1 = Left(sSN, 4) 'Recipenr Number 
        sTmp2 = Right(sSN, 4)
        ' Prefix and suffix are saved before sSN is narrowed to the core.
        sSN = Mid(sSN, 6, 19)

        ti = 64000
        ' resTst1 and resTst2 come from the same group, so they are equal. resTst1 offsets the
        ' prefix and suffix, and resTst2 rebuilds groups 1 and 2.
        resTst1 = ti - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, 10, 1) <> "-" Then Exit Function
        If Mid(sSN, 15, 1) <> "-" Then Exit Function

        If Mid(sSN, 2, 1) <> Mid(sSN, 19, 1) Then Exit Function
        If Mid(sSN, 14, 1) <> Mid(sSN, 17, 1) Then Exit Function

        ' The character is compared with the Integer digit sum, relying on the implicit conversion
        ' allowed by Option Strict Off.
        If Mid(sSN, 16, 1) <> DigitSum(Mid(sSN, 1, 4)) Then Exit Function
        If Mid(sSN, 18, 1) <> DigitSum(Mid(sSN, 11, 4)) Then Exit Function

        ti = 64000
        resTst2 = ti - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        sTmp = Mid(sSN, 1, 4)
        sHex = Hex(Math.Abs((32000 - resTst2 + (resTst2 Mod 9) * (resTst2 Mod 2)) + (resTst2 ^ (resTst2 Mod 2))))
        If sTmp <> LeftDigit(4, sHex) Then Exit Function

        sTmp = Mid(sSN, 6, 4)
        sHex = Hex((Math.Abs(resTst2 + 16000 - (resTst2 Mod 9) * 10)) - (resTst2 ^ (resTst2 Mod 2)))
        sHex = LeftDigit(4, sHex)
        If sTmp <> fReverseStr(sHex) Then Exit Function

        If Not GetSNNumbersAVAXCAD(sSN, n1, n2) Then Exit Function


        ' If both match with the standard numbers, the serial is a full edition and StudentEdidion
        ' stays False.
        If sTmp1 <> LeftDigit(4, Hex(Math.Abs(n1 + resTst1))) Or sTmp2 <> LeftDigit(4, Hex(Math.Abs(n2 + resTst1))) Then
            ' The second and third attempts overwrite n1 and n2. If neither matches, the function
            ' exits and returns False.
            If Not GetSNNumbersAVAXCADStudentEdition(sSN, n1, n2) Then Exit Function
            If Not (sTmp1 <> LeftDigit(4, Hex(Math.Abs(n1 + resTst1))) Or sTmp2 <> LeftDigit(4, Hex(Math.Abs(n2 + resTst1)))) Then
                StudentEdidion = True
            Else
                If Not GetSNNumbersCYRAZOEducation(sSN, n1, n2) Then Exit Function
                If Not (sTmp1 <> LeftDigit(4, Hex(Math.Abs(n1 + resTst1))) Or sTmp2 <> LeftDigit(4, Hex(Math.Abs(n2 + resTst1)))) Then
                    StudentEdidion = True
                Else
                    Exit Function
                End If
            End If
        End If

        IsValidSN = True
    End Function

    ''' <summary>
    ''' Returns False for an invalid serial, otherwise the student flag set by IsValidSN.
    ''' </summary>
    Public Function IsStudentEdition(ByVal sSN As String) As Boolean
        Dim err_num As Integer
        Dim bTmp As Boolean

        IsStudentEdition = False

        If IsValidSN(sSN, bTmp) Then IsStudentEdition = bTmp
    End Function

    ''' <summary>
    ''' Hashes S, then hashes that digest with a fixed suffix appended, so the result depends on
    ''' both passes.
    ''' </summary>
    Public Function AddOnMD5(ByRef S As String) As String
        Dim sTmp As String
        Dim cMD5 As New clsMD5

        sTmp = cMD5.CalculateMD5(S)
        sTmp = cMD5.CalculateMD5(sTmp & "tragos")
        AddOnMD5 = sTmp
        cMD5 = Nothing
    End Function

    ''' <summary>
    ''' Returns the 1-based position just after the first "@@@@" marker within the first 5000
    ''' characters of the file, and copies the following 8 characters into sLockDate. Returns 0 and
    ''' leaves sLockDate unchanged when there is no marker.
    ''' </summary>
    Private Function myFitemThesi1(ByRef sPath As String, ByRef sLockDate As String) As Integer
        Dim sRet As String
        Dim sBuffer As String
        Dim xx, i As Integer

        sRet = "@@@@"
        myFitemThesi1 = 0
        sBuffer = New String(Chr(0), 5000)
        i = FreeFile()
        FileOpen(i, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        ' FileGet fills the string to its preset length, which is why the buffer is first sized to
        ' 5000 characters.
        FileGet(i, sBuffer, 1, False)
        FileClose(i)

        xx = InStr(sBuffer, sRet)
        If xx > 0 Then
            myFitemThesi1 = xx + 4
            sLockDate = Mid(sBuffer, xx + 4, 8)
        End If

    End Function

    ''' <summary>
    ''' Reads 8 letters as digits by their offset from "A", so "BCA" maps to "120", then subtracts a
    ''' constant. The result is written back into sDate through ByRef and also returned.
    ''' </summary>
    Private Function pDecryptDate(ByRef sDate As String) As String
        Dim iC, iA, iZ, iCh As Short
        Dim sTemp As String
        pDecryptDate = ""
        If sDate = "" Then Exit Function

        sTemp = ""
        iA = Asc("A")
        iZ = Asc("0")
        ' Fewer than 8 characters gives Asc an empty string, which throws.
        For iC = 1 To 8
            iCh = Asc(Mid(sDate, iC, 1))
            sTemp = sTemp & Chr(iZ + iCh - iA)
        Next
        sDate = Val(sTemp) - 13912215

        pDecryptDate = sDate
    End Function


    ''' <summary>
    ''' Returns True when any serial source validates. It also sets g_SerialNumber and which product
    ''' family is licensed. The sources are tried in order: the validation file, a machine-wide
    ''' registry value, the ini file, then the ErgoApps and CncApps license files under the user's
    ''' application data folder.
    ''' </summary>
    Public Function NotDEMOMode() As Boolean
        ' Any failing statement, such as a missing registry key or ini file, is skipped, and
        ' execution continues with the next line.
        On Error Resume Next
        Dim v1, v2, n1, n2 As Integer

        Dim sSerialFile As String

        Dim sTmp As String = ""
        Dim sSerial As String = GetSerialNumber(g_ValidationFile)

        Dim keyCUI As RegistryKey

        ' The registry is consulted only when the validation file gave no serial or gave "DEMO".
        If ((sSerial = "") Or (sSerial = "DEMO")) Then
            keyCUI = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\CYRAZO-Software\CYRAZO-CAD R2")

            If Not (keyCUI Is Nothing) Then
                sSerial = CStr(keyCUI.GetValue("SerialNumber"))
            End If
        End If

        Dim sN As New cIni
        Dim sDBFile As String
        sN.IniRegister(g_sIniFilePath, "", 0)
        sN.SetSection("Main")
        sTmp = sN.GetString("SerialNumber", "")
        If sTmp = "DEMO" Then sTmp = ""
        ' A non-blank ini serial is erased from the ini file after being read, so this source
        ' applies at most once.
        If sTmp <> "" Then sN.PutString("SerialNumber", "")
        sN.IniFlushCache()

        ' The ini value is used only when the file and the registry gave nothing.
        If sSerial = "" Then sSerial = sTmp


        If sSerial <> "" Then
            ' Passing the literal False discards the student flag, so both editions are treated
            ' alike here. The core is taken from positions 6 to 24.
            If IsValidSN(sSerial, False) Then
                If GetSNNumbersAVAXCAD(Mid(sSerial, 6, 19), v1, v2) Then
                    g_ErgoApps = False
                    g_CNCApps = False
                    g_SerialNumber = sSerial
                    Return True
                End If
            End If
        End If

        ' Checked only when the main serial is absent or fails. Sets g_ErgoApps but leaves
        ' g_CNCApps as it was.
        sSerialFile = NormalizePath(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & "Weldelia-Software\ErgoApps v.1\license.inf"
        sSerial = GetSerialNumber(sSerialFile)
        If sSerial <> "" Then
            If IsValidSNErgoApps_V1(sSerial, False) Then
                If GetSNNumbersErgoApps_V1(Mid(sSerial, 6, 19), v1, v2) Then
                    g_ErgoApps = True
                    g_SerialNumber = sSerial
                    Return True
                End If
            End If
        End If

        ' The last source. On success only g_CNCApps is set.
        sSerialFile = NormalizePath(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & "Weldelia-Software\CncApps v.1\license.inf"
        sSerial = GetSerialNumber(sSerialFile)
        If sSerial <> "" Then
            If IsValidSNCncApps_V1(sSerial, False) Then
                If GetSNNumbersCNCApps_V1(Mid(sSerial, 6, 19), v1, v2) Then
                    g_CNCApps = True
                    g_SerialNumber = sSerial
                    Return True
                End If
            End If
        End If

        ' Failure leaves g_ErgoApps, g_CNCApps and g_SerialNumber unchanged.
        Return False
    End Function
End Module

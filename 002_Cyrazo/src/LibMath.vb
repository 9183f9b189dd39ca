' Numeric and binary helpers shared by the program: degree-based trigonometry backed by a cached
' whole-degree table, rounding to a number of decimals, clamping and point-in-rectangle tests,
' 1-based 2D transform matrices, and packing numbers into strings and back. Packing copies a
' value's raw bytes into a byte array and turns it into a string with one char per byte through
' StrConv; the cv* readers reverse this. When MBF_Format is set, values are converted to and from
' MBF on the way. State shared across calls includes the lazily filled sin/cos tables, the reslt
' buffer that MATmul fills and MATputres empties, and g_LCIDProblem, which steers Chr and Asc. The
' module ends with SVG stroke-width rescaling and whole-file read/write helpers.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal

Module LibMath

#Region "Locale"
    ''' <summary>
    ''' Windows locale-information type codes kept for locale API calls. Nothing in this module
    ''' reads them.
    ''' </summary>
    Public Const LOCALE_ICALENDARTYPE As Long = &H1009
    Public Const LOCALE_ILANGUAGE As Long = &H1
    Public Const LOCALE_SLANGUAGE As Long = &H2
    Public Const LOCALE_SENGLANGUAGE As Long = &H1001
    Public Const LOCALE_SABBREVLANGNAME As Long = &H3
    Public Const LOCALE_SNATIVELANGNAME As Long = &H4
    Public Const LOCALE_ICOUNTRY As Long = &H5
    Public Const LOCALE_SCOUNTRY As Long = &H6
    Public Const LOCALE_SENGCOUNTRY As Long = &H1002
    Public Const LOCALE_SABBREVCTRYNAME As Long = &H7
    Public Const LOCALE_SNATIVECTRYNAME As Long = &H8
    Public Const LOCALE_SINTLSYMBOL As Long = &H15
    Public Const LOCALE_IDEFAULTLANGUAGE As Long = &H9
    Public Const LOCALE_IDEFAULTCOUNTRY As Long = &HA
    Public Const LOCALE_SYSTEM_DEFAULT = &H800

    Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer
    Declare Function GetSystemDefaultLCID Lib "kernel32" () As Integer
    Declare Function SetLocaleInfo Lib "kernel32" Alias "SetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String) As Integer

    ''' <summary>
    ''' When True, Chr and Asc switch to the byte-level Chr1/Asc1 conversions instead of the
    ''' runtime's own.
    ''' </summary>
    Public g_LCIDProblem As Boolean
    Public g_CurrentLCID As Integer
    Public Const C_DefaultLCID = 1033
#End Region

    'Pi Temel Degeri
    Public Const c_pi = 3.14159265358979
    'Radiant, Cinsinden 1 Grad
    Public Const c_rad = 0.017453292519943  'c_pi / 180
    'Grad, Cinsinden 1 Rad
    Public Const c_akt = 57.2957795130824   ' 180 / c_pi

#Region "CosSin Ring"
    ''' <summary>
    ''' Index d holds cos/sin of d whole degrees for d = 0..360, which is 361 entries. FnCos and
    ''' FnSin fill them on first use.
    ''' </summary>
    Private CosTable As Single()
    Private SinTable As Single()
    Private fOkPrepare As Boolean

    ''' <summary>
    ''' Fills both tables and raises fOkPrepare so FnCos/FnSin do not rebuild them. The Single loop
    ''' counter is converted to an array index each pass.
    ''' </summary>
    Public Sub PrepareCosSin()
        Dim i As Single

        ReDim CosTable(360)
        ReDim SinTable(360)
        For i = 0 To 360
            CosTable(i) = CSng(System.Math.Cos(i * c_rad))
            SinTable(i) = CSng(System.Math.Sin(i * c_rad))
        Next
        fOkPrepare = True
    End Sub
#End Region

    ''' <summary>
    ''' Scratch product written by MATmul and copied out, then cleared, by MATputres, so the two are
    ''' called as a pair.
    ''' </summary>
    Private reslt(,) As Single

    Public Const LOGPIXELSX As Short = 88
    Private Const POINTS_PER_INCH As Integer = 72

    ''' <summary>
    ''' Returns typographic points per screen pixel from the screen's logical horizontal DPI, for
    ''' example 72 / 96 = 0.75. The screen DC obtained for the query is released afterwards.
    ''' </summary>
    Public Function PointsPerPixel() As Double
        Dim Hdc As Integer
        Dim ScreenResolution As Integer

        Hdc = GetDC(0)
        ScreenResolution = GetDeviceCaps(Hdc, LOGPIXELSX)
        PointsPerPixel = POINTS_PER_INCH / ScreenResolution
        Call ReleaseDC(0, Hdc)
    End Function

    ''' <summary>
    ''' Offsets (xc, yc) by Dist along Angle, given in degrees. Angle 0 moves along +x and 90 along
    ''' +y, so (0,0), Dist 5, Angle 90 gives about (0, 5).
    ''' </summary>
    Public Sub PolarPoint(ByRef xc As Single, ByRef yc As Single, ByRef Dist As Single, ByRef Angle As Single, ByRef xNew As Single, ByRef yNew As Single)
        xNew = xc + FnCos(Angle) * Dist
        yNew = yc + FnSin(Angle) * Dist
    End Sub

    ''' <summary>
    ''' Splits the 4-byte Integer by memory position: bytes 0-1 go into soff and bytes 2-3 into
    ''' sseg, so on little-endian &amp;H00010002 gives soff=2 and sseg=1.
    ''' </summary>
    Public Sub mIntegers(ByRef lLong As Integer, ByRef sseg As Short, ByRef soff As Short)
        Call CopyMemory2(VarPtr(soff), VarPtr(lLong), 2)
        Call CopyMemory2(VarPtr(sseg), VarPtr(lLong) + 2, 2)
    End Sub

    ''' <summary>
    ''' Inverse of mIntegers: soff fills bytes 0-1 of mLong and sseg fills bytes 2-3.
    ''' </summary>
    Public Sub mLong(ByRef sseg As Short, ByRef soff As Short, ByRef mLong As Integer)
        Call CopyMemory2(VarPtr(mLong), VarPtr(soff), 2)
        Call CopyMemory2(VarPtr(mLong) + 2, VarPtr(sseg), 2)
    End Sub

    ''' <summary>
    ''' Copies the four bytes of myLong in memory order into a1..d1, so a1 gets the lowest-addressed
    ''' byte. Nothing is returned.
    ''' </summary>
    Public Function LongToBytes(ByRef myLong As Integer, ByRef a1 As Byte, ByRef b1 As Byte, ByRef c1 As Byte, ByRef d1 As Byte)
        Call CopyMemory(VarPtr(a1), VarPtr(myLong), 1)
        Call CopyMemory(VarPtr(b1), VarPtr(myLong) + 1, 1)
        Call CopyMemory(VarPtr(c1), VarPtr(myLong) + 2, 1)
        Call CopyMemory(VarPtr(d1), VarPtr(myLong) + 3, 1)
    End Function

    ''' <summary>
    ''' Returns an 8-char string, one char per byte of the Double. When MBF_Format is on, the value
    ''' is first converted to MBF. An error is skipped by Resume Next, so the string can come back
    ''' as filled up to the failing step.
    ''' </summary>
    Public Function Mkd(ByRef a2 As Double) As String
        Dim mbf As Double
        Dim strd As New VB6.FixedLengthString(8)
        On Error GoTo fail
        If MBF_Format Then
            Call CdIEEEtoMBF(a2, VarPtr(mbf))
            getDblBytes(mbf, strd.Value)
        Else
            getDblBytes(a2, strd.Value)
        End If
        Mkd = strd.Value
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Reads s1 as MBF bits and returns the IEEE value when MBF_Format is on; otherwise returns s1
    ''' unchanged.
    ''' </summary>
    Public Function IEEEs(ByRef s1 As Single) As Single
        'liefert IEEE4 aus SIngle, wenn nicht ok, result=0
        Dim sIEEE As Single
        On Error GoTo fail
        If MBF_Format Then
            Call CsMBFtoIEEE(VarPtr(s1), sIEEE)
            IEEEs = sIEEE
            Exit Function
        End If
        IEEEs = s1
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Writes the MBF form of sIEEE into sMBF when MBF_Format is on; otherwise a plain copy.
    ''' </summary>
    Public Sub getMBFs(ByRef sIEEE As Single, ByRef sMBF As Single)
        On Error GoTo fail
        If MBF_Format Then
            Call CsIEEEtoMBF(sIEEE, VarPtr(sMBF))
            Exit Sub
        End If
        sMBF = sIEEE
        Exit Sub
fail:
        Resume Next
    End Sub

    ''' <summary>
    ''' Double counterpart of IEEEs: reinterprets s1 as MBF and returns the IEEE value only when
    ''' MBF_Format is set.
    ''' </summary>
    Public Function IEEEd(ByRef s1 As Double) As Double
        Dim sIEEE As Double
        On Error GoTo fail
        If MBF_Format Then
            Call CdMBFtoIEEE(VarPtr(s1), sIEEE)
            IEEEd = sIEEE
            Exit Function
        End If
        IEEEd = s1
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Double counterpart of getMBFs, returned as a value rather than through a ByRef argument.
    ''' </summary>
    Public Function MBFd(ByRef s1 As Double) As Double
        Dim sMBF As Double
        On Error GoTo fail
        If MBF_Format Then
            Call CdIEEEtoMBF(s1, VarPtr(sMBF))
            MBFd = sMBF
            Exit Function
        End If
        MBFd = s1
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Single counterpart of Mkd: a 4-char byte string, converted to MBF first when MBF_Format is
    ''' set.
    ''' </summary>
    Public Function Mks(ByRef a2 As Single) As String
        Dim sng As Single
        Dim strS As New VB6.FixedLengthString(4)
        On Error GoTo fail
        If MBF_Format Then
            Call CsIEEEtoMBF(a2, VarPtr(sng))
            getSngBytes(sng, strS.Value)
        Else
            getSngBytes(a2, strS.Value)
        End If
        Mks = strS.Value
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Always packs the raw IEEE bytes of a2, ignoring MBF_Format. FnIEEE4 builds on it.
    ''' </summary>
    Public Function mIEEEs(ByRef a2 As Single) As String
        Dim strS As New VB6.FixedLengthString(4)
        On Error GoTo fail
        getSngBytes(a2, strS.Value)
        mIEEEs = strS.Value
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' 2-char string holding the Short's two bytes in memory order.
    ''' </summary>
    Public Function Mki(ByRef a2 As Short) As String
        Dim strb As New VB6.FixedLengthString(2)
        getIntBytes(a2, strb.Value)
        Mki = strb.Value
    End Function

    ''' <summary>
    ''' Emits the high half (sseg) first, then the low half. Example: &amp;H00010002 becomes bytes
    ''' 01 00 02 00. cvl reads this layout back.
    ''' </summary>
    Public Function Mkl(ByRef ml As Integer) As String
        Dim isseg, isoff As Short
        Call mIntegers(ml, isseg, isoff)
        Mkl = Mki(isseg) & Mki(isoff)
    End Function

    ''' <summary>
    ''' Reads the first two chars of s1 as the bytes of a Short.
    ''' </summary>
    Public Function cvi(ByRef s1 As String) As Short
        Dim sInt As Short
        Call setIntBytes(s1, sInt)
        cvi = sInt
    End Function

    ''' <summary>
    ''' Inverse of Mkl: chars 1-2 become the high half and chars 3-4 the low half of the result.
    ''' </summary>
    Public Function cvl(ByRef s1 As String) As Integer
        Dim iseg, isoff As Short, sng As Integer
        iseg = cvi(Mid(s1, 1, 2))
        isoff = cvi(Mid(s1, 3, 2))
        Call mLong(iseg, isoff, sng)
        cvl = sng
    End Function

    'This Function Rotates The String Before Conversion ('80)
    Public Function cvlR(ByRef s1 As String) As Integer
        Dim iseg, isoff As Short, sng As Integer
        iseg = cvi(Mid(s1, 3, 2))
        isoff = cvi(Mid(s1, 1, 2))
        Call mLong(iseg, isoff, sng)
        cvlR = sng
    End Function

    'This Function Rotates The Integer after conversion  ('80)
    Public Function MklR(ByRef ml As Integer) As String
        Dim isseg, isoff As Short
        Call mIntegers(ml, isseg, isoff)
        MklR = Mki(isoff) & Mki(isseg)
    End Function

    ''' <summary>
    ''' Inverse of Mks: the first four chars become Single bytes, converted from MBF when MBF_Format
    ''' is set.
    ''' </summary>
    Public Function cvs(ByRef s1 As String) As Single
        Dim sIEEE, sg As Single
        On Error GoTo fail
        If MBF_Format Then
            Call setSngBytes(s1, sg)
            Call CsMBFtoIEEE(VarPtr(sg), sIEEE)
        Else
            Call setSngBytes(s1, sIEEE)
        End If
        cvs = sIEEE
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Inverse of Mkd for eight chars.
    ''' </summary>
    Public Function cvd(ByRef s1 As String) As Double
        Dim ddIEEE, dd As Double
        On Error GoTo fail
        If MBF_Format Then
            Call setDblBytes(s1, dd)
            Call CdMBFtoIEEE(VarPtr(dd), ddIEEE)
        Else
            Call setDblBytes(s1, ddIEEE)
        End If
        cvd = ddIEEE
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Conversion that swallows errors: an unconvertible var1 leaves ldd at 0, so 0 is returned.
    ''' </summary>
    Public Function CDblx(ByRef var1 As Object) As Double
        Dim ldd As Double
        On Error GoTo fail
        ldd = CDbl(var1)
        CDblx = ldd
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Keeps the low 16 bits and reads them as signed. Example: 40000 → 40000 − 65536 = −25536;
    ''' 70000 → 4464.
    ''' </summary>
    Public Function LongToInteger(ByRef X As Integer) As Short
        Dim Wert As Integer
        Wert = X And &HFFFF
        If Wert > 32767 Then
            Wert = Wert - 65536
        End If
        LongToInteger = CShort(Wert)
    End Function

    ''' <summary>
    ''' Error-swallowing CInt: an unconvertible value gives 0. CInt rounds halves to even, so 2.5 →
    ''' 2.
    ''' </summary>
    Public Function CLngX(ByRef var1 As Object) As Integer
        Dim lng As Integer
        On Error GoTo fail
        lng = CInt(var1)
        CLngX = lng
        Exit Function
fail:
        Resume Next
    End Function


    ''' <summary>
    ''' Error-swallowing CSng; failures give 0.
    ''' </summary>
    Public Function CSngX(ByRef var1 As Object) As Single
        Dim lng As Single
        On Error GoTo fail
        lng = CSng(var1)
        CSngX = lng
        Exit Function
fail:
        Resume Next
    End Function


    ''' <summary>
    ''' Error-swallowing CShort; out-of-range or non-numeric input gives 0.
    ''' </summary>
    Public Function CIntX(ByRef var1 As Object) As Short
        Dim lng As Short
        On Error GoTo fail
        lng = CShort(var1)
        CIntX = lng
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Formats nbr with exactly as many decimals as its shortest text form from Fnstd has. Example:
    ''' 1234.5 → "1234.5" has 1 decimal, giving "1,234.5".
    ''' </summary>
    Public Function sFormatDblAnyAkr(ByRef nbr As Double) As String
        Dim s As String, akribeia As Single
        s = Fnstd(nbr)
        akribeia = InStr(s, ".")
        If akribeia = 0 Then
            akribeia = 0
        Else
            akribeia = Len(s) - akribeia
        End If
        sFormatDblAnyAkr = sFormatDbl(nbr, akribeia)
    End Function

    ''' <summary>
    ''' Function wrapper around FormatDbl that returns the text.
    ''' </summary>
    Public Function sFormatDbl(ByRef nbr As Double, ByRef akrib As Single) As String
        Call FormatDbl(nbr, akrib, sFormatDbl)
    End Function

    ''' <summary>
    ''' Zero gives a single space. Otherwise the pattern "##,##0" plus akrib zeros is used, with
    ''' thousands grouping and a leading minus for negatives. Example: 1234.567 with akrib 2 →
    ''' "1,234.57".
    ''' </summary>
    Public Sub FormatDbl(ByRef nbr As Double, ByRef akrib As Single, ByRef sTxt As String)
        Dim strng As String
        If nbr = 0 Then
            sTxt = " "
        Else
            strng = "##,##0" & IIf(akrib > 0, "." & New String("0"c, CInt(akrib)), Nothing)
            sTxt = VB6.Format(nbr, strng & ";-" & strng & "; ")
        End If
    End Sub

    ''' <summary>
    ''' Same as FormatDbl but without thousands grouping, so 1234.567 with akrib 2 → "1234.57".
    ''' </summary>
    Public Sub UnFormatDbl(ByRef nbr As Double, ByRef akrib As Single, ByRef sTxt As String)
        Dim strng As String
        If nbr = 0 Then
            sTxt = " "
        Else
            strng = "##0" & IIf(akrib > 0, "." & New String("0"c, CInt(akrib)), Nothing)
            sTxt = VB6.Format(nbr, strng & ";-" & strng & "; ")
        End If
    End Sub

    ''' <summary>
    ''' Always writes MBF bytes, whatever MBF_Format is. getDblBytes assigns the function's own
    ''' return variable directly.
    ''' </summary>
    Public Function MBFMkd(ByRef a As Double) As String
        Dim mbf As Double
        On Error GoTo fail
        Call CdIEEEtoMBF(a, VarPtr(mbf))
        getDblBytes(mbf, MBFMkd)
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Single counterpart of MBFMkd: always the 4-byte MBF form.
    ''' </summary>
    Public Function MBFMks(ByRef a As Single) As String
        Dim mbf As Single
        On Error GoTo fail
        Call CsIEEEtoMBF(a, VarPtr(mbf))
        getSngBytes(mbf, MBFMks)
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Late-bound swap. BigSmallSng and SwapSingle route Single values through it.
    ''' </summary>
    Public Sub Swap(ByRef a As Object, ByRef B As Object)
        Dim tmp As Object
        tmp = B
        B = a
        a = tmp
    End Sub

    Public Sub SwapBool(ByRef a As Boolean, ByRef B As Boolean)
        Dim tmp As Boolean
        tmp = B
        B = a
        a = tmp
    End Sub

    Public Sub SwapSng(ByRef a As Single, ByRef B As Single)
        Dim tmp As Single
        tmp = B
        B = a
        a = tmp
    End Sub

    Public Sub SwapLng(ByRef a As Integer, ByRef B As Integer)
        Dim tmp As Integer
        tmp = B
        B = a
        a = tmp
    End Sub

    Public Sub SwapInt(ByRef a As Short, ByRef B As Short)
        Dim tmp As Short
        tmp = B
        B = a
        a = tmp
    End Sub

    'Runden Einer Feldgrosse Mit Akrivac
    Public Sub strogilS(ByRef bs As Single, ByRef akr1 As Single)
        Dim b As Single
        If bs <= 0 Then
            Exit Sub
        End If
        If akr1 <> 0 Then
            b = CSng(System.Math.Pow(10, akr1))
            bs = bs * b
            strogS(bs)
            bs = bs / b
        Else
            strogS(bs)
        End If
    End Sub

    'Rundet den Wert S Ab (z.B. Bei 0.8 nd 2.5 Auf 3)
    Public Sub strogS(ByRef K As Single)
        Dim C As Short
        Dim M As Single
        If K <= 0 Then Exit Sub

        C = CShort(Int(K - Int(K) + 0.5))
        M = Int(K)
        K = M + C
    End Sub

    'Rundet den Wert K Ab (z.B. Bei 0.8 nd 2.5 Auf 3)
    Public Sub Strog(ByRef K As Double)
        Dim C As Short
        Dim sign As Double
        sign = System.Math.Sign(K)
        K = K * sign
        C = CShort(Int(K - Int(K) + 0.5))
        K = Int(K) + C
        K = K * sign
    End Sub

    ''' <summary>
    ''' Rounds to akrv1 decimals for any sign. A negative akrv1 rounds to tens or hundreds: 1234
    ''' with −2 → 12.34 → 12 → 1200.
    ''' </summary>
    Public Sub Strogil(ByRef bs As Double, ByRef akrv1 As Single)
        Dim b As Double, sign As Double
        sign = System.Math.Sign(bs)
        bs = bs * sign
        If akrv1 <> 0 Then
            b = System.Math.Pow(10, akrv1)
            bs = bs * b
            Strog(bs)
            bs = bs / b
        Else
            Strog(bs)
        End If
        bs = bs * sign
    End Sub

    'Nur Fur Positive Zahlen
    Public Sub StrogilUp(ByRef bs As Double, ByRef akrv1 As Single)
        Dim b As Double
        If bs <= 0 Then
            Exit Sub
        End If
        If akrv1 <> 0 Then
            b = System.Math.Pow(10, akrv1)
            bs = bs * b
            StrogUp(bs)
            bs = bs / b
        Else
            StrogUp(bs)
        End If
    End Sub

    ''' <summary>
    ''' Ceiling for positive K: 2.1 → 3, while 2.0 stays 2.
    ''' </summary>
    Public Sub StrogUp(ByRef K As Double)
        If K <= 0 Then Exit Sub

        'Strogxomenos Upwards
        If K > Int(K) Then K = Int(K) + 1
    End Sub

    ''' <summary>
    ''' Returns K unchanged unless its fractional part is within 1e-6 of zero. Only in that case is
    ''' the K &gt; Int(K) bump applied.
    ''' </summary>
    Public Function StrogUpS(ByRef K As Single) As Single
        Dim b As Single
        StrogUpS = K
        If K <= 0 Then Exit Function

        'Strogxomenos Upwards
        b = K - Int(K)
        If FnzeroD(b) = 0 Then
            If K > Int(K) Then StrogUpS = Int(K) + 1
        End If
    End Function


    ''' <summary>
    ''' Clamps to ±32767 so the value fits a Short.
    ''' </summary>
    Public Function FnInteger(ByRef x1 As Single) As Single
        Dim x As Single
        x = x1
        If x > 32767 Then x = 32767
        If x < -32767 Then x = -32767
        FnInteger = x
    End Function

    ''' <summary>
    ''' Returns 1 when (x0, y0) lies inside the rectangle with corners (x1, y1) and (x2, y2), edges
    ''' included, and 0 otherwise. The corners may come in any order because BigSmallInt sorts each
    ''' axis.
    ''' </summary>
    Public Function FnrInt(ByRef x0 As Short, ByRef y0 As Short, ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short) As Single
        Dim bigx As Short, smallx As Short
        Dim bigy As Short, smally As Short
        FnrInt = 0
        Call BigSmallInt(x1, x2, bigx, smallx)
        Call BigSmallInt(y1, y2, bigy, smally)
        If x0 >= smallx And x0 <= bigx Then
            If y0 >= smally And y0 <= bigy Then
                FnrInt = 1
            End If
        End If
    End Function


    ''' <summary>
    ''' Integer version of FnrInt, with corners in any order.
    ''' </summary>
    Public Function FnrLong(ByRef x0 As Integer, ByRef y0 As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer) As Single
        Dim bigx As Integer, smallx As Integer
        Dim bigy As Integer, smally As Integer
        FnrLong = 0
        Call BigSmallLong(x1, x2, bigx, smallx)
        Call BigSmallLong(y1, y2, bigy, smally)
        If x0 >= smallx And x0 <= bigx Then
            If y0 >= smally And y0 <= bigy Then
                FnrLong = 1
            End If
        End If
    End Function


    ''' <summary>
    ''' Single version of FnrInt, with corners in any order.
    ''' </summary>
    Public Function FnrSingle(ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single) As Single
        Dim bigx As Single, smallx As Single
        Dim bigy As Single, smally As Single

        FnrSingle = 0
        Call BigSmallSingle(x1, x2, bigx, smallx)
        Call BigSmallSingle(y1, y2, bigy, smally)
        If x0 >= smallx And x0 <= bigx Then
            If y0 >= smally And y0 <= bigy Then
                FnrSingle = 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Like FnrInt but with no sorting, so x1 ≤ x2 and y1 ≤ y2 are needed; otherwise the result is
    ''' 0.
    ''' </summary>
    Public Function FnrInt1(ByRef x0 As Short, ByRef y0 As Short, ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short) As Single
        FnrInt1 = 0
        If x0 >= x1 And x0 <= x2 Then
            If y0 >= y1 And y0 <= y2 Then
                FnrInt1 = 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Integer version of FnrInt1; the corners must already be ordered.
    ''' </summary>
    Public Function FnrLong1(ByRef x0 As Integer, ByRef y0 As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer) As Single
        FnrLong1 = 0
        If x0 >= x1 And x0 <= x2 Then
            If y0 >= y1 And y0 <= y2 Then
                FnrLong1 = 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Late-bound comparison of Object arguments, expecting ordered corners like FnrInt1.
    ''' </summary>
    Public Function FnrSingle1(ByRef x0 As Object, ByRef y0 As Object, ByRef x1 As Object, ByRef y1 As Object, ByRef x2 As Object, ByRef y2 As Object) As Single
        FnrSingle1 = 0
        If (x0 >= x1) And (x0 <= x2) And (y0 >= y1) And (y0 <= y2) Then FnrSingle1 = 1
    End Function

    ''' <summary>
    ''' Arcsine in degrees via atan(a/√(1−a²)). Example: 0.5 → 0.577 → 30. Exactly ±1 gives ±90 so
    ''' the square root never sees 0, and |a| &gt; 1 gives 0.
    ''' </summary>
    Public Function FnArcsin(ByRef a As Single) As Single
        Dim B As Single
        If (a = 1) Or (a = -1) Then
            B = a * 90
        ElseIf System.Math.Abs(a) < 1 Then
            B = CSng(a / System.Math.Sqrt(1 - (a ^ 2)))
            B = FnArcTan(B)
        Else
            B = 0
        End If
        FnArcsin = B
    End Function

    ''' <summary>
    ''' Floor-based remainder, so the result takes the sign of B: −7 mod 3 → Int(−2.33) = −3 → −7 +
    ''' 9 = 2. A zero divisor returns 0.
    ''' </summary>
    Public Function FnModulo(ByRef a As Single, ByRef B As Single) As Single
        Dim a1, b1, C, d As Single

        FnModulo = 0
        a1 = a
        b1 = B
        If b1 = 0 Then
            FnModulo = 0
        Else
            d = Int(a1 / b1)
            C = a1 - d * b1
            FnModulo = C
        End If
    End Function

    Public Sub ArcSin(ByRef a As Single, ByRef thet As Single)

        thet = FnArcsin(a)
    End Sub

    ''' <summary>
    ''' Orders each axis so xx1 ≤ xx2 and yy1 ≤ yy2, using Object temporaries through Swap.
    ''' </summary>
    Public Sub SwapSingle(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single)
        Dim tmp As Object
        Dim tmp1 As Object

        'Wandelt Dell In 2 Singles Ein, Nach xx1<xx2 Bzw. yy1<yy2
        If xx1 > xx2 Then
            tmp = xx1
            tmp1 = xx2
            Swap(tmp, tmp1)
            xx2 = CSng(tmp1)
            xx1 = CSng(tmp)
        End If
        If yy1 > yy2 Then
            tmp1 = yy1
            tmp = yy2
            Swap(tmp1, tmp)
            yy2 = CSng(tmp)
            yy1 = CSng(tmp1)
        End If
    End Sub

    ''' <summary>
    ''' Integer version of SwapSingle, which swaps directly with SwapLng.
    ''' </summary>
    Public Sub SwapLong(ByRef xx1 As Integer, ByRef yy1 As Integer, ByRef xx2 As Integer, ByRef yy2 As Integer)
        'Wandelt Dell In 2 Singles Ein, Nach xx1<xx2 Bzw. yy1<yy2
        If xx1 > xx2 Then
            Call SwapLng(xx1, xx2)
        End If
        If yy1 > yy2 Then
            Call SwapLng(yy1, yy2)
        End If
    End Sub

    Public Sub SwapInteger(ByRef xx1 As Short, ByRef yy1 As Short, ByRef xx2 As Short, ByRef yy2 As Short)
        If xx1 > xx2 Then Call SwapInt(xx1, xx2)
        If yy1 > yy2 Then Call SwapInt(yy1, yy2)
    End Sub

    ''' <summary>
    ''' bigx receives the larger and smallx the smaller of x1 and x2; equal inputs are copied as
    ''' given.
    ''' </summary>
    Public Sub BigSmallInt(ByRef x1 As Short, ByRef x2 As Short, ByRef bigx As Short, ByRef smallx As Short)
        bigx = x1
        smallx = x2
        If x1 < x2 Then
            Call SwapInt(bigx, smallx)
        End If
    End Sub

    Public Sub BigSmallLong(ByRef x1 As Integer, ByRef x2 As Integer, ByRef bigx As Integer, ByRef smallx As Integer)
        bigx = x1
        smallx = x2
        If x1 < x2 Then
            Call SwapLng(bigx, smallx)
        End If
    End Sub

    Public Sub BigSmallSingle(ByRef x1 As Single, ByRef x2 As Single, ByRef bigx As Single, ByRef smallx As Single)
        bigx = x1
        smallx = x2
        If x1 < x2 Then
            Call SwapSng(bigx, smallx)
        End If
    End Sub

    ''' <summary>
    ''' Clamps (x0, y0) onto the rectangle, with corners in any order. Example: x0 = 15 with x
    ''' between 0 and 10 → 10.
    ''' </summary>
    Public Sub IntInRange(ByRef x0 As Short, ByRef y0 As Short, ByRef x1 As Short, ByRef y1 As Short, ByRef x2 As Short, ByRef y2 As Short)
        'Testet Ob Punkt X0 Y0 Ausserhalb Des Rechteck X1 Y1 X2 Y2 Liegt.
        'Wenn Ja, Korrigiert Es Auf Die Naheste Seite
        Dim bigy As Short, smally As Short, bigx As Short, smallx As Short
        Call BigSmallInt(x1, x2, bigx, smallx)
        Call BigSmallInt(y1, y2, bigy, smally)
        If x0 < smallx Then x0 = smallx
        If x0 > bigx Then x0 = bigx
        If y0 < smally Then y0 = smally
        If y0 > bigy Then y0 = bigy
    End Sub

    Public Sub LongInRange(ByRef x0 As Integer, ByRef y0 As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer)
        'Testet Ob Punkt X0 Y0 Ausserhalb Des Rechteck X1 Y1 X2 Y2 Liegt.
        'Wenn Ja, Korrigiert Es Auf Die Naheste Seite
        Dim bigy As Integer, smally As Integer, bigx As Integer, smallx As Integer
        Call BigSmallLong(x1, x2, bigx, smallx)
        Call BigSmallLong(y1, y2, bigy, smally)
        If x0 < smallx Then x0 = smallx
        If x0 > bigx Then x0 = bigx
        If y0 < smally Then y0 = smally
        If y0 > bigy Then y0 = bigy
    End Sub

    Public Sub BigSmallLng(ByRef x1 As Integer, ByRef x2 As Integer, ByRef bigx As Integer, ByRef smallx As Integer)
        bigx = x1
        smallx = x2
        If x1 < x2 Then
            Call SwapLng(bigx, smallx)
        End If
    End Sub

    ''' <summary>
    ''' Same clamp as LongInRange, reached through BigSmallLng.
    ''' </summary>
    Public Sub LngInRange(ByRef x0 As Integer, ByRef y0 As Integer, ByRef x1 As Integer, ByRef y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer)
        'Testet Ob Punkt X0 Y0 Ausserhalb Des Rechteck X1 Y1 X2 Y2 Liegt.
        'Wenn Ja, Korrigiert Es Auf Die Naheste Seite
        Dim bigy As Integer, smally As Integer, bigx As Integer, smallx As Integer
        Call BigSmallLng(x1, x2, bigx, smallx)
        Call BigSmallLng(y1, y2, bigy, smally)
        If x0 < smallx Then x0 = smallx
        If x0 > bigx Then x0 = bigx
        If y0 < smally Then y0 = smally
        If y0 > bigy Then y0 = bigy
    End Sub

    ''' <summary>
    ''' Same result as BigSmallSingle but swaps through the Object-based Swap.
    ''' </summary>
    Public Sub BigSmallSng(ByRef x1 As Single, ByRef x2 As Single, ByRef bigx As Single, ByRef smallx As Single)
        bigx = x1
        smallx = x2
        If x1 < x2 Then
            Call Swap(bigx, smallx)
        End If
    End Sub

    ''' <summary>
    ''' Saves the original point so that, after clamping, a change shows the point was outside.
    ''' </summary>
    Public Function SngInRange(ByRef x0 As Single, ByRef y0 As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single) As Boolean
        'Testet Ob Punkt X0 Y0 Ausserhalb Des Rechteck X1 Y1 X2 Y2 Liegt.
        'Wenn Ja, Korrigiert Es Auf Die Naheste Seite
        Dim bigy As Single, smally As Single, bigx As Single, smallx As Single, x As Single, y As Single
        x = x0
        y = y0
        Call BigSmallSng(x1, x2, bigx, smallx)
        Call BigSmallSng(y1, y2, bigy, smally)
        If x0 < smallx Then x0 = smallx
        If x0 > bigx Then x0 = bigx
        If y0 < smally Then y0 = smally
        If y0 > bigy Then y0 = bigy
        'True Wenn War Ausserhalb, False Wenn Innen
        If x <> x0 Or y <> y0 Then SngInRange = True
    End Function

    ''' <summary>
    ''' Rounds through CShort on the fraction, which rounds halves to even. 2.5 → CShort(0.5) = 0 →
    ''' 2, 2.6 → 3, −2.6 → −3.
    ''' </summary>
    Public Sub SinglStrog(ByRef K As Single)
        'Strogxomenos Ton K
        Dim C As Short, sign As Single
        On Error GoTo fail
        sign = System.Math.Sign(K)
        K = K * sign
        C = CShort(K - Int(K))
        K = Int(K) + C
        K = K * sign
        Exit Sub
fail:
        Resume Next
    End Sub

    ''' <summary>
    ''' Rounds bs to akr decimals via SinglStrog, keeping the sign; an exact half at the last digit
    ''' rounds to even.
    ''' </summary>
    Public Sub SinglStrogil(ByRef bs As Single, ByRef akr As Single)
        'Strogxomenos Ton bs Kata Akrivis
        On Error GoTo fail
        Dim b As Single, sign As Single
        sign = System.Math.Sign(bs)
        bs = bs * sign
        If akr <> 0 Then
            b = CSng(System.Math.Pow(10, akr))
            bs = bs * b
            SinglStrog(bs)
            bs = bs / b
        Else
            SinglStrog(bs)
        End If
        bs = bs * sign
        Exit Sub
fail:
        Resume Next
    End Sub

    ''' <summary>
    ''' Str gives positives a leading space, which Mid removes. Values below 1 get a "0" prefix: 0.5
    ''' → " .5" → "0.5". Negatives keep Str's output and zero becomes a single space.
    ''' </summary>
    Public Function Fnst(ByRef a As Single) As String
        Dim s, S1 As String
        If a > 0 Then
            S1 = Str(a)
            s = Mid(S1, 2, Len(S1) - 1)
            If a < 1 Then s = Chr(48) & Mid(S1, 2, Len(S1) - 1)
        ElseIf a <> 0 Then
            s = Str(a)
        Else
            s = Space(1)
        End If
        S1 = Nothing
        Fnst = s
    End Function

    ''' <summary>
    ''' Double version of Fnst with the same handling of space, zero and leading "0".
    ''' </summary>
    Public Function Fnstd(ByRef a As Double) As String
        Dim s, S1 As String
        If a > 0 Then
            S1 = Str(a)
            s = Mid(S1, 2, Len(S1) - 1)
            If a < 1 Then s = Chr(48) & Mid(S1, 2, Len(S1) - 1)
        ElseIf a <> 0 Then
            s = Str(a)
        Else
            s = Space(1)
        End If
        S1 = Nothing
        Fnstd = s
    End Function

    ''' <summary>
    ''' Reads a Short as unsigned 16-bit: −1 → 65535, −32768 → 32768.
    ''' </summary>
    Public Function Fnr(ByRef int1 As Short) As Single
        If int1 < 0 Then
            Fnr = 65536 + int1
        Else
            Fnr = int1
        End If
    End Function

    ''' <summary>
    ''' Inverse of Fnr for 0..65535: 65535 → −1. Values above 65535 still overflow in CShort.
    ''' </summary>
    Public Function Fni(ByRef X As Single) As Short
        If X > 32767 Then
            Fni = CShort(X - 65536)
        Else
            Fni = CShort(X)
        End If
    End Function

    ''' <summary>
    ''' Fnst with a zero shown as "0" instead of a space.
    ''' </summary>
    Public Function Fnst0(ByRef a As Single) As String
        Dim s8 As String
        s8 = Fnst(a)
        If s8 = " " Then s8 = "0"
        Fnst0 = s8
    End Function

    Public Function Fnsti(ByRef a As Short) As String
        Dim s8 As String, b1 As Single
        b1 = a
        s8 = Fnst0(b1)
        Fnsti = s8
    End Function

    ''' <summary>
    ''' Returns 0 for empty text, for text containing uppercase "D" or "E", and for non-numeric
    ''' text. Otherwise Val's result is cut to Single. Errors are skipped, leaving 0.
    ''' </summary>
    Public Function FnDEval(ByRef h1 As String) As Single
        Dim iD, iE As Single
        Dim d1 As Double
        On Error GoTo fail
        FnDEval = 0
        If Len(h1) = 0 Then Exit Function
        iD = InStr(h1, "D")
        iE = InStr(h1, "E")
        If iD <> 0 Or iE <> 0 Then Exit Function

        If IsNumeric(h1) Then
            d1 = Val(h1)
            FnDEval = d1
        End If
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Like FnDEval, but text with "D" or "E" returns −1 so callers can tell it apart from 0 or
    ''' non-numeric text, which return 0.
    ''' </summary>
    Public Function FnVal(ByRef h1 As String) As Single
        Dim iD, iE As Single
        Dim d1 As Double
        On Error GoTo fail
        FnVal = 0
        If Len(h1) = 0 Then Exit Function
        iD = InStr(h1, "D")
        iE = InStr(h1, "E")
        If iD <> 0 Or iE <> 0 Then
            FnVal = -1
            Exit Function
        End If

        If IsNumeric(h1) Then
            d1 = Val(h1)
            FnVal = d1
        End If
        Exit Function
fail:
        Resume Next
    End Function

    ''' <summary>
    ''' Whole degrees 0..360 come from the table, so 90 gives the stored Single rather than exactly
    ''' 0. Other angles, including negative ones, are computed directly.
    ''' </summary>
    Public Function FnCos(ByRef a As Single) As Single
        If Not fOkPrepare Then PrepareCosSin()
        If Int(a) = a And a <= 360 And a >= 0 Then
            FnCos = CosTable(CInt(a))
        Else
            FnCos = CSng(System.Math.Cos(a * c_rad))
        End If
    End Function

    ''' <summary>
    ''' Sine counterpart of FnCos with the same table rule.
    ''' </summary>
    Public Function FnSin(ByRef a As Single) As Single
        If Not fOkPrepare Then PrepareCosSin()
        If Int(a) = a And a <= 360 And a >= 0 Then
            FnSin = SinTable(CInt(a))
        Else
            FnSin = CSng(System.Math.Sin(a * c_rad))
        End If
    End Function


    ''' <summary>
    ''' Arctangent in degrees: 1 → 45.
    ''' </summary>
    Public Function FnArcTan(ByRef a As Single) As Single
        FnArcTan = CSng(System.Math.Atan(a) * c_akt)
    End Function


    ''' <summary>
    ''' Packs two Singles into 8 chars. The MBF path writes each Mks result into a pre-sized buffer
    ''' through the same ptr. The IEEE path copies the raw bytes to offsets 0 and 4 and converts
    ''' them with StrConv.
    ''' </summary>
    Public Function FnMks2(ByRef a1 As Single, ByRef a2 As Single) As String
        If MBF_Format Then
            Dim out As String, ptr As Integer
            out = Space(8)
            ptr = StrPtr(out)
            AppendStrC(StrPtr(Mks(a1)), ptr)
            AppendStrC(StrPtr(Mks(a2)), ptr)
            FnMks2 = out
        Else
            Dim ttt(7) As Byte
            Dim ptr As Integer
            ptr = VarPtr(ttt, 0)
            CopyMemory4(ptr, VarPtr(a1), 4)
            CopyMemory4(ptr + 4, VarPtr(a2), 4)
            FnMks2 = StrConv(ttt, Vb6StrConv.vbUnicode)
        End If
    End Function

    ''' <summary>
    ''' Three-value form of FnMks2: 12 chars at offsets 0, 4 and 8.
    ''' </summary>
    Public Function FnMks3(ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single) As String
        If MBF_Format Then
            Dim out As String, ptr As Integer
            out = Space(12)
            ptr = StrPtr(out)
            AppendStrC(StrPtr(Mks(a1)), ptr)
            AppendStrC(StrPtr(Mks(a2)), ptr)
            AppendStrC(StrPtr(Mks(a3)), ptr)
            FnMks3 = out
        Else
            Dim ttt(11) As Byte
            Dim ptr As Integer
            ptr = VarPtr(ttt, 0)
            CopyMemory4(ptr, VarPtr(a1), 4)
            CopyMemory4(ptr + 4, VarPtr(a2), 4)
            CopyMemory4(ptr + 8, VarPtr(a3), 4)
            FnMks3 = StrConv(ttt, Vb6StrConv.vbUnicode)
        End If
    End Function

    ''' <summary>
    ''' Four-value form: 16 chars at offsets 0, 4, 8 and 12.
    ''' </summary>
    Public Function FnMks4(ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single, ByRef a4 As Single) As String
        If MBF_Format Then
            Dim out As String, ptr As Integer
            out = Space(16)
            ptr = StrPtr(out)
            AppendStrC(StrPtr(Mks(a1)), ptr)
            AppendStrC(StrPtr(Mks(a2)), ptr)
            AppendStrC(StrPtr(Mks(a3)), ptr)
            AppendStrC(StrPtr(Mks(a4)), ptr)
            FnMks4 = out
        Else
            Dim ttt(15) As Byte
            Dim ptr As Integer
            ptr = VarPtr(ttt, 0)
            CopyMemory4(ptr, VarPtr(a1), 4)
            CopyMemory4(ptr + 4, VarPtr(a2), 4)
            CopyMemory4(ptr + 8, VarPtr(a3), 4)
            CopyMemory4(ptr + 12, VarPtr(a4), 4)
            FnMks4 = StrConv(ttt, Vb6StrConv.vbUnicode)
        End If
    End Function

    ''' <summary>
    ''' Five-value form: 20 chars.
    ''' </summary>
    Public Function FnMks5(ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single, ByRef a4 As Single, ByRef a5 As Single) As String
        If MBF_Format Then
            Dim out As String, ptr As Integer
            out = Space(20)
            ptr = StrPtr(out)
            AppendStrC(StrPtr(Mks(a1)), ptr)
            AppendStrC(StrPtr(Mks(a2)), ptr)
            AppendStrC(StrPtr(Mks(a3)), ptr)
            AppendStrC(StrPtr(Mks(a4)), ptr)
            AppendStrC(StrPtr(Mks(a5)), ptr)
            FnMks5 = out
        Else
            Dim ttt(19) As Byte
            Dim ptr As Integer
            ptr = VarPtr(ttt, 0)
            CopyMemory4(ptr, VarPtr(a1), 4)
            CopyMemory4(ptr + 4, VarPtr(a2), 4)
            CopyMemory4(ptr + 8, VarPtr(a3), 4)
            CopyMemory4(ptr + 12, VarPtr(a4), 4)
            CopyMemory4(ptr + 16, VarPtr(a5), 4)
            FnMks5 = StrConv(ttt, Vb6StrConv.vbUnicode)
        End If
    End Function

    ''' <summary>
    ''' Six-value form: 24 chars at 4-byte steps up to offset 20.
    ''' </summary>
    Public Function FnMks6(ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single, ByRef a4 As Single, ByRef a5 As Single, ByRef a6 As Single) As String
        If MBF_Format Then
            Dim out As String, ptr As Integer
            out = Space(24)
            ptr = StrPtr(out)
            AppendStrC(StrPtr(Mks(a1)), ptr)
            AppendStrC(StrPtr(Mks(a2)), ptr)
            AppendStrC(StrPtr(Mks(a3)), ptr)
            AppendStrC(StrPtr(Mks(a4)), ptr)
            AppendStrC(StrPtr(Mks(a5)), ptr)
            AppendStrC(StrPtr(Mks(a6)), ptr)
            FnMks6 = out
        Else
            Dim ttt(23) As Byte
            Dim ptr As Integer
            ptr = VarPtr(ttt, 0)
            CopyMemory4(ptr, VarPtr(a1), 4)
            CopyMemory4(ptr + 4, VarPtr(a2), 4)
            CopyMemory4(ptr + 8, VarPtr(a3), 4)
            CopyMemory4(ptr + 12, VarPtr(a4), 4)
            CopyMemory4(ptr + 16, VarPtr(a5), 4)
            CopyMemory4(ptr + 20, VarPtr(a6), 4)
            FnMks6 = StrConv(ttt, Vb6StrConv.vbUnicode)
        End If
    End Function

    ''' <summary>
    ''' Always IEEE bytes: four mIEEEs results written into a 16-char buffer, whatever MBF_Format is
    ''' set to.
    ''' </summary>
    Public Function FnIEEE4(ByRef a1 As Single, ByRef a2 As Single, ByRef a3 As Single, ByRef a4 As Single) As String
        Dim out As String, ptr As Integer
        out = Space(16)
        ptr = StrPtr(out)
        AppendStrC(StrPtr(mIEEEs(a1)), ptr)
        AppendStrC(StrPtr(mIEEEs(a2)), ptr)
        AppendStrC(StrPtr(mIEEEs(a3)), ptr)
        AppendStrC(StrPtr(mIEEEs(a4)), ptr)
        FnIEEE4 = out
    End Function

    ''' <summary>
    ''' Returns 1 when |a| &lt; 1e-4. The family below differs only in tolerance: D 1e-6, M 1e-3, S
    ''' 1e-5.
    ''' </summary>
    Public Function Fnzero(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.0001 Then
            Fnzero = 1
        Else
            Fnzero = 0
        End If
    End Function

    Public Function FnzeroD(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.000001 Then
            FnzeroD = 1
        Else
            FnzeroD = 0
        End If
    End Function

    Public Function FnzeroM(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.001 Then
            FnzeroM = 1
        Else
            FnzeroM = 0
        End If
    End Function

    Public Function FnzeroS(ByRef a As Single) As Single
        If System.Math.Abs(a) < 0.00001 Then
            FnzeroS = 1
        Else
            FnzeroS = 0
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when both coordinate differences are under 0.001 through FnzeroM. (0, 0) and
    ''' (0.0005, 0) match; (0.002, 0) does not.
    ''' </summary>
    Public Function FnSamePointM(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Single
        'Testet Ob (Naherungsweise) Xa1=Xb1 Und Ya1=Yb1
        'Result= 1 Falls Ureka
        'Result= 0 Falls Oxi (!!)
        Dim tmpd As Single
        Dim d1 As Boolean
        tmpd = xa1 - xb1
        d1 = (FnzeroM(tmpd) = 1)
        tmpd = ya1 - yb1
        If d1 And (FnzeroM(tmpd) = 1) Then
            FnSamePointM = 1
        Else
            FnSamePointM = 0
        End If
    End Function

    ''' <summary>
    ''' Same as FnSamePointM with the tighter 1e-4 tolerance of Fnzero.
    ''' </summary>
    Public Function FnSamePoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Single
        'Testet Ob (Naherungsweise) Xa1=Xb1 Und Ya1=Yb1
        'Result= 1 Falls Ureka
        'Result= 0 Falls Oxi (!!)
        Dim tmpd As Single
        Dim d1 As Boolean
        tmpd = xa1 - xb1
        d1 = (Fnzero(tmpd) = 1)
        tmpd = ya1 - yb1
        If d1 And (Fnzero(tmpd) = 1) Then
            FnSamePoint = 1
        Else
            FnSamePoint = 0
        End If
    End Function

    Public Function fSamePoint(ByRef xa1 As Single, ByRef ya1 As Single, ByRef xb1 As Single, ByRef yb1 As Single) As Boolean
        'Testet Ob Xa1=Xb1 Und Ya1=Yb1
        If (xa1 = xb1) And (ya1 = yb1) Then fSamePoint = True
    End Function


    ''' <summary>
    ''' Copies the last four arguments into the first four, in the same order.
    ''' </summary>
    Public Sub Equal4Single(ByRef pmnx1 As Single, ByRef pmny1 As Single, ByRef pmxx1 As Single, ByRef pmxy1 As Single, ByRef pmnx As Single, ByRef pmny As Single, ByRef pmxx As Single, ByRef pmxy As Single)
        pmnx1 = pmnx
        pmny1 = pmny
        pmxx1 = pmxx
        pmxy1 = pmxy
    End Sub

#Region "Interpreter"
    ''' <summary>
    ''' Reads the 4-char Single starting at 1-based position NN only if all four chars exist;
    ''' otherwise it gives 0. NN always moves ahead by 4, so later fields stay aligned even after a
    ''' short read.
    ''' </summary>
    Public Sub Rcvs(ByRef s As Single, ByRef VAV As String, ByRef NN As Single)
        If NN + 3 <= Len(VAV) Then
            s = cvs(Mid(VAV, NN, 4))
        Else
            s = 0
        End If
        NN = NN + 4
    End Sub
#End Region

    ''' <summary>
    ''' Same row-vector product as Transform2xy but written out directly with no scratch buffer. x'
    ''' = m11·x + m21·y + m31 and y' = m12·x + m22·y + m32. Errors are skipped.
    ''' </summary>
    Public Sub FastTransForm2xy(ByRef X As Single, ByRef Y As Single, ByRef mat2 As Single(,))
        Dim xnew, ynew As Single
        On Error GoTo fail
        xnew = mat2(1, 1) * X
        xnew = xnew + (mat2(2, 1) * Y)
        xnew = xnew + (mat2(3, 1))

        ynew = mat2(1, 2) * X
        ynew = ynew + (mat2(2, 2) * Y)
        ynew = ynew + (mat2(3, 2))

        X = xnew
        Y = ynew
        Exit Sub
fail:
        Resume Next
    End Sub

    ''' <summary>
    ''' Integer variant of Transform2xy. CInt rounds the result, with halves to even. X and Y are
    ''' kept if the multiply failed.
    ''' </summary>
    Public Sub TransForm2xyL(ByRef X As Integer, ByRef Y As Integer, ByRef mat2 As Single(,))

        Dim done As Short
        Dim mat1 As Single(,)
        ' A 1×3 row [x y 1] in 1-based slots; index 0 is unused.
        ReDim mat1(1, 3)

        mat1(1, 1) = X
        mat1(1, 2) = Y
        mat1(1, 3) = 1

        Call MATmul(mat1, mat2, done)
        Call MATputres(mat1, done)

        If done = 1 Then

            X = CInt(mat1(1, 1))
            Y = CInt(mat1(1, 2))
        End If
        Erase mat1
    End Sub

    ''' <summary>
    ''' Length along x after the transform: the x-distance between the transformed (0, 0) and (|X|,
    ''' 0). With a uniform scale of 2, X = −3 gives 6. The translation cancels out.
    ''' </summary>
    Public Function Transform2X(ByRef X As Single, ByRef mat2 As Single(,)) As Single
        Dim xx0, xx1, yy0 As Single
        xx0 = 0
        xx1 = System.Math.Abs(X)
        Call Transform2xy(xx0, yy0, mat2)
        yy0 = 0
        Call Transform2xy(xx1, yy0, mat2)
        Transform2X = System.Math.Abs(xx1 - xx0)
    End Function

    ''' <summary>
    ''' y counterpart of Transform2X: the distance between the transformed (0, 0) and (0, |Y|).
    ''' </summary>
    Public Function Transform2Y(ByRef Y As Single, ByRef mat2 As Single(,)) As Single
        Dim Y0, Y1, xx0 As Single
        Y0 = 0
        Y1 = System.Math.Abs(Y)
        Call Transform2xy(xx0, Y0, mat2)
        xx0 = 0
        Call Transform2xy(xx0, Y1, mat2)
        Transform2Y = System.Math.Abs(Y1 - Y0)
    End Function

    ''' <summary>
    ''' Multiplies [X Y 1] by the 3×3 matrix mat2, 1-based. X and Y are only overwritten when MATmul
    ''' reports success, which needs UBound(mat2, 1) = 3.
    ''' </summary>
    Public Sub Transform2xy(ByRef X As Single, ByRef Y As Single, ByRef mat2 As Single(,))
        Dim done As Short
        Dim mat1(1, 3) As Single

        mat1(1, 1) = X
        mat1(1, 2) = Y
        mat1(1, 3) = 1

        Call MATmul(mat1, mat2, done)
        Call MATputres(mat1, done)

        If done = 1 Then
            X = mat1(1, 1)
            Y = mat1(1, 2)
        End If
        Erase mat1
    End Sub

    ''' <summary>
    ''' Multiplies 1-based matrices into the module buffer reslt. done = −1 on entry skips the call
    ''' entirely. Mismatched inner sizes set done to −1; success sets it to 1. MATputres then copies
    ''' the result out.
    ''' </summary>
    Public Sub MATmul(ByRef A(,) As Single, ByRef B(,) As Single, ByRef done As Short)
        '
        ' Input Matr. A, B
        ' Output Matra Result
        ' done : Control
        Dim ro_A, ro_B, col_A, col_B As Single
        Dim I, j, k As Short

        If done <> (-1) Then
            done = 0
            ro_A = UBound(A, 1)
            col_A = UBound(A, 2)
            ro_B = UBound(B, 1)
            col_B = UBound(B, 2)
            If col_A <> ro_B Then
                done = (-1)
            Else
                ' ReDim gives a zeroed buffer, so the accumulation below starts from 0.
                ReDim reslt(ro_A, col_B)
                For I = 1 To CShort(ro_A)
                    For j = 1 To CShort(col_B)
                        For k = 1 To CShort(col_A)
                            reslt(I, j) = reslt(I, j) + (A(I, k) * B(k, j))
                        Next k
                    Next j
                Next I
                done = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the 1-based part of A with ones on the diagonal and zeros elsewhere.
    ''' </summary>
    Public Sub MATidn(ByRef A(,) As Single)
        '
        ' A:Incoming Matrix
        ' After Call A=I
        Dim ro_A, col_A As Single
        Dim I, j As Short

        ro_A = UBound(A, 1)
        col_A = UBound(A, 2)
        For I = 1 To CShort(ro_A)
            For j = 1 To CShort(col_A)
                If I = j Then
                    A(I, j) = 1
                Else
                    A(I, j) = 0
                End If
            Next j
        Next I
    End Sub

    ''' <summary>
    ''' Copies reslt into A only when done = 1, then clears reslt whatever happened. A must be at
    ''' least as large as the product.
    ''' </summary>
    Public Sub MATputres(ByRef A(,) As Single, ByRef done As Short)
        Dim ro_A, col_A As Single
        Dim I, j As Short

        If done = 1 Then
            ro_A = UBound(reslt, 1)
            col_A = UBound(reslt, 2)
            For I = 1 To CShort(ro_A)
                For j = 1 To CShort(col_A)
                    A(I, j) = reslt(I, j)
                Next j
            Next I
        End If
        reslt = Nothing
    End Sub

    ''' <summary>
    ''' Builds a 3×3 row-vector matrix rotating by theta degrees about (RotX, RotY). With 90° about
    ''' (1, 0), the point (2, 0) → 2·0 − 0 + 1 = 1 and 2·1 + 0 − 1 = 1, giving (1, 1),
    ''' counter-clockwise with y up.
    ''' </summary>
    Public Sub Rot2dMat(ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef done As Short, ByRef mat2d As Single(,))
        'Creates A Rot Mat For 2d Transformation
        'Theta In Degrees
        Call MATidn(mat2d)
        mat2d(1, 1) = FnCos(theta)
        mat2d(1, 2) = FnSin(theta)
        mat2d(2, 1) = -FnSin(theta)
        mat2d(2, 2) = FnCos(theta)
        ' The translation row keeps the pivot fixed: it equals the pivot minus the pivot rotated
        ' about the origin.
        mat2d(3, 1) = -RotX * (FnCos(theta) - 1) + RotY * FnSin(theta)
        mat2d(3, 2) = -RotY * (FnCos(theta) - 1) - RotX * FnSin(theta)
        mat2d(3, 3) = 1
        done = 1
    End Sub

    Public Sub mathinit(ByRef Mchip As Short)
        Mchip = 0
    End Sub

    ''' <summary>
    ''' Reads six consecutive 4-char Singles from 1-based position NN through Rcvs and leaves NN 24
    ''' further on.
    ''' </summary>
    Public Sub SixRcvs(ByRef VAV As String, ByRef NN As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        'Interpreter , Reads 6 Sng From Packed Text Variable
        Dim x As Single
        x = NN
        Call Rcvs(x1, VAV, x)
        Call Rcvs(y1, VAV, x)
        Call Rcvs(z1, VAV, x)
        Call Rcvs(x2, VAV, x)
        Call Rcvs(y2, VAV, x)
        Call Rcvs(z2, VAV, x)
        NN = x
    End Sub

    ''' <summary>
    ''' Four-value form of SixRcvs; NN advances by 16.
    ''' </summary>
    Public Sub FourRcvs(ByRef VAV As String, ByRef NN As Single, ByRef ix1 As Single, ByRef iy1 As Single, ByRef ix2 As Single, ByRef iy2 As Single)
        'Interpreter , Reads 4 Sng From Packed Text Variable
        Dim x As Single
        x = NN
        Call Rcvs(ix1, VAV, x)
        Call Rcvs(iy1, VAV, x)
        Call Rcvs(ix2, VAV, x)
        Call Rcvs(iy2, VAV, x)
        NN = x
    End Sub

    ''' <summary>
    ''' Gives the 1-based column of position tesi in a grid platos wide, filled row by row. 9 with
    ''' width 3 → 0 → 3, and 8 → 2. Width 0 gives 0.
    ''' </summary>
    Public Sub PoiaSthlh(ByRef tesi As Single, ByRef platos As Single, ByRef sthlh As Single)
        'Tesi=9 Platos=3 (Sr=3) Result=3
        'Tesi=9 Sthlh=5 Posa Platia Xoraei:1
        'Tesi=9 Sthlh=6 Posa Platia Xoraei:2
        If platos = 0 Then
            sthlh = 0
            Exit Sub
        End If
        sthlh = tesi - (Int(tesi / platos)) * platos
        If sthlh = 0 Then
            sthlh = platos
        End If
    End Sub

    ''' <summary>
    ''' Gives the 1-based row of position tesi. Width 3: 8 → Int(2.67) = 2, and column 2 ≠ 3 so the
    ''' row is 3; 9 → 3 with column 3, so the row stays 3; 2 → 1.
    ''' </summary>
    Public Sub PoiaGrammi(ByRef tesi As Single, ByRef platos As Single, ByRef grammi As Single)
        'Tesi Entos Alfaritmou Pinaka Plato Kelion Eger Grammi
        '                       1 2 3 4 5
        'Paradigma: Platos=3 Tesi 9 Eger Tesi 3 Grammi 2
        'Tesi 8 Eger Tesi 2 Grammi 2
        'Tesi 2 Eger Tesi 2 Grammi 1
        Dim Sthlh As Single
        If tesi <= platos Then
            grammi = 1
        Else
            grammi = Int(tesi / platos)
            PoiaSthlh(tesi, platos, Sthlh)
            If Sthlh <> platos Then
                grammi = grammi + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes each 1-based row of the array to the debug output, cells tab-separated. The last
    ''' column passes Nothing so the line ends without a tab.
    ''' </summary>
    Public Sub DebugPrintArr(ByRef BLKT2 As Single(,))
        Dim I, j, nro, ncol As Short
        On Error Resume Next
        nro = UBound(BLKT2, 1)
        ncol = UBound(BLKT2, 2)
        Debug.Print("----")
        For I = 1 To nro
            For j = 1 To ncol
                If j <> ncol Then
                    Debug.Write(TabLayout(BLKT2(I, j), TAB))
                Else
                    Debug.Print(TabLayout(BLKT2(I, j), Nothing))
                End If
            Next j
        Next I
    End Sub

    ''' <summary>
    ''' One cell of DebugPrintArr's listing: the value, then a tab when a separator is given.
    ''' </summary>
    Private Function TabLayout(ByVal sValue As Single, ByVal oSep As Object) As String
        TabLayout = CStr(sValue)
        If oSep IsNot Nothing Then TabLayout = TabLayout & vbTab
    End Function


    ''' <summary>
    ''' Quicksort on the columns l..r of a 2-row array, keyed on row 2. Row 1 moves with its key.
    ''' The pivot is the key at the middle column, and equal keys are not swapped.
    ''' </summary>
    Public Sub vbQuickSortLong2(ByRef vArray(,) As Integer, ByRef l As Integer, ByRef r As Integer)
        'To be used with single-digit 2D Arrays only(column 1 and 2)
        'Altered qsort routine, the forThe version used locally

        Dim tempMid As Integer
        Dim a As Integer, B As Integer

        a = l
        B = r
        ' CInt rounds halves to even, so l = 1, r = 4 picks column 2.
        tempMid = vArray(2, CInt((l + r) / 2))

        Do While a <= B
            Do While vArray(2, a) < tempMid And a < r
                a = a + 1
            Loop

            Do While tempMid < vArray(2, B) And B > l
                B = B - 1
            Loop

            If a <= B Then
                If vArray(2, B) <> vArray(2, a) Then
                    Call SwapLng(vArray(1, a), vArray(1, B))
                    Call SwapLng(vArray(2, a), vArray(2, B))
                End If

                a += 1
                B -= 1
            End If
        Loop

        ' Recurses into whatever remains on each side of the meeting point.
        If l < B Then vbQuickSortLong2(vArray, l, B)
        If a < r Then vbQuickSortLong2(vArray, a, r)
    End Sub

    ''' <summary>
    ''' Transforms each point pair in place for indexes 1 through the count reported by UboundSngX.
    ''' yV must be at least as long.
    ''' </summary>
    Public Sub TransformArray(ByRef xV As Single(), ByRef yV As Single(), ByRef mat3x3 As Single(,))
        Dim I, n As Integer
        n = UboundSngX(xV)
        For I = 1 To n
            Call Transform2xy(xV(I), yV(I), mat3x3)
        Next
    End Sub

    ''' <summary>
    ''' In-place Gauss-Jordan inversion without row swaps, pivoting on each diagonal in turn. A
    ''' non-square matrix returns False at once. On a runtime error, backup is assigned back to Mat
    ''' and False is returned.
    ''' </summary>
    Function InvertMatrix(ByRef Mat(,) As Single) As Boolean
        'Mat Dimensions : n*n
        Dim I, j, k, n As Short
        Dim backup(,) As Single
        On Error GoTo fail

        n = CShort(UBound(Mat, 1))
        ' Compares the upper bounds of both dimensions, so a 3×4 matrix stops here.
        If UBound(Mat, 2) <> n Then Exit Function
        ReDim backup(n, n)
        backup = Mat

        For k = 1 To n

            'Toggle the pivot
            For j = 1 To n
                If j <> k Then
                    Mat(k, j) = Mat(k, j) / Mat(k, k)
                End If
            Next j

            'Calculate new values for the other pivots
            For I = 1 To n
                If I <> k Then
                    For j = 1 To n
                        If j <> k Then
                            Mat(I, j) = Mat(I, j) - Mat(k, j) * Mat(I, k)
                        End If
                    Next j
                End If
            Next I

            'Toggle the pivot column
            For I = 1 To n
                If I <> k Then
                    Mat(I, k) = -Mat(I, k) / Mat(k, k)
                End If
            Next I

            'Toggle the pivot
            Mat(k, k) = 1 / Mat(k, k)
        Next k

        InvertMatrix = True
        Exit Function

fail:
        Mat = backup
    End Function

#Region "Boolean-Integer-Conversion"
    ''' <summary>
    ''' Reads the flag hidden in bit value 4 of a number made by BooleanToInteger.
    ''' </summary>
    Public Function IntegerToBoolean(ByRef iAns As Short) As Boolean

        If (iAns And 4) <> 0 Then IntegerToBoolean = True
    End Function

    ''' <summary>
    ''' Hides fOk in a random number from 0 to 32000: True sets bit value 4, False clears it by
    ''' flipping all bits. Example: 6 has bit 4, so Not 6 = −7 without it.
    ''' </summary>
    Public Function BooleanToInteger(ByRef fOk As Boolean) As Short
        Dim iAns As Short
        Dim iMin As Short = 0
        Dim iMax As Integer = 32000

        ' Seeds from the timer rounded to hundredths, so calls close in time can give the same
        ' number.
        Randomize(System.Math.Round(VB.Timer, 2))
        iAns = CShort(Int(((iMax - iMin) + 1) * Rnd() + iMin))
        If fOk = True Then
            iAns = (iAns Or 4)
        Else
            If (iAns And 4) <> 0 Then iAns = Not iAns
        End If
        BooleanToInteger = iAns
    End Function
#End Region

#Region "Conversion Value To String"
    ''' <summary>
    ''' Copies the Double's eight bytes into a byte array, then turns it into a string with one char
    ''' per byte through StrConv's ANSI-to-Unicode conversion.
    ''' </summary>
    Public Sub getDblBytes(ByRef src As Double, ByRef Dest As String)
        Dim a(7) As Byte
        CopyMemory4(VarPtr(a, 0), VarPtr(src), 8)
        Dest = StrConv(a, Vb6StrConv.vbUnicode)
    End Sub

    ''' <summary>
    ''' Four-byte version of getDblBytes.
    ''' </summary>
    Public Sub getSngBytes(ByRef src As Single, ByRef Dest As String)
        Dim a(3) As Byte
        CopyMemory4(VarPtr(a, 0), VarPtr(src), 4)
        Dest = StrConv(a, Vb6StrConv.vbUnicode)
    End Sub

    ''' <summary>
    ''' Two-byte version for Short.
    ''' </summary>
    Public Sub getIntBytes(ByRef src As Short, ByRef Dest As String)
        Dim a(1) As Byte
        CopyMemory2(VarPtr(a, 0), VarPtr(src), 2)
        Dest = StrConv(a, Vb6StrConv.vbUnicode)
    End Sub
#End Region

#Region "Conversion String To Value"
    ''' <summary>
    ''' Turns the string back into ANSI bytes and copies the first eight into Res. src needs at
    ''' least eight chars.
    ''' </summary>
    Public Sub setDblBytes(ByRef src As String, ByRef Res As Double)
        Dim a(7) As Byte
        a = StrConv(src, Vb6StrConv.vbFromUnicode)
        CopyMemory4(VarPtr(Res), VarPtr(a, 0), 8)
    End Sub

    ''' <summary>
    ''' Four-byte reverse of getSngBytes.
    ''' </summary>
    Public Sub setSngBytes(ByRef src As String, ByRef Res As Single)
        Dim a(3) As Byte
        a = StrConv(src, Vb6StrConv.vbFromUnicode)
        CopyMemory4(VarPtr(Res), VarPtr(a, 0), 4)
    End Sub

    ''' <summary>
    ''' Two-byte reverse of getIntBytes; cvi reads through it.
    ''' </summary>
    Public Sub setIntBytes(ByRef src As String, ByRef Res As Short)
        Dim a(1) As Byte
        a = StrConv(src, Vb6StrConv.vbFromUnicode)
        CopyMemory2(VarPtr(Res), VarPtr(a, 0), 2)
    End Sub
#End Region

#Region "Chr Asc"
    ''' <summary>
    ''' Replaces the runtime Chr for this module's callers. Negative codes become 0. With
    ''' g_LCIDProblem set, the single byte goes through StrConv's ANSI conversion instead.
    ''' </summary>
    Public Function Chr(ByVal I As Short) As String
        If I < 0 Then I = 0
        If g_LCIDProblem Then
            Chr = Chr1(I)
        Else
            Chr = CStr(VB.Chr(I))
        End If
    End Function

    ''' <summary>
    ''' Replaces the runtime Asc. With g_LCIDProblem set, it takes the first ANSI byte of the
    ''' string.
    ''' </summary>
    Public Function Asc(ByRef sStr As String) As Short
        If g_LCIDProblem Then
            Asc = Asc1(sStr)
        Else
            Asc = CShort(VB.Asc(sStr))
        End If
    End Function

    ''' <summary>
    ''' Turns one byte code into a char by ANSI-to-Unicode conversion; CByte rejects codes above
    ''' 255.
    ''' </summary>
    Public Function Chr1(ByRef I As Short) As String
        Dim bytes(0) As Byte
        bytes(0) = CByte(I)
        Chr1 = StrConv(bytes, Vb6StrConv.vbUnicode)
    End Function

    ''' <summary>
    ''' Returns the first byte of the string's ANSI form, so 0..255. An empty string has no element
    ''' 0.
    ''' </summary>
    Public Function Asc1(ByRef sStr As String) As Short
        Asc1 = StrConv(sStr, Vb6StrConv.vbFromUnicode)(0)
    End Function
#End Region

#Region "IsPolygonClockwise"
    ''' <summary>
    ''' Shoelace-style sum over 1-based vertices, wrapping from the last back to the first; a zero
    ''' sum counts as clockwise. Square (0,0),(0,1),(1,1),(1,0): 0 + 2 + 0 − 0 = 2 &gt; 0 → True.
    ''' Fewer than three points give False.
    ''' </summary>
    Public Function IsPolygonClockwise(ByRef xV As Single(), ByRef yV As Single()) As Boolean
        '       Theory:
        'For a closed polygon the following formula will return
        'a positive number if the verticies are entered clockwise
        'And a negative number if entered counter clockwise.

        Dim N As Integer
        Dim j As Integer
        Dim jNext As Integer
        Dim sum As Single

        N = LibGen.UboundSngX(xV)
        If N < 3 Then Exit Function

        For j = 1 To N
            If j <> N Then
                jNext = j + 1   'point1-2
            Else
                jNext = 1
            End If
            sum = sum + (xV(jNext) - xV(j)) * (yV(jNext) + yV(j))
        Next

        If sum >= 0 Then
            IsPolygonClockwise = True
        Else
            IsPolygonClockwise = False
        End If
    End Function
#End Region

#Region "Image & View Relevant."
    ''' <summary>
    ''' Merges two bounding boxes from VerticesBorder by keeping the smaller minima and the larger
    ''' maxima.
    ''' </summary>
    Public Sub GetLinesBorder(ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef Minx As Single, ByRef Miny As Single, ByRef Maxx As Single, ByRef Maxy As Single)
        Dim mt As New Cyrazo.avMath.cCyrazoMath
        Dim minx1, maxx1 As Single
        Dim miny1, maxy1 As Single
        Dim minx2, maxx2 As Single
        Dim miny2, maxy2 As Single

        Call mt.VerticesBorder(x1, y1, minx1, miny1, maxx1, maxy1)
        Call mt.VerticesBorder(x2, y2, minx2, miny2, maxx2, maxy2)

        If minx1 < minx2 Then Minx = minx1 Else Minx = minx2
        If maxx1 > maxx2 Then Maxx = maxx1 Else Maxx = maxx2
        If miny1 < miny2 Then Miny = miny1 Else Miny = miny2
        If maxy1 > maxy2 Then Maxy = maxy1 Else Maxy = maxy2
    End Sub

    ''' <summary>
    ''' Rescales the first stroke-width in an SVG file. The larger viewBox dimension is divided by
    ''' the matching target size in pixels, using 96 px per 2.54 cm. A zero size falls back to 20
    ''' cm. Example: width 1000 for 10 cm → 1000 / 377.95 ≈ 2.65. Returns PutFileData's result. Any
    ''' early exit returns False.
    ''' </summary>
    Public Function FixSVG(ByRef sSVGFile As String, ByVal WidthCm As Single, ByVal HeightCm As Single) As Boolean
        Dim stxt As String
        Dim sxtr As String
        Dim sTocken() As String
        Dim pntr As Integer
        Dim pnt As Integer
        Dim pnts As Integer
        Dim soldvalu As String = ""

        On Error Resume Next

        If Not IsFile(sSVGFile) Then Exit Function
        stxt = GetFileData(sSVGFile)
        If stxt = vbNullString Then Exit Function
        pntr = InStr(stxt, "viewBox=")
        If pntr = 0 Then Exit Function
        ' Finds the closing quote of the viewBox value; the search starts past the opening quote.
        pnt = InStr(pntr + Len("viewBox=") + 1, stxt, Chr(34))
        If pnt = 0 Then Exit Function
        pntr = pntr + Len("viewBox=")
        sxtr = Mid(stxt, pntr + 1, pnt - pntr - 1)

        ' Expects exactly four space-separated numbers; sTocken(3) and sTocken(4) are read as
        ' width and height, so GetToken is used 1-based here.
        If GetToken(sxtr, sTocken, " ") <> 4 Then Exit Function
        Dim dval1, dval2 As Single
        Dim sScale As Single
        If Val(sTocken(3)) > Val(sTocken(4)) Then
            dval1 = CSng(Val(sTocken(3)))
            sScale = WidthCm
        Else
            dval1 = CSng(Val(sTocken(4)))
            sScale = HeightCm
        End If
        If sScale = 0 Then sScale = 20
        dval2 = dval1 / (sScale * (96 / 2.54F))
        pnts = 0
        ' Takes the first "; stroke-width:" whose closing quote follows it. soldvalu runs from the
        ' colon up to that quote, so later style entries before the quote are replaced too.
        pntr = InStr(stxt, "; stroke-width:")
        If pntr <> 0 Then
            Do While pntr <> 0
                pntr = InStr(pnts + 1, stxt, "; stroke-width:")
                If pntr <> 0 Then
                    pnt = InStr(pntr + 1, stxt, Chr(34))
                    If pnt <> 0 Then
                        soldvalu = Mid(stxt, pntr + Len("; stroke-width:") - 1, pnt - pntr - Len("; stroke-width:") + 1)
                        Exit Do
                    End If
                End If
                pnts = pntr
            Loop
        End If
        If soldvalu <> "" Then
            Call Replacement(stxt, soldvalu, ":" & Trim(Str(dval2)))
        End If

        FixSVG = PutFileData(sSVGFile, stxt)
    End Function

    ''' <summary>
    ''' Reads the whole file into a string sized to its length in binary mode. A missing file gives
    ''' Nothing; errors show a message box and carry on.
    ''' </summary>
    Public Function GetFileData(ByVal sFile As String) As String
        Dim nTmp As Integer
        On Error GoTo ErrorHandler
        '---------------------
        If Not IsFile(sFile) Then Exit Function
        nTmp = FreeFile()
        FileOpen(nTmp, sFile, OpenMode.Binary, OpenAccess.Read)
        GetFileData = Space(CInt(LOF(nTmp)))
        FileGet(nTmp, GetFileData)
        FileClose(nTmp)
        Exit Function

ErrorHandler:
        MsgBox("GetFileData=" & Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Deletes the target first, then writes the string in binary mode. Returns whether the file
    ''' exists afterwards. Errors show a message box and carry on.
    ''' </summary>
    Public Function PutFileData(ByVal sFile As String, ByVal sData As String) As Boolean
        Dim nTmp As Integer
        On Error GoTo ErrorHandler
        '---------------------
        DeleteFile(sFile)
        nTmp = FreeFile()
        FileOpen(nTmp, sFile, OpenMode.Binary)
        FilePut(nTmp, sData)
        FileClose(nTmp)
        PutFileData = IsFile(sFile)
        Exit Function
ErrorHandler:
        MsgBox("PutFileData=" & Err.Description)
        Resume Next
    End Function

#End Region
End Module

' The maker's native routines (avaxgrph, avlib32; stubs/native) as the engine's own callers use
' them. MBF_Format is global, so these tests run alone (no other collection alongside).

<CollectionDefinition("Engine globals", DisableParallelization:=True)>
Public Class EngineGlobalsCollection
End Class

Friend Module NativeTestData
    ' A field's bytes as the engine's own conversion gives them.
    Public Function Bytes(s As String) As Byte()
        Return Cyrazo.modUpgradeFunctions.StrConv(s, Cyrazo.modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
    End Function

    Public Function Str(ParamArray b() As Byte) As String
        Return Cyrazo.modUpgradeFunctions.StrConv(b, Cyrazo.modUpgradeFunctions.Vb6StrConv.vbUnicode)
    End Function

    ' Runs a test body with MBF_Format set, restoring it after.
    Public Sub WithMbf(value As Boolean, body As Action)
        Dim old = Cyrazo.modUpgradeFunctions.MBF_Format
        Cyrazo.modUpgradeFunctions.MBF_Format = value
        Try
            body()
        Finally
            Cyrazo.modUpgradeFunctions.MBF_Format = old
        End Try
    End Sub
End Module

<Collection("Engine globals")>
Public Class NativeNumberFormatTests
    ' 0.3 and 10.3 hold bytes of 0x80 and above (0x99, 0x9A: code page 1252's own characters).
    Private ReadOnly singles() As Single = {0.3F, 10.3F, -3.25F, 1.0E-20F, 123456.7F, 0F}
    Private ReadOnly doubles() As Double = {0.1, -12345.678, 1.0E+30, 0}

    <Fact>
    Public Sub IeeeFieldsHoldTheValuesBytesAndReadBack()
        WithMbf(False,
            Sub()
                For Each v In singles
                    Dim s = Cyrazo.LibMath.Mks(v)
                    Assert.Equal(BitConverter.GetBytes(v), Bytes(s))
                    Assert.Equal(v, Cyrazo.LibMath.cvs(s))
                    Assert.Equal(s, Cyrazo.LibMath.mIEEEs(v))
                Next
                For Each d In doubles
                    Assert.Equal(BitConverter.GetBytes(d), Bytes(Cyrazo.LibMath.Mkd(d)))
                    Assert.Equal(d, Cyrazo.LibMath.cvd(Cyrazo.LibMath.Mkd(d)))
                Next
                Dim a = singles(0), b = singles(1), c = singles(2), e = singles(3)
                Assert.Equal(Cyrazo.LibMath.Mks(a) & Cyrazo.LibMath.Mks(b) & Cyrazo.LibMath.Mks(c) & Cyrazo.LibMath.Mks(e), Cyrazo.LibMath.FnMks4(a, b, c, e))
                ' FnIEEE4 appends through AppendStrC into a string found by StrPtr.
                Assert.Equal(Cyrazo.LibMath.FnMks4(a, b, c, e), Cyrazo.LibMath.FnIEEE4(a, b, c, e))
            End Sub)
    End Sub

    <Fact>
    Public Sub IntegerFieldsKeepTheirLayout()
        Assert.Equal(-2S, Cyrazo.LibMath.cvi(Cyrazo.LibMath.Mki(-2S)))
        Assert.Equal(New Byte() {&H34, &H12, &H78, &H56}, Bytes(Cyrazo.LibMath.Mkl(&H12345678)))
        Assert.Equal(&H12345678, Cyrazo.LibMath.cvl(Cyrazo.LibMath.Mkl(&H12345678)))
        Assert.Equal(-100000, Cyrazo.LibMath.cvlR(Cyrazo.LibMath.MklR(-100000)))
        Dim sseg, soff As Short
        Cyrazo.LibMath.mIntegers(&H12345678, sseg, soff)
        Assert.Equal(&H1234S, sseg) : Assert.Equal(&H5678S, soff)
        Dim l As Integer
        Cyrazo.LibMath.mLong(sseg, soff, l)
        Assert.Equal(&H12345678, l)
    End Sub

    <Fact>
    Public Sub MbfFieldsRoundTripThroughTheWrappers()
        WithMbf(True,
            Sub()
                Assert.Equal(New Byte() {0, 0, 0, &H81}, Bytes(Cyrazo.LibMath.Mks(1.0F)))
                Assert.Equal(New Byte() {0, 0, &HA0, &H82}, Bytes(Cyrazo.LibMath.Mks(-2.5F)))
                Assert.Equal(New Byte() {0, 0, 0, 0, 0, 0, 0, &H81}, Bytes(Cyrazo.LibMath.Mkd(1.0)))
                For Each v In singles
                    Assert.Equal(v, Cyrazo.LibMath.cvs(Cyrazo.LibMath.Mks(v)))
                    Dim m As Single
                    Cyrazo.LibMath.getMBFs(v, m)
                    Assert.Equal(v, Cyrazo.LibMath.IEEEs(m))
                Next
                For Each d In doubles
                    Assert.Equal(d, Cyrazo.LibMath.cvd(Cyrazo.LibMath.Mkd(d)), 12)
                    Assert.Equal(d, Cyrazo.LibMath.IEEEd(Cyrazo.LibMath.MBFd(d)), 12)
                Next
                Dim a = singles(0), b = singles(1), c = singles(2)
                Assert.Equal(Cyrazo.LibMath.Mks(a) & Cyrazo.LibMath.Mks(b) & Cyrazo.LibMath.Mks(c), Cyrazo.LibMath.FnMks3(a, b, c))
            End Sub)
    End Sub
End Class

<Collection("Engine globals")>
Public Class NativeRecordMemoryTests
    <Fact>
    Public Sub WordsDwordsAndBytesGoWhereTheRecordSaysAndComeBack()
        Dim buf(15) As Short, sseg, soff As Short
        Cyrazo.LibMemory.SegofDynar(Cyrazo.modUpgradeFunctions.VarPtr(buf, 0), sseg, soff)
        ' Positions are 1-based bytes of the buffer.
        Cyrazo.LibMemory.WordPutMidArr(sseg, soff, 3, -12345S)
        Cyrazo.LibMemory.DWordPutMidArr(sseg, soff, 5, &H7BCDEF12)
        Cyrazo.LibMemory.BytePutMidArr(sseg, soff, 10, 200S)
        Assert.Equal(-12345S, buf(1))
        Assert.Equal(200 * 256, buf(4) And &HFF00)
        Dim w As Short, dw As Integer, b As Short
        Cyrazo.LibMemory.WordGetMidArr(sseg, soff, 3, w)
        Cyrazo.LibMemory.DWordGetMidArr(sseg, soff, 5, dw)
        Cyrazo.LibMemory.ByteGetMidArr(sseg, soff, 10, b)
        Assert.Equal(-12345S, w) : Assert.Equal(&H7BCDEF12, dw) : Assert.Equal(200S, b)
    End Sub

    <Fact>
    Public Sub StringsStoredInRecordsReadBack()
        Dim km = "AB" & Str(&H99, &HC8, 0) & "z", back As String = Nothing
        Dim sh(10) As Short, lg(10) As Integer
        Cyrazo.LibMemory.StoArrString(sh, 5, 6, km)
        Assert.Equal(&H4241S, sh(2))
        Cyrazo.LibMemory.ApoArrString(sh, 5, 6, back)
        Assert.Equal(km, back)
        Cyrazo.LibMemory.StoArrLongString(lg, 9, 6, km)
        Cyrazo.LibMemory.ApoArrLongString(lg, 9, 6, back)
        Assert.Equal(km, back)
        Dim sseg, soff, s2, o2 As Short
        Cyrazo.LibMemory.SegofDynar(Cyrazo.modUpgradeFunctions.VarPtr(lg, 0), sseg, soff)
        Cyrazo.LibMemory.AddToOffset(sseg, soff, 8, s2, o2)
        Cyrazo.LibMemory.MoveBytesToString(6, s2, o2, back)
        Assert.Equal(km, back)
    End Sub

    ' Records: 2-byte length (whole record), kind byte, data; a zero length ends them.
    Private Shared Function Records() As Short()
        Dim b() As Byte = {8, 0, 1, 7, 7, 7, 7, 0, 10, 0, 2, 9, 5, 5, 5, 5, 5, 0, 6, 0, 2, 9, 3, 0, 0, 0}
        Dim r(b.Length \ 2 - 1) As Short
        Buffer.BlockCopy(b, 0, r, 0, b.Length)
        Return r
    End Function

    <Theory>
    <InlineData(1, 2, 9, 2, 9, 10)>
    <InlineData(19, 2, 9, 2, 19, 6)>
    <InlineData(1, 1, 0, 2, 1, 8)>
    <InlineData(1, 3, 0, 1, 0, 0)>
    Public Sub DrawFastInstrCFindsWhatTheVbTwinFinds(start As Short, k1 As Byte, k2 As Byte, lefnd As Short, pos As Short, len As Short)
        Dim find = Str(k1, k2), ignch As Short = 0
        Dim a = Records(), b = Records(), va, vb, la, lb As Short
        Cyrazo.prgNew1.DrawFastInstrVB(ignch, start, a, va, find, lefnd, la)
        Cyrazo.prgNew1.DrawFastInstr(ignch, start, b, vb, find, lefnd, lb)
        Assert.Equal(pos, va) : Assert.Equal(len, la)
        Assert.Equal(va, vb) : Assert.Equal(la, lb)
        Assert.Equal(a, b)
    End Sub
End Class

<Collection("Engine globals")>
Public Class NativeStringTests
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub HatchOfASquareSpansItAtEachStep(mbf As Boolean)
        WithMbf(mbf,
            Sub()
                Dim m As New Cyrazo.avMath.cCyrazoMath()
                Dim xV() As Single = {0, 0.3F, 10.3F, 10.3F, 0.3F, 0.3F}, yV() As Single = {0, 0.3F, 0.3F, 10.3F, 10.3F, 0.3F}
                Dim x1(), y1(), z1(), x2(), y2(), z2() As Single
                Dim n = m.GetHatchBlockLines(xV, yV, 2, 0, 1, 0, "", x1, y1, z1, x2, y2, z2)
                ' Hatch lines 2 apart from the bottom edge to the top one, each from side to side.
                Assert.Equal(6, n)
                For i = 1 To n
                    Assert.Equal(0.3F + 2 * (i - 1), y1(i), 3) : Assert.Equal(y1(i), y2(i))
                    Assert.Equal(0.3F, x1(i), 3) : Assert.Equal(10.3F, x2(i), 3)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub ShortPathNameComesBackWhole()
        Dim p = IO.Path.Combine(IO.Path.GetTempPath(), "Cyrazo näme", "x.avx")
        Assert.Equal(p, Cyrazo.LibFileIO.FShortPathName(p))
    End Sub

    <Fact>
    Public Sub GreekAndControlCharactersAreSwappedInTheCallersString()
        Const greek = "ΑΒΓ αβγ ώ"
        Dim s = greek, copy = New String(greek.ToCharArray())
        Cyrazo.LibGen.Dosgreek(s)
        Assert.Equal(Str(&H80, &H81, &H82, 32, &H98, &H99, &H9A, 32, &HE9), s)
        Assert.Equal(copy, greek)
        Cyrazo.LibGen.wingreek(s)
        Assert.Equal(copy, s)
        Dim t = "a" & vbTab & "b" & vbLf & ChrW(0) & "c" & vbTab
        Cyrazo.LibGen.nulSwapChrC(t)
        Assert.Equal("a b  c ", t)
    End Sub
End Class

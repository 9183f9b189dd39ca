' COM entry point: forwards dimension settings to prgClib and starts a conversion for a trimmed,
' non-blank file name.
Option Strict Off
Option Explicit On

Namespace avConv

<System.Runtime.InteropServices.ProgId("cConv_NET.cConv")> Public Class cConv
    ''' <summary>
    ''' Passes every argument unchanged, in the same order, to prgClib.SetDimensionParam.
    ''' </summary>
    Public Sub SetDimData(ByRef DimScale As Single, ByRef DimTadOn As Short, ByRef DimTihOn As Short, ByRef DimAsz As Single, ByRef DimTsz As Single, ByRef DimExe As Single, ByRef DimExo As Single, ByRef TStyle As Short, ByRef TxtScl As Single, ByRef akr As Single, ByRef DimT As String, ByRef DimSynt As Single, ByRef AngT As String, ByRef AngSynt As Single, ByRef DimArrow As Short, ByRef TextWX As Single, ByRef TextHY As Single, ByRef mDimVertToLine As Short)
        prgClib.SetDimensionParam(DimScale, DimTadOn, DimTihOn, DimAsz, DimTsz, DimExe, DimExo, TStyle, TxtScl, akr, DimT, DimSynt, AngT, AngSynt, DimArrow, TextWX, TextHY, mDimVertToLine)
    End Sub

    Public Function Convert(ByRef sFile As String) As Boolean
        ' A blank or all-space name returns False without calling StartConvert.
        If Trim(sFile) = vbNullString Then Exit Function
        Convert = prgConv.StartConvert(Trim(sFile))
    End Function

End Class

End Namespace

Option Strict Off
Option Explicit On

Namespace avVertex
''' <summary>
''' The vertex engine behind cVertex.DoVertex. The request file holds, one per line: code,
''' VertRec, selection length, data file path and VertInfo; the selection is in the data file.
''' The reply overwrites the request file with flag, status and size, then an info line unless
''' the status is 4. Status 2 leaves one polyline record (24-byte segments) in the data file,
''' status 4 returns the value in size, and status 5 names a file of line and text records.
''' </summary>
Module prgVertex

    ''' <summary>
    ''' File number of the record file that PutDimension's lines and text go to during code 514,
    ''' 0 at all other times.
    ''' </summary>
    Friend VertexOut As Short

    Public Function StartVertex(ByRef sFile As String) As Boolean
        Dim fl As Short
        Dim iCode, VertRec, recs, i As Short
        Dim lSel As Integer
        Dim sData, VertInfo, VertexSel, sRec As String
        Dim bytes() As Byte
        Dim xV(), yV(), xO(), yO() As Single
        Dim flag, status As Short
        Dim size, ok, vxc, vyc As Single
        Dim oMath As New avMath.cCyrazoMath

        If LibFileIO.IsFile(sFile) = False Then Exit Function
        On Error GoTo Failed
        fl = FreeFile()
        FileOpen(fl, sFile, OpenMode.Input)
        iCode = Val(LineInput(fl))
        VertRec = Val(LineInput(fl))
        lSel = Val(LineInput(fl))
        sData = LineInput(fl)
        If Not EOF(fl) Then VertInfo = LineInput(fl)
        FileClose(fl)
        If lSel > 0 And LibFileIO.IsFile(sData) Then
            FileOpen(fl, sData, OpenMode.Binary)
            ReDim bytes(LOF(fl) - 1)
            FileGet(fl, bytes)
            FileClose(fl)
            VertexSel = Left(modUpgradeFunctions.StrConv(bytes, modUpgradeFunctions.Vb6StrConv.vbUnicode), lSel)
        End If
        ' Vertices go to xV, yV from index 1: x and y lead each record of VertRec characters.
        If VertRec >= 8 Then recs = Len(VertexSel) \ VertRec
        ReDim xV(recs) : ReDim yV(recs)
        For i = 1 To recs
            avConv.prgClib.GiveMeVertex(VertexSel, VertRec, recs, i, xV(i), yV(i))
        Next i

        Select Case iCode
            Case 501, 502
                ' VertInfo is Chr(method) followed by the distance.
                status = 2
                If OffsetOutline(oMath, xV, yV, recs, iCode - 500, Val(Mid(VertInfo, 2)), xO, yO) Then
                    sRec = SegmentString(xO, yO)
                End If
            Case 506 To 510
                status = 2
                If New cGeometry().VertexCurve(iCode, xV, yV, xO, yO) Then sRec = SegmentString(xO, yO)
            Case 512
                status = 4
                avConv.prgClib.CentroidAndArea(VertexSel, VertRec, vxc, vyc, size, ok)
                flag = ok
            Case 513
                status = 4
                oMath.VertexLength(VertexSel, size, ok)
                flag = ok
            Case 514
                status = 5
                flag = VertexDimensions(VertInfo, xV, yV, recs)
            Case Else
                Exit Function
        End Select

        If status = 2 Then
            VertInfo = vbNullString
            If Len(sRec) > 0 Then
                bytes = modUpgradeFunctions.StrConv(sRec, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
                If LibFileIO.IsFile(sData) Then Kill(sData)
                FileOpen(fl, sData, OpenMode.Binary)
                FilePut(fl, bytes)
                FileClose(fl)
                size = UBound(bytes) + 1
                flag = 1
            End If
        End If
        FileOpen(fl, sFile, OpenMode.Output)
        WriteLine(fl, flag, status, size)
        If status <> 4 Then PrintLine(fl, VertInfo)
        FileClose(fl)
        StartVertex = True
        Exit Function
Failed:
        If VertexOut Then FileClose(VertexOut) : VertexOut = 0
        If fl Then FileClose(fl)
    End Function

    ''' <summary>
    ''' Codes 501 and 502: each side moves Dist to the left (1, inward on a counter-clockwise
    ''' outline) or the right (2) of its direction, and neighbouring sides meet where their moved
    ''' lines cross. The result goes to xO, yO from index 0.
    ''' </summary>
    Private Function OffsetOutline(ByRef oMath As avMath.cCyrazoMath, ByRef xV() As Single, ByRef yV() As Single, ByVal recs As Short, ByVal iSide As Short, ByVal Dist As Single, ByRef xO() As Single, ByRef yO() As Single) As Boolean
        Dim k As Short, dne As Short
        Dim d As Single
        Dim ox(recs), oy(recs) As Single
        If recs < 2 Or Dist = 0 Then Exit Function
        If iSide = 2 Then Dist = -Dist
        For k = 1 To recs - 1
            oMath.Distance(xV(k), yV(k), xV(k + 1), yV(k + 1), d)
            If d <> 0 Then
                ox(k) = -(yV(k + 1) - yV(k)) / d * Dist
                oy(k) = (xV(k + 1) - xV(k)) / d * Dist
            End If
        Next k
        ReDim xO(recs - 1) : ReDim yO(recs - 1)
        xO(0) = xV(1) + ox(1) : yO(0) = yV(1) + oy(1)
        For k = 1 To recs - 2
            If Not oMath.InterSectLines(xV(k) + ox(k), yV(k) + oy(k), xV(k + 1) + ox(k), yV(k + 1) + oy(k), _
                                        xV(k + 1) + ox(k + 1), yV(k + 1) + oy(k + 1), xV(k + 2) + ox(k + 1), yV(k + 2) + oy(k + 1), _
                                        xO(k), yO(k), dne) Then
                xO(k) = xV(k + 1) + ox(k) : yO(k) = yV(k + 1) + oy(k)
            End If
        Next k
        xO(recs - 1) = xV(recs) + ox(recs - 1) : yO(recs - 1) = yV(recs) + oy(recs - 1)
        OffsetOutline = True
    End Function

    ''' <summary>
    ''' Code 514: VertInfo holds the lines GetDimensionData writes. PutDimension measures each
    ''' side in turn, and its lines and text are written back into VertInfo as records.
    ''' </summary>
    Private Function VertexDimensions(ByRef VertInfo As String, ByRef xV() As Single, ByRef yV() As Single, ByVal recs As Short) As Short
        Dim v(22) As String
        Dim i As Short
        Dim fl As Short
        If recs < 2 Then Exit Function
        fl = FreeFile()
        FileOpen(fl, VertInfo, OpenMode.Input)
        For i = 1 To 22
            v(i) = LineInput(fl)
        Next i
        FileClose(fl)
        VertexOut = FreeFile()
        FileOpen(VertexOut, VertInfo, OpenMode.Output)
        For i = 1 To recs - 1
            ' PutDimension scales the module's settings in place, so they are set for every side.
            ' Line 11 holds the text height and line 12 the width.
            avConv.prgClib.SetDimensionParam(Val(v(1)), Val(v(2)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)), Val(v(7)), Val(v(8)), Val(v(9)), Val(v(10)), v(13), Val(v(14)), vbNullString, 0, Val(v(15)), Val(v(12)), Val(v(11)), Val(v(19)))
            avConv.prgClib.PutDimension(0, xV(i), yV(i), xV(i + 1), yV(i + 1), 0, Val(v(18)), Val(v(16)), Val(v(17)), 0, 0, 0, 0)
        Next i
        FileClose(VertexOut)
        VertexOut = 0
        VertexDimensions = 1
    End Function

    ''' <summary>
    ''' Type 1 record of the code 514 file: a line from x1, y1, z1 to x2, y2, z2.
    ''' </summary>
    Friend Sub PutVertexLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        WriteLine(VertexOut, 1)
        WriteLine(VertexOut, x1, y1, z1, x2, y2, z2)
    End Sub

    ''' <summary>
    ''' Type 3 record of the code 514 file: the text on its own line, then style, position, scales,
    ''' transform flag and the 3 x 3 matrix, in NewDrawText's order.
    ''' </summary>
    Friend Sub PutVertexText(ByRef TStyle As Short, ByRef Text As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef iTrns As Short, ByRef tk(,) As Single)
        WriteLine(VertexOut, 3)
        PrintLine(VertexOut, Text)
        WriteLine(VertexOut, TStyle, X, Y, z, scalX, scalY, iTrns, tk(1, 1), tk(1, 2), tk(1, 3), tk(2, 1), tk(2, 2), tk(2, 3), tk(3, 1), tk(3, 2), tk(3, 3))
    End Sub

    ''' <summary>
    ''' The points from index 0 as polyline segments of six packed Singles, z 0.
    ''' </summary>
    Private Function SegmentString(ByRef xO() As Single, ByRef yO() As Single) As String
        Dim i As Integer
        Dim z As Single
        For i = 0 To UBound(xO) - 1
            SegmentString = SegmentString & FnMks6(xO(i), yO(i), z, xO(i + 1), yO(i + 1), z)
        Next i
    End Function

End Module
End Namespace

Partial Class cGeometry
    ''' <summary>
    ''' Codes 506 to 510 of the vertex engine (StartVertex): the curve through or controlled by the
    ''' points xV, yV from index 1, returned in xO, yO from index 0. As in SplinePoints, N points
    ''' give 15 + (N - 1)^2 divisions, kept within one polyline record.
    ''' </summary>
    Friend Function VertexCurve(ByVal iCode As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef xO() As Single, ByRef yO() As Single) As Boolean
        Dim n, i As Integer
        Dim Pt() As CadPoint
        Dim Pc() As CadPoint
        n = UBound(xV)
        If n < 2 Then Exit Function
        ReDim Pt(n - 1)
        For i = 1 To n
            Pt(i - 1).X = xV(i)
            Pt(i - 1).Y = yV(i)
        Next i
        ReDim Pc(Math.Min(15 + (n - 1) * (n - 1), 1199))
        Select Case iCode
            Case 506
                C_Spline(Pt, Pc)
            Case 507
                T_Spline(Pt, 1, Pc)
            Case 508
                B_Spline(Pt, Math.Min(3, n), Pc)
            Case 509
                Bezier(Pt, Pc)
            Case 510
                B_Spline(Pt, Math.Min(4, n), Pc)
        End Select
        ReDim xO(UBound(Pc)) : ReDim yO(UBound(Pc))
        For i = 0 To UBound(Pc)
            xO(i) = Pc(i).X
            yO(i) = Pc(i).Y
        Next i
        VertexCurve = True
    End Function
End Class

Namespace avMath
    Partial Class cCyrazoMath
        ''' <summary>
        ''' Code 513 of the vertex engine (StartVertex): the length of the vertex string.
        ''' </summary>
        Friend Sub VertexLength(ByRef VertexSel As String, ByRef Mhkos As Single, ByRef ok As Single)
            MhkosVertex(VertexSel, Mhkos, ok)
        End Sub
    End Class
End Namespace

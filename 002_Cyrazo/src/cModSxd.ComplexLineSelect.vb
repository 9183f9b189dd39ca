' Tests whether a line drawn in a complex line style lies under the current selection box, and
' holds helpers for rich-text export, xlink property filtering and curve endpoint picking. The
' line test expands the line into its styled segments and checks each with SxdSelectLine. A call
' that leaves mselect at 0 counts as a hit. All geometry and property lookups go through the oMath
' and oProp entries chosen by avIndex.
Partial Friend Class cModSxd

    Sub New()
        ' avIndex picks which oMath and oProp instance every method here uses, so it must be set
        ' before any of them run.
        avIndex = prgGlobals.o_index
        oObjStr = New cAddString
        oObjStr.MaxBytes = 32000
    End Sub

    Function SxdSelectComplexLine(ByVal xx1 As Single, ByVal yy1 As Single, ByVal xx2 As Single, ByVal yy2 As Single, ByRef mDrawStyle As Short, ByRef mDrawClr As Short) As Boolean
        Dim LineStyle As String
        Dim nsegX1() As Single
        Dim nsegY1() As Single
        Dim nsegX2() As Single
        Dim nsegY2() As Single
        Dim nBulgeFactor() As Single
        Dim nIsComplexLine() As Single
        Dim nTotalPts As Integer
        Dim yBoxCenter As Single, xBoxCenter As Single
        Dim dToLine As Single
        Dim yFoot As Single, xFoot As Single
        Dim nSegmentCnt As Integer
        Dim ndx As Integer
        Dim msav As Short

        ' When endpointon is nonzero the function does no test and returns False.
        If endpointon = 0 Then
            msav = mselect
            prgGlobals.oMath(avIndex).LineCenter(selx1m, sely1m, selx2m, sely2m, xBoxCenter, yBoxCenter)
            prgGlobals.oMath(avIndex).VertFromPointToLine(xBoxCenter, yBoxCenter, xx1, yy1, xx2, yy2, xFoot, yFoot)
            prgGlobals.oMath(avIndex).Distance(xBoxCenter, yBoxCenter, xFoot, yFoot, dToLine)
            ' Quick reject: the perpendicular distance from the selection box centre to the line
            ' is compared with LineStyleScale. For example, with a scale of 2 and a distance of 3
            ' the result is False and no segments are built.
            If dToLine > prgGlobals.oProp(avIndex).LineStyleScale Then
                'show nothing
            Else
                LineStyle = prgGlobals.oProp(avIndex).GetLineStyle(mDrawStyle)
                nTotalPts = ModComplexLineTypes.DrawComplexLineTypes(xx1, yy1, xx2, yy2, prgGlobals.oProp(avIndex).LineStyleScale, LineStyle, nsegX1, nsegY1, nBulgeFactor, nsegX2, nsegY2, nIsComplexLine, avIndex)
                nSegmentCnt = nTotalPts
                ' A style that yields no segments falls back to testing the plain line from
                ' xx1,yy1 to xx2,yy2.
                If nSegmentCnt > 0 Then
                    ' mselect is forced to 1 first, so a 0 afterwards can only come from
                    ' SxdSelectLine. The loop stops at the first segment hit, with segments
                    ' indexed from 1.
                    mselect = 1
                    For ndx = 1 To nSegmentCnt
                        SxdSelectLine(nsegX1(ndx), nsegY1(ndx), nsegX2(ndx), nsegY2(ndx), mDrawClr)
                        If mselect = 0 Then
                            SxdSelectComplexLine = True
                            Exit For
                        End If
                    Next ndx
                Else
                    mselect = 1
                    SxdSelectLine(xx1, yy1, xx2, yy2, mDrawClr)
                    If mselect = 0 Then
                        SxdSelectComplexLine = True
                    End If
                End If
                ' Restores the caller's mselect, so the function reports a hit only through its
                ' return value.
                mselect = msav
            End If
        End If
    End Function

    Private Sub ExportDocumentToSVG(ByVal sKey As String, ByVal oDocument As cRichText, ByVal DocumentFontSize As Single, ByVal DocumentBoxPageWidth As Single)
        ' bDraw is set before DrawTheText so that the call draws with the given font size, page
        ' width and key.
        oDocument.bDraw = True
        oDocument.DrawTheText(DocumentFontSize, DocumentBoxPageWidth, sKey)
    End Sub


    Private Sub AddSVGLinks(ByRef sSVGLinks() As String, ByRef propCnt As Integer, ByRef sProperties() As String)
        Dim i As Short
        'Filter for xlink reference whose are preceded with xlink:
        Erase sSVGLinks
        If propCnt > 0 Then
            ' The loop starts at 1, so element 0 of sProperties is never tested. When propCnt is
            ' 0, sSVGLinks is left erased.
            For i = 1 To aLen(sProperties) - 1
                If InStr(sProperties(i), "xlink:") = 1 Then
                    If aLen(sSVGLinks) = 0 Then
                        ReDim sSVGLinks(0)
                    Else
                        ReDim Preserve sSVGLinks(aLen(sSVGLinks))
                    End If
                    sSVGLinks(aLen(sSVGLinks) - 1) = sProperties(i)
                End If
            Next
        End If
    End Sub

    Private Sub GetCurveSelectPoint(ByRef endp As Short, ByRef kselx1m As Single, ByRef ksely1m As Single, ByRef kselx2m As Single, ByRef ksely2m As Single, ByRef ux1 As Single, ByRef uy1 As Single, ByRef ux2 As Single, ByRef uy2 As Single)
        Dim mx1 As Single, my1 As Single
        Dim qx As Single, qy As Single, d1 As Single, d2 As Single
        ' With endp 1, the box collapses to whichever endpoint lies nearer its centre. For a
        ' centre at (0,0) with endpoints (1,0) and (5,0), the box becomes (1,0)-(1,0). On a tie
        ' the second endpoint wins.
        If endp = 1 Then
            prgGlobals.oMath(avIndex).LineCenter(kselx1m, ksely1m, kselx2m, ksely2m, qx, qy)
            prgGlobals.oMath(avIndex).Distance(qx, qy, ux1, uy1, d1)
            prgGlobals.oMath(avIndex).Distance(qx, qy, ux2, uy2, d2)
            If d1 < d2 Then
                mx1 = ux1 : my1 = uy1
            Else
                mx1 = ux2 : my1 = uy2
            End If
            kselx1m = mx1 : ksely1m = my1 : kselx2m = mx1 : ksely2m = my1
        End If
    End Sub
End Class

' Turns packed curve records into drawable segments, measurements and DXF output. A record is a
' 2-character type code read with cvi, then 4-character fields read with cvs: three points, or two
' end points and a center, at characters 3 to 38, and a 3x3 matrix at characters 39 to 74.
' GetCurveXYZ expands a record into segment arrays. Entry 0 of those arrays holds the corners from
' VerticesBorder, and entries 1 onward hold consecutive arc segments; the copy, vertex, border,
' perimeter and DXF routines all read that layout. IsCurveArc decides when a record can be handled
' as a true arc rather than as segments. The property helpers convert records to and from Single
' arrays whose element 0 carries the type code, and most routines reach their settings and helpers
' through oProp, oMath and similar arrays indexed by mIndex.
Imports System.Math

Module prgCurves
''' <summary>
''' Single-precision pi used by the sector area and arc length formulas in GetCurveArea and
''' GetCurvePerimeter.
''' </summary>
Private Const m_Pi As Single = 3.14159265

''' <summary>
''' Type codes stored in a record's first two characters; any other code makes GetCurveXYZ return 0
''' and IsCurveArc return False.
''' </summary>
Enum CyrazoCurveType
    Arc3Points = 1
    Arc2PointsCenter
End Enum

'entrega listas de puntos de curva
'define numero de puntos si no existe o si CircleSectors = 0
Public Function GetCurveXYZ(ByVal sCurveData As String, ByRef ux1() As Single, _
                            ByRef uy1() As Single, ByRef uz1() As Single, _
                            ByRef ux2() As Single, ByRef uy2() As Single, _
                            ByRef uz2() As Single, ByRef mIndex As Integer) As Integer
'-----------------------------------------------------------------------------------
    Dim ix As Short, i As Integer
    Dim CircleSectors As Integer
    
    ' Chooses how many pieces to cut the arc into, then builds, cleans and transforms the arc
    ' vertices and returns them as segments. A CircleSectors setting of 0 or 1 falls back to 72,
    ' and the value is then halved, so the default gives 36; ArcSegmentsLength can replace that
    ' count below. Unknown types and failed geometry steps return 0 and leave the output arrays
    ' untouched.
    CircleSectors = oProp(mIndex).CircleSectors
    If (CircleSectors <= 1) Then CircleSectors = 72
    ' Assigning the quotient to an Integer rounds it: 72 gives 36, while an odd setting such as 5
    ' gives 2.5, which VB's banker's rounding turns into 2.
    CircleSectors = CircleSectors / 2
    Dim xV() As Single, yV() As Single, zV() As Single
    Dim nVert As Integer
    Dim x0 As Single, y0 As Single, x1 As Single, y1 As Single, x2 As Single
    Dim y2 As Single, x3 As Single, y3 As Single
    Dim z1 As Single, z2 As Single, z3 As Single
    Dim xc As Single, yc As Single, zc As Single, rad As Single
    Dim xp As Single, yp As Single, xm As Single, ym As Single
    Dim xa As Single, ya As Single, xb As Single, yb As Single
    Dim x As Single, y As Single, z As Single
    Dim dx As Single, dy As Single, dz As Single
    Dim rot As Single
    Dim nc As Integer
    Dim Mat(,) As Single, ii As Integer, j As Integer
    
    ix = cvi(Mid$(sCurveData, 1, 2))
    Select Case ix
        Case CyrazoCurveType.Arc3Points
            'arco de 3 puntos
            
            'primer punto
            x1 = cvs(Mid$(sCurveData, 3, 4))
            y1 = cvs(Mid$(sCurveData, 7, 4))
            z1 = cvs(Mid$(sCurveData, 11, 4))
            'segundo punto
            x2 = cvs(Mid$(sCurveData, 15, 4))
            y2 = cvs(Mid$(sCurveData, 19, 4))
            z2 = cvs(Mid$(sCurveData, 23, 4))
            'tercer punto
            x3 = cvs(Mid$(sCurveData, 27, 4))
            y3 = cvs(Mid$(sCurveData, 31, 4))
            z3 = cvs(Mid$(sCurveData, 35, 4))
            
            ' With ii at 35, the nine matrix fields run from character 39 to 74, right after the
            ' point fields; TransformCurve and IsCurveArc use the same offsets.
            ii = 35
            ReDim Mat(3, 3)
            'inicio datos de matriz coordenadas-objeto
            Mat(1, 1) = cvs(Mid$(sCurveData, ii + 4, 4))
            Mat(1, 2) = cvs(Mid$(sCurveData, ii + 8, 4))
            Mat(1, 3) = cvs(Mid$(sCurveData, ii + 12, 4))
            Mat(2, 1) = cvs(Mid$(sCurveData, ii + 16, 4))
            Mat(2, 2) = cvs(Mid$(sCurveData, ii + 20, 4))
            Mat(2, 3) = cvs(Mid$(sCurveData, ii + 24, 4))
            Mat(3, 1) = cvs(Mid$(sCurveData, ii + 28, 4))
            Mat(3, 2) = cvs(Mid$(sCurveData, ii + 32, 4))
            Mat(3, 3) = cvs(Mid$(sCurveData, ii + 36, 4))
            
            If oMath(mIndex).CircleFromThreePoints(x1, y1, x2, y2, x3, y3, _
                                            xc, yc, rad) Then
                oMath(mIndex).LineCenter(x1, y1, x2, y2, xm, ym)
                oMath(mIndex).LineInclination(x1, y1, x2, y2, rot)
                ' Builds a second point 10 units from the chord midpoint at right angles to the
                ' chord, so (xm,ym)-(xp,yp) lies across the chord's middle. The third point is
                ' projected onto that line to give (xa,ya), which GetArcVertices receives in the
                ' slot the other case fills with the center.
                PolarPoint(xm, ym, 10, rot + 90, xp, yp)
                oMath(mIndex).VertFromPointToLine(x3, y3, xm, ym, xp, yp, xa, ya)
                ' A nonzero segment length replaces the sector count with the circumference
                ' divided by that length, kept between MinCircleSectors and MaxCircleSectors; for
                ' example, radius 10 and length 2 give Int(62.83 / 2) = 31 before clamping.
                If (oProp(mIndex).ArcSegmentsLength <> 0) Then
                    '2 * m_PI * r
                    CircleSectors = Int(6.28318531 * rad / oProp(mIndex).ArcSegmentsLength)
                    If (CircleSectors < oProp(mIndex).MinCircleSectors) Then
                        CircleSectors = oProp(mIndex).MinCircleSectors
                    End If
                    If (CircleSectors > oProp(mIndex).MaxCircleSectors) Then
                        CircleSectors = oProp(mIndex).MaxCircleSectors
                    End If
                End If
                If oMath(mIndex).GetArcVertices(x1, y1, x2, y2, xa, ya, CircleSectors, _
                                            xV, yV, zV, False) Then
                    ' FixArcPoints compares vertices exactly against the record's stored end
                    ' points, which are never passed through the matrix, so it runs before
                    ' TransformVertices.
                    FixArcPoints(xV, yV, zV, x1, y1, z1, x2, y2, z2)
                    oMath(mIndex).TransformVertices(Mat, xV, yV)
                    ' The arrays are sized generously here and trimmed by ReDim Preserve once the
                    ' real segment count j is known.
                    nVert = 2 * UboundSngX(xV) - 1
                    'nVert es la cantidad total de vértices
                    ReDim ux1(nVert)
                    ReDim uy1(nVert)
                    ReDim uz1(nVert)
                    ReDim ux2(nVert)
                    ReDim uy2(nVert)
                    ReDim uz2(nVert)
                    
                    'usa este procedimiento para que el ultimo punto sea menor
                    'el ultimo de las líneas se usan para las sombras
                    oMath(mIndex).VerticesBorder(xV, yV, x0, y0, xb, yb)
                    ux1(0) = x0
                    uy1(0) = y0
                    uz1(0) = z1
                    ux2(0) = xb
                    uy2(0) = yb
                    uz2(0) = z1
                    j = 0
                    ' Segment j joins vertex i to vertex i+1, so n vertices give n-1 segments; for
                    ' example, vertices 1 to 37 yield j = 36.
                    For i = 1 To UboundSngX(xV) - 1
                        j = j + 1
                        ux1(j) = xV(i)
                        uy1(j) = yV(i)
                        uz1(j) = zV(i)
                        ux2(j) = xV(i + 1)
                        uy2(j) = yV(i + 1)
                        uz2(j) = zV(i + 1)
                    Next i
                    'para terminar la ultima línea de sombras está en el ultimo punto
                    ReDim Preserve ux1(j), uy1(j), uz1(j), ux2(j), uy2(j), uz2(j)
                    GetCurveXYZ = j  'cantidad de segmentos de rectas internas
                End If 'GetArcVertices
            End If 'CircleFromThreePoints
        ' Same layout as the three-point case, except that characters 27-38 hold the center, so no
        ' circle has to be solved.
        Case CyrazoCurveType.Arc2PointsCenter
            'arco de 2 puntos y el centro
            
            'primer punto
            x1 = cvs(Mid$(sCurveData, 3, 4))
            y1 = cvs(Mid$(sCurveData, 7, 4))
            z1 = cvs(Mid$(sCurveData, 11, 4))
            'segundo punto
            x2 = cvs(Mid$(sCurveData, 15, 4))
            y2 = cvs(Mid$(sCurveData, 19, 4))
            z2 = cvs(Mid$(sCurveData, 23, 4))
            'xc,yc,zc
            xc = cvs(Mid$(sCurveData, 27, 4))
            yc = cvs(Mid$(sCurveData, 31, 4))
            zc = cvs(Mid$(sCurveData, 35, 4))
            
            ii = 35
            ReDim Mat(3, 3)
            'inicio datos de matriz coordenadas-objeto
            Mat(1, 1) = cvs(Mid$(sCurveData, ii + 4, 4))
            Mat(1, 2) = cvs(Mid$(sCurveData, ii + 8, 4))
            Mat(1, 3) = cvs(Mid$(sCurveData, ii + 12, 4))
            Mat(2, 1) = cvs(Mid$(sCurveData, ii + 16, 4))
            Mat(2, 2) = cvs(Mid$(sCurveData, ii + 20, 4))
            Mat(2, 3) = cvs(Mid$(sCurveData, ii + 24, 4))
            Mat(3, 1) = cvs(Mid$(sCurveData, ii + 28, 4))
            Mat(3, 2) = cvs(Mid$(sCurveData, ii + 32, 4))
            Mat(3, 3) = cvs(Mid$(sCurveData, ii + 36, 4))
            
            ' The radius is the distance from the first point to the stored center; the sector
            ' count is then derived and clamped as in the three-point case.
            If Not oProp(mIndex).ArcSegmentsLength = 0 Then
                oMath(mIndex).Distance(x1, y1, xc, yc, rad)
                '2 * m_PI * r
                CircleSectors = Int(6.28318531 * rad / oProp(mIndex).ArcSegmentsLength)
                If (CircleSectors < oProp(mIndex).MinCircleSectors) Then
                    CircleSectors = oProp(mIndex).MinCircleSectors
                End If
                If (CircleSectors > oProp(mIndex).MaxCircleSectors) Then
                    CircleSectors = oProp(mIndex).MaxCircleSectors
                End If
            End If
            ' Only GetArcVertices can stop this branch; the FixArcPoints result is not checked, so
            ' its arrays pass through unchanged when it returns False.
            If oMath(mIndex).GetArcVertices(x1, y1, x2, y2, xc, yc, CircleSectors, _
                                        xV, yV, zV, False) Then
                FixArcPoints(xV, yV, zV, x1, y1, z1, x2, y2, z2)
                oMath(mIndex).TransformVertices(Mat, xV, yV)
                nVert = 2 * UboundSngX(xV) - 1
                'nVert es la cantidad total de vértices
                ReDim ux1(nVert)
                ReDim uy1(nVert)
                ReDim uz1(nVert)
                ReDim ux2(nVert)
                ReDim uy2(nVert)
                ReDim uz2(nVert)
                
                ' As in the three-point case, entry 0 gets the VerticesBorder corners and the
                ' first point's z, which GetCurveBorder relies on.
                oMath(mIndex).VerticesBorder(xV, yV, x0, y0, xb, yb)
                ux1(0) = x0
                uy1(0) = y0
                uz1(0) = z1
                ux2(0) = xb
                uy2(0) = yb
                uz2(0) = z1
                j = 0
                For i = 1 To UboundSngX(xV) - 1
                    j = j + 1
                    ux1(j) = xV(i)
                    uy1(j) = yV(i)
                    uz1(j) = zV(i)
                    ux2(j) = xV(i + 1)
                    uy2(j) = yV(i + 1)
                    uz2(j) = zV(i + 1)
                Next i
                'para terminar la ultima línea de sombras está en el ultimo punto
                ReDim Preserve ux1(j), uy1(j), uz1(j), ux2(j), uy2(j), uz2(j)
                GetCurveXYZ = j  'cantidad de segmentos de rectas internas
            End If 'GetArcVertices
    End Select
End Function

'Sobreescribe datos de matriz
Public Function TransformCurve(ByVal sCurveData As String, ByRef Mat3(,) As Single, ByRef mIndex As Integer) As String
'----------------------------------------------------------------------------------------------------------------

    Dim ix As Short, i As Integer, j As Integer
    Dim Mat(,) As Single
    Dim ii As Integer
    Dim ix2 As Short
    
    ' Multiplies the record's stored matrix by Mat3 and writes the product back into the same nine
    ' fields. Mid$ assignments replace characters in place, so the string keeps its length and its
    ' point fields. Other types come back as given, and because sCurveData is ByVal, only the
    ' returned string carries the change.
    ix = cvi(Mid$(sCurveData, 1, 2))
    Select Case ix
        Case CyrazoCurveType.Arc3Points, CyrazoCurveType.Arc2PointsCenter
            'inicio datos de matriz coordenadas-objeto
            ii = 35
            ReDim Mat(3, 3)
            Mat(1, 1) = cvs(Mid$(sCurveData, ii + 4, 4))
            Mat(1, 2) = cvs(Mid$(sCurveData, ii + 8, 4))
            Mat(1, 3) = cvs(Mid$(sCurveData, ii + 12, 4))
            Mat(2, 1) = cvs(Mid$(sCurveData, ii + 16, 4))
            Mat(2, 2) = cvs(Mid$(sCurveData, ii + 20, 4))
            Mat(2, 3) = cvs(Mid$(sCurveData, ii + 24, 4))
            Mat(3, 1) = cvs(Mid$(sCurveData, ii + 28, 4))
            Mat(3, 2) = cvs(Mid$(sCurveData, ii + 32, 4))
            Mat(3, 3) = cvs(Mid$(sCurveData, ii + 36, 4))
            
            ' The product is only in Mat after MATputRes, so the field writes must follow both
            ' calls.
            oMath(mIndex).MATmul(Mat, Mat3, ix2)
            oMath(mIndex).MATputRes(Mat, ix2)
            
            Mid$(sCurveData, ii + 4, 4) = Mks(Mat(1, 1))
            Mid$(sCurveData, ii + 8, 4) = Mks(Mat(1, 2))
            Mid$(sCurveData, ii + 12, 4) = Mks(Mat(1, 3))
            Mid$(sCurveData, ii + 16, 4) = Mks(Mat(2, 1))
            Mid$(sCurveData, ii + 20, 4) = Mks(Mat(2, 2))
            Mid$(sCurveData, ii + 24, 4) = Mks(Mat(2, 3))
            Mid$(sCurveData, ii + 28, 4) = Mks(Mat(3, 1))
            Mid$(sCurveData, ii + 32, 4) = Mks(Mat(3, 2))
            Mid$(sCurveData, ii + 36, 4) = Mks(Mat(3, 3))
    End Select
    TransformCurve = sCurveData
End Function

'Toma los datos de la curva de sCurveData y
'los coloca en sObjStr
Public Function PushCurveForCopy(ByRef sObjStr As cAddString, ByRef ObjIdent As String, _
                    ByRef kindline As Short, ByRef selcpos As Short, ByRef sxdarr() As Short, _
                    ByRef x1dist As Single, ByRef y1dist As Single, ByRef drawtrans As Short, _
                    ByRef sCurveData As String, ByRef mIndex As Integer) As Boolean
'----------------------------------------------------------------------------------
'Is used to put lines
    Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
    Dim x3 As Single, y3 As Single, x4 As Single, y4 As Single
    Dim z1 As Single, z2 As Single
    Dim pntrans As String
    Dim x As Single, y As Single, z As Single, w As Single
    Dim ix As Short, jx As Short, ix2 As Short, kx As Short
    Dim Mat(3, 3) As Single
    Dim arr() As Single, arr2() As Single
    Dim arr3() As Single, arr4() As Single
    Dim arr5() As Single, arr6() As Single
    
    ' pntrans is Chr$(1) when oDim(mIndex).SetProperty is off and Chr$(0) when it is on; the same
    ' flag decides below whether WriteInSxd runs.
    If Not oDim(mIndex).SetProperty Then
        pntrans = Chr$(1)
    Else
        pntrans = Chr$(0)
    End If
    ' An identity matrix moved by (x1dist, y1dist) is folded into the record, so the ByRef
    ' sCurveData the caller gets back is the shifted curve.
    MATidn(Mat)
    oMath(mIndex).Move2dMat(x1dist, y1dist, ix2, Mat)
    sCurveData = TransformCurve(sCurveData, Mat, mIndex)
    
    ' Only entry 0 is used, and its border corners become the six values written after the header.
    ' A record that GetCurveXYZ cannot expand leaves arr unset, and the function then returns
    ' False without adding anything.
    GetCurveXYZ(sCurveData, arr, arr2, arr3, arr4, arr5, arr6, mIndex)
    If arr Is Nothing Then Exit Function
    x1 = arr(0)
    y1 = arr2(0)
    z1 = arr3(0)
    x2 = arr4(0)
    y2 = arr5(0)
    z2 = arr6(0)
    
    ' The Add calls fix the record order: the six header strings, the optional WriteInSxd step,
    ' the border packed by FnMks6, then the curve data.
    sObjStr.BeginAdd()
    sObjStr.Add6Strings(Chr$(1), Chr$(1), pntrans, Chr$(1), Chr$(kindline), ObjIdent)
    
    If Not oDim(mIndex).SetProperty Then
        SegofDynar(VarPtr(sxdarr, 0), kx, ix)
        Call WriteInSxd(drawtrans, kx, ix, selcpos, jx)
    End If
    
    sObjStr.AddString(FnMks6(x1, y1, z1, x2, y2, z2))
    ' The Mki length prefix marks where the variable-length curve data ends.
    sObjStr.Add2Strings(Mki(Len(sCurveData)), sCurveData)
    ' Returns True once the record is added.
    PushCurveForCopy = True
    
End Function

''' <summary>
''' Draws a preview of segments 1 to j shifted by (x1dist, y1dist) through SxdLineEx, skipping entry
''' 0, which in GetCurveXYZ's layout holds corners rather than a segment. Zoom-bitmap drawing is
''' paused for the loop and then set back to its previous value, so a pause the caller already set
''' stays in effect. Nothing is drawn when UboundSngX returns 0.
''' </summary>
Public Sub ShowMoveCurve(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                        ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, _
                        ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                        ByRef sProperties() As String, ByRef x1dist As Single, _
                        ByRef y1dist As Single, ByRef mIndex As Integer)
'---------------------------------------------------------------------------------------
    Dim i As Integer, j As Integer, isBitmapDrawing As Boolean

    j = UboundSngX(x1)
    If j <> 0 Then
        isBitmapDrawing = oBmpScreen(mIndex).oZoomBitmap.PauseBitmapDraw
        oBmpScreen(mIndex).oZoomBitmap.PauseBitmapDraw = True
      
        For i = 1 To j
            Call oModSxd(mIndex).SxdLineEx(x1(i) + x1dist, y1(i) + y1dist, x2(i) + x1dist, _
                                           y2(i) + y1dist, iClr, iWidth, iStyle)
        Next i
        oBmpScreen(mIndex).oZoomBitmap.PauseBitmapDraw = isBitmapDrawing
    End If
End Sub

''' <summary>
''' Returns True with the center, start and end points when the record can be treated as a circular
''' arc, and False otherwise; the callers then fall back to GetCurveXYZ's segments. The outputs may
''' be left unset when it returns False.
''' </summary>
Public Function IsCurveArc(ByVal sCurveData As String, ByRef xc As Single, ByRef yc As Single, _
                    ByRef zc As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                    ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, _
                    ByRef mIndex As Integer) As Boolean
'-----------------------------------------------------------------------------------------------
    Dim ix As Short
    Dim Mat(3, 3) As Single
    Dim i As Integer, j As Integer
    Dim x3 As Single, y3 As Single, z3 As Single
    Dim xm As Single, ym As Single, arcrad As Single, rot As Single
    Dim arcincl1 As Single, arcincl2 As Single, arcextent As Single
    Dim xa As Single, ya As Single, arcextent2 As Single, deltaextent As Single
    Dim Rotated As Boolean, tmp As Single
    
    i = 35

    Mat(1, 1) = cvs(Mid$(sCurveData, i + 4, 4))
    Mat(1, 2) = cvs(Mid$(sCurveData, i + 8, 4))
    Mat(1, 3) = cvs(Mid$(sCurveData, i + 12, 4))
    Mat(2, 1) = cvs(Mid$(sCurveData, i + 16, 4))
    Mat(2, 2) = cvs(Mid$(sCurveData, i + 20, 4))
    Mat(2, 3) = cvs(Mid$(sCurveData, i + 24, 4))
    Mat(3, 1) = cvs(Mid$(sCurveData, i + 28, 4))
    Mat(3, 2) = cvs(Mid$(sCurveData, i + 32, 4))
    Mat(3, 3) = cvs(Mid$(sCurveData, i + 36, 4))

    '13-mar-2017 no hay proyecciones de arcos
    Rotated = (Fnzero(Abs(Mat(1, 1)) - Abs(Mat(2, 2))) = 0)
    ' When any of these matrix conditions holds, the function exits with False before any point is
    ' read.
    If Rotated Or Fnzero(Abs(Mat(2, 1)) - Abs(Mat(1, 2))) = 0 Or Mat(1, 3) <> 0 Or Mat(2, 3) <> 0 Or Mat(3, 3) <> 1 Then GoTo IsCurveArcNoProjectionAllow

    j = cvi(Mid$(sCurveData, 1, 2))
    Select Case j
        Case CyrazoCurveType.Arc3Points
            x1 = cvs(Mid$(sCurveData, 3, 4))
            y1 = cvs(Mid$(sCurveData, 7, 4))
            z1 = cvs(Mid$(sCurveData, 11, 4))
            x2 = cvs(Mid$(sCurveData, 15, 4))
            y2 = cvs(Mid$(sCurveData, 19, 4))
            z2 = cvs(Mid$(sCurveData, 23, 4))
            x3 = cvs(Mid$(sCurveData, 27, 4))
            y3 = cvs(Mid$(sCurveData, 31, 4))
            z3 = cvs(Mid$(sCurveData, 35, 4))
            ' zc comes from the first point's z, because three-point records store no center.
            zc = z1
            If oMath(mIndex).CircleFromThreePoints(x1, y1, x2, y2, x3, y3, _
                              xc, yc, arcrad) Then
                zc = z1
                oMath(mIndex).LineCenter(x1, y1, x2, y2, xm, ym)
                oMath(mIndex).LineInclination(x1, y1, x2, y2, rot)
                PolarPoint(xm, ym, 10, rot + 90, xa, ya)
                oMath(mIndex).VertFromPointToLine(x3, y3, xm, ym, xa, ya, xc, yc)
            End If
        Case CyrazoCurveType.Arc2PointsCenter
            'arco de 2 puntos y el centro
            'primer punto
            x1 = cvs(Mid$(sCurveData, 3, 4))
            y1 = cvs(Mid$(sCurveData, 7, 4))
            z1 = cvs(Mid$(sCurveData, 11, 4))
            'segundo punto
            x2 = cvs(Mid$(sCurveData, 15, 4))
            y2 = cvs(Mid$(sCurveData, 19, 4))
            z2 = cvs(Mid$(sCurveData, 23, 4))
            xc = cvs(Mid$(sCurveData, 27, 4))
            yc = cvs(Mid$(sCurveData, 31, 4))
            zc = cvs(Mid$(sCurveData, 35, 4))
        Case Else
            GoTo IsCurveArcNoProjectionAllow
    End Select
    
    'transforma puntos (no la curva)
    oMath(mIndex).LineInclination(x1, y1, xc, yc, arcincl1)
    oMath(mIndex).LineInclination(x2, y2, xc, yc, arcincl2)
    arcextent = arcincl2 - arcincl1
    If arcextent < 0 Then arcextent = 360 + arcextent

    ' The same sweep is measured again after the three points go through Mat, so the two sweeps
    ' can be compared below.
    oMath(mIndex).Transform2xy(x1, y1, Mat)
    oMath(mIndex).Transform2xy(x2, y2, Mat)
    oMath(mIndex).Transform2xy(xc, yc, Mat)
    oMath(mIndex).LineInclination(x1, y1, xc, yc, arcincl1)
    oMath(mIndex).LineInclination(x2, y2, xc, yc, arcincl2)
    oMath(mIndex).LineInclination(x1, y1, xc, yc, arcincl1)
    oMath(mIndex).LineInclination(x2, y2, xc, yc, arcincl2)
    arcextent2 = arcincl2 - arcincl1
    If arcextent2 < 0 Then arcextent2 = 360 + arcextent2
            
    ' When Fnzero reports no difference between the sweeps before and after the transform, the end
    ' points are swapped before being returned.
    deltaextent = arcextent - arcextent2
    If Fnzero(deltaextent) = 0 Then Swap(x1, x2): Swap(y1, y2)

    ' On True, x and y of the points and the center are the values after Transform2xy, while the z
    ' values are returned as stored.
    IsCurveArc = True
IsCurveArcNoProjectionAllow:
End Function
    
''' <summary>
''' Unpacks a record into xyz: element 0 gets the type code and each following element one
''' 4-character field, in record order. A 74-character record gives 72 / 4 = 18 fields, so xyz runs
''' 0..18, with the points in 1..9 and the matrix in 10..18. An empty string returns False and
''' leaves xyz as it was.
''' </summary>
Public Function GetPropertiesCurve(ByVal sCurveData As String, ByRef xyz() As Single) As Boolean
'------------------------------------------------------------------------------------------
'return sCurveData datas on an array
    Dim ix As Short, i As Integer
    If Len(sCurveData) = 0 Then Exit Function 'falla
    ix = cvi(Mid$(sCurveData, 1, 2))
    sCurveData = Right$(sCurveData, Len(sCurveData) - 2)
    ReDim xyz(Len(sCurveData) / 4)
    xyz(0) = ix
    For i = 1 To UBound(xyz)
        xyz(i) = cvs(Mid$(sCurveData, 1 + (i - 1) * 4, 4))
    Next i
    GetPropertiesCurve = True
End Function

''' <summary>
''' Packs xyz into a record: the type code from element 0, then each element as a 4-character field.
''' The result is returned only when its length matches sCurveData, so a changed field count yields
''' no string. An xyz whose upper bound is 0 also yields none, because it carries only the type.
''' </summary>
Public Function SetPropertiesCurve(ByVal sCurveData As String, ByRef xyz() As Single) As String
'---------------------------------------------------------------------------------------------
    Dim i As Integer, ix As Short
    Dim sData As String
    
    If UboundSngX(xyz) = 0 Then
    
        'falla porque dim(0) of xyz tiene que
        'llevar la identificacion del tipo de curva
    Else
        sData = Space$(UBound(xyz) * 4)
        ix = CShort(xyz(0))
        For i = 1 To UBound(xyz)
            Mid$(sData, 1 + (i - 1) * 4, 4) = Mks(xyz(i))
        Next i
        If Len(sCurveData) = Len(Mki(ix) & sData) Then
            SetPropertiesCurve = Mki(ix) & sData
        End If
    End If
End Function

''' <summary>
''' Builds a record from xyz without any length check: element 0 becomes the type code and elements
''' 1 to UboundSngX(xyz) are appended as fields, so 18 fields give 2 + 72 = 74 characters. The area,
''' perimeter, vertex and border routines all start from this string.
''' </summary>
Public Function CreateCurveStr(ByRef xyz() As Single) As String
'--------------------------------------------------------------
    Dim sCurveData As String, i As Integer, ix As Short
    
    ix = CShort(xyz(0))
    sCurveData = Mki(ix)
    For i = 1 To UboundSngX(xyz)
        sCurveData = sCurveData + Mks(xyz(i))
    Next i
    CreateCurveStr = sCurveData
End Function

''' <summary>
''' Arcs accepted by IsCurveArc give a circular sector's area, and anything else the area of its
''' segment vertices. The result is 0 when no vertices are produced or CrossVertices reports a
''' crossing outline.
''' </summary>
Public Function GetCurveArea(ByRef xyz() As Single, ByRef mIndex As Integer) As Single
'-------------------------------------------------------------------------------------
    Dim sCurveData As String, Area As Single
    Dim xV() As Single, yV() As Single, zV() As Single
    Dim x As Single, y As Single, z As Single
    Dim w As Single, h As Single, r As Single, angIni As Single
    Dim angFin As Single, xm As Single, ym As Single, d As Single
    
    sCurveData = CreateCurveStr(xyz)
    
    If Len(sCurveData) = 0 Then Exit Function
    
    ' IsCurveArc fills x,y with the center, xm,ym with the start and w,h with the end; d and r
    ' receive z values here and are reused below as the radius and the sweep.
    If IsCurveArc(sCurveData, x, y, z, xm, ym, d, w, h, r, mIndex) Then
        oMath(mIndex).LineInclination(xm, ym, x, y, angIni)
        oMath(mIndex).LineInclination(w, h, x, y, angFin)
        ' The sweep from start to end is wrapped past 360: start 300 and end 30 give 390 - 300 =
        ' 90. With radius 10, the area is then pi * 100 * 0.25, about 78.54.
        If angFin < angIni Then angFin = 360 + angFin
        r = angFin - angIni
        oMath(mIndex).Distance(xm, ym, x, y, d)
        GetCurveArea = m_Pi * d ^ 2 * (r / 360)
        Exit Function
    End If
    
    If GetCurveVertices(xyz, xV, yV, zV, mIndex) = 0 Then Exit Function
    If oMath(mIndex).CrossVertices(xV, yV) Then Exit Function
    If oMath(mIndex).VerticesArea(xV, yV, Area) Then
        GetCurveArea = Area
    End If
End Function

''' <summary>
''' Gives the arc length for arcs accepted by IsCurveArc and the sum of segment lengths otherwise,
''' with the same outputs and reuse of d and r as GetCurveArea.
''' </summary>
Public Function GetCurvePerimeter(ByRef xyz() As Single, ByRef mIndex As Integer) As Single
'-------------------------------------------------------------------------------------
    Dim sCurveData As String, ObjPerim As Single, CumObjPerim As Single
    Dim i As Integer, nc As Integer
    Dim x1() As Single, y1() As Single, z1() As Single
    Dim x2() As Single, y2() As Single, z2() As Single
    Dim x As Single, y As Single, z As Single
    Dim w As Single, h As Single, r As Single, angIni As Single
    Dim angFin As Single, xm As Single, ym As Single, d As Single
    
    sCurveData = CreateCurveStr(xyz)
    
    If Len(sCurveData) = 0 Then Exit Function
    
    If IsCurveArc(sCurveData, x, y, z, xm, ym, d, w, h, r, mIndex) Then
        oMath(mIndex).LineInclination(xm, ym, x, y, angIni)
        oMath(mIndex).LineInclination(w, h, x, y, angFin)
        If angFin < angIni Then angFin = 360 + angFin
        r = angFin - angIni
        oMath(mIndex).Distance(xm, ym, x, y, d)
        ' With radius 10 and a 90 degree sweep, the result is 2 * pi * 10 * 0.25, about 15.71.
        ObjPerim = 2 * m_Pi * d
        GetCurvePerimeter = ObjPerim * (r / 360)
        Exit Function
    End If
    
    nc = GetCurveXYZ(sCurveData, x1, y1, z1, x2, y2, z2, mIndex)
    
    ObjPerim = 0
    CumObjPerim = 0
    
    ' The loop starts at 1 because entry 0 holds corners; nc of 0 leaves the loop empty and
    ' returns 0.
    For i = 1 To nc
        
        oMath(mIndex).Distance(x1(i), y1(i), x2(i), y2(i), ObjPerim)
        CumObjPerim = CumObjPerim + ObjPerim
        
    Next i
    GetCurvePerimeter = CumObjPerim
End Function

''' <summary>
''' Chains GetCurveXYZ's segments into one vertex list: vertex 1 is the start of segment 1 and each
''' segment adds its end, so nc segments fill indexes 1 to nc + 1 and leave index 0 at 0. Returns 0
''' for an empty record or one that yields no segments, otherwise UboundSngX of the list.
''' </summary>
Public Function GetCurveVertices(ByRef xyz() As Single, ByRef xV() As Single, _
                                ByRef yV() As Single, ByRef zV() As Single, _
                                ByRef mIndex As Integer) As Integer
'------------------------------------------------------------------------------
    Dim i As Integer, nc As Integer, ix As Integer
    Dim x1() As Single, y1() As Single, z1() As Single
    Dim x2() As Single, y2() As Single, z2() As Single
    Dim sCurveData As String
    
    sCurveData = CreateCurveStr(xyz)
    
    If Len(sCurveData) = 0 Then Exit Function
    
    nc = GetCurveXYZ(sCurveData, x1, y1, z1, x2, y2, z2, mIndex)
    
    If nc = 0 Then Exit Function
    ReDim xV(nc + 1), yV(nc + 1), zV(nc + 1)
    
    ix = 1
    xV(ix) = x1(1) 'x1, y1 es siempre 1, x2, y2, es el extremo
    yV(ix) = y1(1)
    zV(ix) = z1(1)
    For i = 1 To nc
        ix = ix + 1
        xV(ix) = x2(i)
        yV(ix) = y2(i)
        zV(ix) = z2(i)
    Next i
    GetCurveVertices = UboundSngX(xV)
    
End Function

''' <summary>
''' Reports the extent kept in entry 0 of GetCurveXYZ's arrays, taking the start arrays as the
''' minimum and the end arrays as the maximum. Both z values equal the first point's z, because
''' GetCurveXYZ writes z1 there. Returns False when the record cannot be expanded.
''' </summary>
Public Function GetCurveBorder(ByRef xyz() As Single, _
                            ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, _
                            ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single, _
                            ByRef mIndex As Integer) As Boolean
'------------------------------------------------------------------------------
    Dim xV() As Single, yV() As Single, zV() As Single, i As Integer, nc As Integer
    Dim x() As Single, y() As Single, z() As Single
    Dim sCurveData As String
    
    sCurveData = CreateCurveStr(xyz)
    
    If Len(sCurveData) = 0 Then Exit Function
    
    Call GetCurveXYZ(sCurveData, xV, yV, zV, x, y, z, mIndex)
    If xV Is Nothing Then Exit Function
    xMin = xV(0)
    yMin = yV(0)
    zMin = zV(0)
    xMax = x(0)
    yMax = y(0)
    zMax = z(0)

    GetCurveBorder = True
End Function


''' <summary>
''' Rebuilds an arc vertex list so that it starts exactly at (x1,y1,z1), skips any vertex equal to
''' the one kept before it, and stops at the first vertex exactly equal to (x2,y2,z2). The arrays
''' are replaced, and True returned, only if a repeat was dropped or the end point was met. For
''' example, input vertices 1..5 where 3 repeats 2 and 4 equals the end point become start, 2, 4.
''' </summary>
Public Function FixArcPoints(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, _
                             ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                             ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single) As Boolean
'-----------------------------------------------------------------------------------------------
    Dim i As Integer, ii As Integer, ix As Integer, n As Integer
    Dim x() As Single, y() As Single, z() As Single
    
    n = UboundSngX(xV)
    ReDim x(n), y(n), z(n)
    ii = 1
    x(1) = x1
    y(1) = y1
    z(1) = z1
    For i = 2 To n
        ' A vertex equal to the last kept one is skipped, and skipping it marks the list as
        ' changed.
        If (xV(i) <> x(ii)) Or (yV(i) <> y(ii)) Or (zV(i) <> z(ii)) Then
            ii = ii + 1
            x(ii) = xV(i)
            y(ii) = yV(i)
            z(ii) = zV(i)
        Else
            ix = 1
        End If
        
        ' Stopping at the exact end point drops any vertices generated past it; the end vertex
        ' itself was already kept just above unless it repeated the previous one.
        If (xV(i) = x2) And (yV(i) = y2) And (zV(i) = z2) Then
            ix = 1
            Exit For
        End If
    Next i

    If ix = 1 Then
        ReDim Preserve x(ii), y(ii), z(ii)
        xV = x
        yV = y
        zV = z
        FixArcPoints = True
    End If
End Function

''' <summary>
''' Writes one DXF arc through NearDXFArc when IsCurveArc allows it, passing start, end and center
''' in that order. Otherwise the full arrays from GetCurveXYZ go to SetExternalLinesDXF. Unknown
''' types skip the arc test and take the segment path directly.
''' </summary>
Public Function SetCurveDXF(ByRef sCurveData As String, ByRef DrawLay As Short, _
                            ByRef isBlock As Short, ByRef cclr As Short, _
                            ByRef DrawClr As Short, ByRef iLineStyle As Short, ByRef mIndex As Integer) As Boolean
'-----------------------------------------------------------------------------------------------------
    Dim xx() As Single, yy() As Single, zz() As Single
    Dim uxx() As Single, uyy() As Single, uzz() As Single
    Dim ix As Short, ii As Integer
    Dim uxc As Single, uyc As Single, uzc As Single, urad As Single
    Dim u2xc As Single, u2yc As Single, u2zc As Single
    Dim ux2 As Single, uy2 As Single, uz2 As Single
    
    ix = cvi(Mid$(sCurveData, 1, 2))
    
    Select Case ix
        Case CyrazoCurveType.Arc3Points, CyrazoCurveType.Arc2PointsCenter
            If IsCurveArc(sCurveData, u2xc, u2yc, u2zc, uxc, uyc, uzc, ux2, uy2, uz2, mIndex) Then
                SetCurveDXF = oModCyrazo(mIndex).NearDXFArc(DrawLay, isBlock, uxc, uyc, uzc, ux2, uy2, uz2, u2xc, u2yc, _
                                u2zc, cclr, DrawClr, iLineStyle)
            Else
                GetCurveXYZ(sCurveData, xx, yy, zz, uxx, uyy, uzz, mIndex)
                SetCurveDXF = SetExternalLinesDXF(xx, yy, zz, uxx, uyy, uzz, DrawLay, _
                                isBlock, cclr, DrawClr, iLineStyle, mIndex)
            End If
        Case Else
            GetCurveXYZ(sCurveData, xx, yy, zz, uxx, uyy, uzz, mIndex)
            SetCurveDXF = SetExternalLinesDXF(xx, yy, zz, uxx, uyy, uzz, DrawLay, _
                            isBlock, cclr, DrawClr, iLineStyle, mIndex)
    End Select
    
    ' Returns what the writer above returned.
End Function

End Module

' Reads a DXF drawing as text and rebuilds its entities in the Cyrazo drawing selected by avIndex.
' ImportDXFFile converts the file's line ends if needed, stores the import options and calls
' BeginReadDXF. BeginReadDXF walks the group-code/value pairs as a state machine on iStatus. It
' fills the layer, style, linetype and block tables, and WriteObj stores each finished entity in
' memDXF (ordinary entities) or memBLK (entities inside a BLOCK definition). When the header gives
' no extents, CalcBorders makes one pass over the stored entities to find Minx..Maxy. StartImport
' then calls WriteElements with an identity matrix moved to the insertion point; WriteElements
' maps every vertex through a 3x3 matrix, issues Add_* calls, and recurses into memBLK for each
' INSERT or DIMENSION while saving matrices on the oldMat2D/m_Stack stack.
Option Strict Off
Option Explicit On
Imports Cyrazo.avMath
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' All import state lives in fields. ImportDXFFile sets avIndex and the options, BeginReadDXF
''' clears the entity, block, style and linetype tables before reading, and the drawing passes then
''' read those tables. Imports on one instance therefore have to run one after another.
''' </summary>
<System.Runtime.InteropServices.ProgId("cACADIn_NET.cACADIn")> _
Public Class cACADIn

    ''' <summary>
    ''' One stored DXF entity as BeginReadDXF collected it. elemType is the reader's iStatus code: 1
    ''' LINE, 2 SOLID, 3 LWPOLYLINE/POLYLINE, 4 TEXT/ATTRIB, 5 CIRCLE, 6 ARC, 7 INSERT, 10 POINT, 11
    ''' MTEXT, 14 DIMENSION, 15 ATTDEF, 16 3DFACE, 17 ELLIPSE, 18 SPLINE, 19 IMAGE, 20 IMAGEDEF.
    ''' Several fields are reused by several kinds, so what they mean depends on elemType.
    ''' </summary>
    Private Structure DXFElem
        Dim elemType As Short
        ''' <summary>
        ''' Group 70: the closed bit (1) and mesh bits of polylines, the invisible-edge bits of a
        ''' 3DFACE, and the spline flags.
        ''' </summary>
        Dim flag As Short
        Dim Layer As String
        ''' <summary>
        ''' Vertices are indexed from 0 and nv holds the last index. For most kinds each X code adds
        ''' a vertex, and the Y, Z and bulge codes then fill vertices already added.
        ''' </summary>
        Dim Vert() As Coord
        Dim nv As Short
        ''' <summary>
        ''' Group 62, or the layer color when the value was 256 (BYLAYER) or missing; 0 is BYBLOCK
        ''' and is resolved against the block color while drawing.
        ''' </summary>
        Dim Color As Short
        Dim Text As String
        Dim Angle As Single
        Dim ScaleX As Single
        Dim ScaleY As Single
        ''' <summary>
        ''' Group 40 for every kind: the text height, the radius of a circle or arc, and for an
        ''' ELLIPSE the ratio of minor to major axis.
        ''' </summary>
        Dim TextHeight As Single
        Dim TextJustify As Integer
        ''' <summary>
        ''' Name of the BLOCK definition that owns this entity. It is empty for entities outside
        ''' blocks, and WriteObj uses it to choose memDXF or memBLK.
        ''' </summary>
        Dim Block As String
        ''' <summary>
        ''' Group 2 of an INSERT or DIMENSION: the name of the block that WriteElements and
        ''' CalcBorders expand from memBLK.
        ''' </summary>
        Dim TextAttrib As String
        ''' <summary>
        ''' Group 51, the ARC end angle; Angle holds group 50, the start angle or text rotation.
        ''' </summary>
        Dim ang2 As Single
        ''' <summary>
        ''' Start and end widths read from a POLYLINE header (groups 40 and 41).
        ''' </summary>
        Dim pStartW As Single
        Dim pEndW As Single
        ''' <summary>
        ''' Group 6, kept only for LINE entities and mapped by CyrazoLineType.
        ''' </summary>
        Dim LineTypeName As String
        Dim TextInvisible As Boolean
        ''' <summary>
        ''' Groups 210/220/230 stored as integers. Only entities with X = Y = 0 are drawn, and z =
        ''' -1 selects the mirrored handling.
        ''' </summary>
        Dim Extrusion As ElemExtrusion
        ''' <summary>
        ''' ELLIPSE start and end parameters (groups 41 and 42) in radians; AngleD converts them to
        ''' degrees.
        ''' </summary>
        Dim StartAngle As Single
        Dim EndAngle As Single
        ''' <summary>
        ''' Group 340 of an IMAGE; it has to match the Handle of an IMAGEDEF record to find the
        ''' image file.
        ''' </summary>
        Dim ImageDefHandle As String
        Dim Handle As String
        ''' <summary>
        ''' Pixel size of an IMAGE from group 11 (X) and group 22 (Y); it is multiplied by the pixel
        ''' counts in Vert(1).
        ''' </summary>
        Dim PixelWidthX As Single
        Dim PixelWidthY As Single
        Dim PaperSpace As Boolean
        ''' <summary>
        ''' SPLINE groups 71 to 74: degree, knot count, control point count and fit point count.
        ''' </summary>
        Dim Degree As Short
        Dim ControlPointsCount As Short
        Dim KnotPointsCount As Short
        Dim FitPointsCount As Short
        ''' <summary>
        ''' Knot values sit at indices 1..KnotPointsCount; slot 0 is left empty by the reader.
        ''' </summary>
        Dim Knot() As Single
    End Structure

    ''' <summary>
    ''' memDXF and memBLK are 1-based, with slot 0 unused, because WriteObj raises the count before
    ''' writing. WriteElements and CalcBorders therefore loop from 1 to UBound.
    ''' </summary>
    Dim memDXF() As DXFElem
    Dim memBLK() As DXFElem
    Dim DXFCount As Integer
    Dim BLKCount As Integer

    ''' <summary>
    ''' Entries from the DXF LAYER table, 1-based, holding the upper-cased name and absolute color
    ''' for GetLayerColor.
    ''' </summary>
    Dim Layers() As rkLayer
    Dim nLayers As Integer
    ''' <summary>
    ''' BLOCK definitions in reading order: name (group 2), base point (groups 10/20) and flags
    ''' (group 70).
    ''' </summary>
    Dim Blocks() As rkBlock
    Dim nBlocks As Integer
    ''' <summary>
    ''' STYLE handles paired with their shape file names; AddCyrazoLineTypes uses them to resolve
    ''' shapes in complex linetypes.
    ''' </summary>
    Dim Styles() As rkStyle
    Dim nStyles As Integer

    ''' <summary>
    ''' LTYPE entries with their dash and shape elements; AddCyrazoLineTypes registers the unknown
    ''' ones as Cyrazo line styles.
    ''' </summary>
    Dim LineTypes() As LineType
    Dim nLineTypes As Integer
    ''' <summary>
    ''' True once the drawing extents are known, either from the $EXTMIN/$EXTMAX header or from
    ''' CalcBorders.
    ''' </summary>
    Dim fLim As Boolean
    Dim Maxx As Single
    Dim Maxy As Single
    Dim Minx As Single
    Dim Miny As Single
    ''' <summary>
    ''' Index into oProp, oCyrazo, oMath, oDim and oModSxd for the target drawing. Every Add helper
    ''' returns at once while it is 0.
    ''' </summary>
    Dim avIndex As Integer
    Dim fOkODX As Boolean
    ''' <summary>
    ''' Copy of the caller's sDxfProperties, passed unchanged to every Add_* call.
    ''' </summary>
    Dim sProp() As String

    Dim m_iWidth As Short
    Dim m_iStyle As Short
    Dim m_iPointStyle As Short
    ''' <summary>
    ''' Layer index that the Add helpers put new entities on; WriteElements sets it for each element
    ''' before drawing.
    ''' </summary>
    Dim m_iLayer As Short
    Dim m_iFontNumber As Short
    Dim m_iClr As Short
    Dim m_fNoText As Boolean
    Dim m_fNoBlock As Boolean
    Dim m_fNoDimension As Boolean
    ''' <summary>
    ''' Upper-cased filter made of bracketed layer names that fBadLayer checks; an empty string
    ''' draws all layers.
    ''' </summary>
    Dim m_sLayerNames As String
    ''' <summary>
    ''' The drawing's layer list from oProp.GetLayers: lCyrazoLayers entries, 0-based names, and
    ''' status values that SetLayer writes as 1 off/frozen, 2 locked, 3 both.
    ''' </summary>
    Dim lCyrazoLayers As Short
    Dim sLayerNames() As String
    Dim iStatus() As Short
    Dim fInitError As Boolean

    Private sReadStr As String
    Private m_Stack As Integer 'Number of wBlock calls
    ''' <summary>
    ''' Copies of the caller's matrix, one per WriteElements depth, indexed by m_Stack in the third
    ''' dimension. An INSERT can therefore overwrite mMat2D for its block and restore it afterwards.
    ''' </summary>
    Private oldMat2D(,,) As Single
    ''' <summary>
    ''' Separate math object used for matrix and distance helpers that do not go through
    ''' oMath(avIndex).
    ''' </summary>
    Private oMath1 As New cCyrazoMath
    ''' <summary>
    ''' Path of the original DXF file, not the converted temporary copy; its folder resolves image
    ''' and shape files.
    ''' </summary>
    Private m_sDxfFile As String

#Region " DXF Structures"

    ''' <summary>
    ''' A vertex. bulge is group 42, the tangent of a quarter of the arc's included angle for the
    ''' segment that starts at this vertex.
    ''' </summary>
    Private Structure Coord
        Dim X As Single
        Dim Y As Single
        Dim z As Single
        Dim bulge As Single
    End Structure

    ''' <summary>
    ''' One LTYPE element: group 49 dash length, 74 element type, 75 shape code, 340 style pointer,
    ''' 46 scale, 50 rotation, 44/45 offset and 9 text.
    ''' </summary>
    Private Structure LineTypeElem
        Dim DashDotSpaceLength As Single
        Dim ShapeFlag As Byte
        Dim ShapeCode As Integer
        Dim StylePointer As String
        Dim ShapeScale As Single
        Dim ShapeRotation As Single
        Dim OffsetX As Single
        Dim OffsetY As Single
        Dim Text As String
    End Structure

    Private Structure LineType
        Dim Name As String
        Dim ElemsCount As Short
        Dim Elems() As LineTypeElem
    End Structure

    Private Structure ElemExtrusion
        Dim X As Integer
        Dim Y As Integer
        Dim z As Integer
    End Structure

    ''' <summary>
    ''' A block definition as read from the BLOCK entity; flag bit 1 drives the color inheritance in
    ''' WriteElements.
    ''' </summary>
    Private Structure rkBlock
        Dim onoma As String
        Dim X As Single
        Dim Y As Single
        Dim flag As Byte
    End Structure

    Private Structure rkLayer
        Dim onoma As String
        Dim Visible As Boolean
        Dim Color As Integer
    End Structure

    Private Structure rkStyle
        Dim Handle As String
        Dim ShapeFileName As String
    End Structure

#End Region

    ''' <summary>
    ''' Draws every element of elem under the transform mMat2D. With sBlockName set, only that
    ''' block's elements are drawn and block colors apply; BlockColor -1 means no block color, and
    ''' iBlockLayer &gt; -1 moves all elements onto that layer. bColorByBlock and bColorByNextBlock
    ''' pass color inheritance down nested inserts, and bMirrorStatus flips once per mirror so bulge
    ''' signs follow. Elements are skipped when they are in paper space and ACADPaperSpaceOn is off,
    ''' or when they are on a filtered layer.
    ''' </summary>
    Private Sub WriteElements(ByRef elem() As DXFElem, ByRef mMat2D(,) As Single, Optional ByRef sBlockName As String = Nothing, Optional ByRef BlockColor As Short = -1, Optional ByRef iBlockLayer As Short = -1, Optional ByRef bColorByBlock As Boolean = False, Optional ByRef bColorByNextBlock As Boolean = False, Optional ByRef bMirrorStatus As Boolean = False)
        ' A runtime error jumps to cERR, which resumes at the statement after the failing one, so
        ' the loop goes on with the rest of the elements.
        On Error GoTo cERR

        Dim ix As Integer
        Dim m As Integer
        Dim i As Short
        Dim iOldColor As Short
        Dim iType As Short
        Dim pX As Single
        Dim pY As Single
        Dim pz As Single
        Dim p1 As Single
        Dim p2 As Single
        Dim p3 As Single
        Dim p4 As Single
        Dim fMirror1 As Boolean
        Dim fMirror2 As Boolean
        Dim fMirrorstatus As Boolean
        Dim fFace As Boolean
        Dim TextStr As String
        Dim TextHeight As Single
        Dim TextJustify As Integer
        Dim StrRot As Single
        Dim dir1 As Short
        Dim ScaleX As Single
        Dim ScaleY As Single
        Dim ixScale As Single
        Dim iyScale As Single
        Dim done As Short
        Dim RotY As Single
        Dim InsX As Single
        Dim InsY As Single
        Dim InsRotZ As Single
        Dim p5 As Single
        Dim p6 As Single
        Dim mat3x3(,) As Single
        Dim crb As Single
        Dim cry As Single
        Dim crz As Single
        Dim i1 As Short
        Dim i2 As Short
        Dim i22 As Short
        Dim j As Short
        Dim nv As Short
        Dim abulge As Single
        Dim dBulge As Double
        Dim x1(), y1(), z1() As Single
        Dim xn(), yn(), zn() As Single
        Dim iOkWBlock As Short
        Dim db1 As Single
        Dim db2 As Single
        Dim db3 As Single
        Dim db4 As Single
        Dim db5 As Single
        Dim p21 As Single
        Dim p41 As Single
        Dim p42 As Single
        Dim p43 As Single
        Dim p44 As Single
        Dim lDist3 As Single
        Dim cSpl As cSPLine
        Dim iDegree As Short
        Dim lKnots As Integer
        Dim iKnots() As Single
        Dim lPoints As Integer
        Dim fPoints(,) As Single
        Dim Loopi As Integer
        Dim xX As Single
        Dim xY As Single
        Dim xZ As Single
        Dim iDotstyle As Byte
        Dim fBold As Boolean
        Dim fUnderline As Boolean
        Dim fItalic As Boolean
        Dim bColorByNextBlock1 As Boolean
        Dim iLayerStatus As Short
        Dim iDef As Integer
        Dim sImageDefFile As String
        Dim nAcadPerimeter As Integer

        ' Upper bound of the 1-based element array; slot 0 is not visited.
        nAcadPerimeter = UBound(elem)
        ' Push one level. The depth picks the oldMat2D slot where an INSERT at this level saves
        ' mMat2D before recursing. ReDim Preserve may only grow the last dimension, which is the
        ' depth here.
        m_Stack += 1
        ReDim Preserve oldMat2D(3, 3, m_Stack)

        For ix = 1 To nAcadPerimeter
            fMirror1 = False
            fMirror2 = False
            iOldColor = elem(ix).Color
            iType = elem(ix).elemType
            If elem(ix).PaperSpace And Not oProp(avIndex).ACADPaperSpaceOn Then GoTo zzzContinue
            If fBadLayer(elem(ix).Layer) Then GoTo zzzContinue

            ' Block expansion. Elements of other blocks are skipped. DIMENSION elements inside the
            ' block take BlockColor. In by-block mode every kind except 3DFACE takes it, and
            ' otherwise only color 0 (BYBLOCK in DXF) is replaced.
            If Len(sBlockName) Then
                If elem(ix).Block <> sBlockName Then GoTo zzzContinue
                If iType = 14 Then 'find if it is dimension block
                    fFace = True
                Else
                    fFace = False
                End If
                If fFace And BlockColor <> -1 Then iOldColor = BlockColor
                If bColorByBlock Then
                    If (iType <> 16) Then iOldColor = BlockColor
                ElseIf (iOldColor = 0 And BlockColor <> -1) Then 'select the color of the block
                    iOldColor = BlockColor
                End If
            End If
            ' An inherited insert layer wins; otherwise the DXF layer name is looked up, or added,
            ' in the drawing's layer list.
            If iBlockLayer > -1 Then
                m_iLayer = iBlockLayer  ' get the layer of the block
            Else
                m_iLayer = GetCyrazoLayerNumber(elem(ix).Layer)
            End If
            ' LINE: both ends go through the matrix. If they coincide afterwards a point is drawn
            ' instead, and the linetype name becomes a Cyrazo style index (-1 for BYLAYER).
            If iType = 1 Then
                pX = elem(ix).Vert(0).X
                pY = elem(ix).Vert(0).Y
                pz = elem(ix).Vert(0).z
                p1 = elem(ix).Vert(1).X
                p2 = elem(ix).Vert(1).Y
                p3 = elem(ix).Vert(1).z
                Call Transform2xy(pX, pY, mMat2D)
                Call Transform2xy(p1, p2, mMat2D)
                i = CyrazoLineType(elem(ix).LineTypeName)
                If pX <> p1 Or pY <> p2 Then
                    Call AddLine(pX, pY, pz, p1, p2, p3, iOldColor, i)
                Else
                    Call AddPoint(pX, pY, pz, iOldColor)
                End If
            ElseIf iType = 2 Then
                ' SOLID: drawn only when its extrusion lies along Z. For z = -1 a mirrored copy of
                ' the matrix is used, because the entity's own X axis then points the other way.
                If elem(ix).Extrusion.X = 0 And elem(ix).Extrusion.Y = 0 Then
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    If Fnzero(elem(ix).Extrusion.z + 1) = 1 Then
                        Call MirrorMat(True, False, 1, mat3x3)
                    End If
                    nv = elem(ix).nv
                    'top view
                    ReDim x1(nv + 1)
                    ReDim y1(nv + 1)
                    ReDim z1(nv + 1)
                    For m = 0 To nv
                        pX = elem(ix).Vert(m).X
                        pY = elem(ix).Vert(m).Y
                        Call Transform2xy(pX, pY, mat3x3)
                        x1(m + 1) = pX
                        y1(m + 1) = pY

                    Next m
                    ' Bit 1 of group 70 closes the shape by repeating the first point at the end.
                    If elem(ix).flag And 1 Then 'need to close polygon
                        ReDim Preserve x1(nv + 2)
                        ReDim Preserve y1(nv + 2)
                        ReDim Preserve z1(nv + 2)
                        x1(nv + 2) = x1(1)
                        y1(nv + 2) = y1(1)
                    End If
                    Call AddSolid(x1, y1, z1, iOldColor, i)
                End If
            ElseIf iType = 3 Or iType = 18 Then
                ' SPLINE: nothing is drawn unless knot values exist. With fit points but no
                ' control points, the fit points are drawn as a polyline. With control points and
                ' no fit points, flag bit 2 selects GetCBSplinePoints and otherwise
                ' GetBezierPoints. With both, GetSplinePoints is used. Each result is moved with
                ' TransformArray and drawn with b_XPolylineOn switched on for that call only.
                If iType = 18 Then
                    cSpl = New cSPLine
                    iDegree = elem(ix).Degree
                    lKnots = elem(ix).KnotPointsCount
                    ReDim iKnots(lKnots)
                    lPoints = elem(ix).ControlPointsCount
                    ReDim fPoints(lPoints, 2)
                    ' aLen returning -1 for Knot means no knots were read, and the spline is
                    ' skipped.
                    If aLen(elem(ix).Knot, -1) <> -1 Then
                        For Loopi = 1 To lKnots
                            iKnots(Loopi) = elem(ix).Knot(Loopi)
                        Next Loopi
                        If lPoints = 0 Then
                            If elem(ix).FitPointsCount Then 'new scema for new spline points
                                ReDim x1(elem(ix).FitPointsCount)
                                ReDim y1(elem(ix).FitPointsCount)
                                ReDim z1(elem(ix).FitPointsCount)
                                For Loopi = 1 To elem(ix).FitPointsCount
                                    x1(Loopi) = elem(ix).Vert(Loopi - 1).X
                                    y1(Loopi) = elem(ix).Vert(Loopi - 1).Y
                                    z1(Loopi) = elem(ix).Vert(Loopi - 1).z
                                Next Loopi
                                ' Closed fit-point splines repeat the first fit point, z included,
                                ' at the end.
                                If (elem(ix).flag And 1) = 1 Then 'need to close polygon
                                    ReDim Preserve x1(elem(ix).FitPointsCount + 1)
                                    ReDim Preserve y1(elem(ix).FitPointsCount + 1)
                                    ReDim Preserve z1(elem(ix).FitPointsCount + 1)
                                    x1(elem(ix).FitPointsCount + 1) = x1(1)
                                    y1(elem(ix).FitPointsCount + 1) = y1(1)
                                    z1(elem(ix).FitPointsCount + 1) = z1(1)
                                End If
                                'top view
                                TransformArray(x1, y1, mMat2D)
                                oProp(avIndex).b_XPolylineOn = True
                                Call AddPolyLine(x1, y1, z1, iOldColor, i)
                                oProp(avIndex).b_XPolylineOn = False
                            End If
                        Else
                            For Loopi = 1 To lPoints
                                fPoints(Loopi, 1) = elem(ix).Vert(Loopi - 1).X
                                fPoints(Loopi, 2) = elem(ix).Vert(Loopi - 1).Y
                                ' Only the z of the last control point survives the loop; the
                                ' curve helpers receive that one z for the whole curve.
                                xZ = elem(ix).Vert(Loopi - 1).z
                            Next Loopi
                            If elem(ix).FitPointsCount = 0 Then
                                If (elem(ix).flag And 2) = 2 Then 'quadratic B spline
                                    If cSpl.GetCBSplinePoints(iDegree, lKnots, iKnots, lPoints, fPoints, xZ, x1, y1, z1, (elem(ix).flag And 1) = 1, avIndex) > 0 Then
                                        TransformArray(x1, y1, mMat2D)
                                        oProp(avIndex).b_XPolylineOn = True
                                        Call AddPolyLine(x1, y1, z1, iOldColor, i)
                                        oProp(avIndex).b_XPolylineOn = False
                                    End If
                                Else 'bezier curves
                                    If cSpl.GetBezierPoints(lPoints, fPoints, xZ, x1, y1, z1, (elem(ix).flag And 1) = 1, avIndex) > 0 Then
                                        TransformArray(x1, y1, mMat2D)
                                        oProp(avIndex).b_XPolylineOn = True
                                        Call AddPolyLine(x1, y1, z1, iOldColor, i)
                                        oProp(avIndex).b_XPolylineOn = False
                                    End If
                                End If
                            Else
                                If cSpl.GetSplinePoints(iDegree, lKnots, iKnots, lPoints, fPoints, xZ, x1, y1, z1, (elem(ix).flag And 1) = 1) > 0 Then
                                    TransformArray(x1, y1, mMat2D)
                                    oProp(avIndex).b_XPolylineOn = True
                                    Call AddPolyLine(x1, y1, z1, iOldColor, i)
                                    oProp(avIndex).b_XPolylineOn = False
                                End If
                            End If
                        End If
                        cSpl = Nothing
                    End If
                    ' Splines do not reach the polyline code below.
                    GoTo zzzContinue
                End If
                If iType = 3 Then
                    If elem(ix).flag Then
                        ' POLYLINE flag bits 16, 32 and 64 mark polygon and polyface meshes, which
                        ' are not drawn.
                        If ((elem(ix).flag And 16) = 16) Or ((elem(ix).flag And 32) = 32) Or ((elem(ix).flag And 64) = 64) Then GoTo zzzContinue
                    End If
                End If
                db2 = 0
                If elem(ix).pStartW <> 0 And elem(ix).pEndW <> 0 Then
                    db2 = (elem(ix).pStartW + elem(ix).pEndW) / 2
                End If

                nv = elem(ix).nv
                ' x1/y1/z1 collect the output path 1-based; the point just written is at i2 + 1,
                ' so i2 counts points minus one.
                ReDim x1(nv + 1), y1(nv + 1), z1(nv + 1)

                'Closing points
                i1 = 0
                ' i1 is the restart vertex for a second pass of the Do loop (0 means none), and i2
                ' starts at -1 so the first point lands at index 1.
                i2 = -1
                Do
                    For m = 0 To nv
' Entered again with m = nv + 1 to add the closing vertex of a closed polyline whose last vertex
' carries a bulge.
nextVertex:
                        If i1 Then m = i1
                        i2 += 1
                        ' m past nv means the closing segment: one slot is added and vertex 0 is
                        ' used again as its end point.
                        If m > nv Then 'close line
                            ReDim Preserve x1(UboundSngX(x1) + 1)
                            ReDim Preserve y1(UboundSngX(y1) + 1)
                            ReDim Preserve z1(UboundSngX(z1) + 1)
                            pX = elem(ix).Vert(0).X
                            pY = elem(ix).Vert(0).Y
                            pz = elem(ix).Vert(0).z
                        Else
                            pX = elem(ix).Vert(m).X
                            pY = elem(ix).Vert(m).Y
                            pz = elem(ix).Vert(m).z
                        End If
                        Call Transform2xy(pX, pY, mMat2D)
                        x1(i2 + 1) = pX
                        y1(i2 + 1) = pY
                        z1(i2 + 1) = pz
                        ' abulge is FnArcTan of the previous vertex's bulge, a quarter of the
                        ' included angle, and it shapes the segment ending here. The center lies
                        ' off the chord midpoint by half-chord / tan(2·abulge). For bulge 1 (a
                        ' half circle) abulge is 45, the half-angle 90, and the center is the
                        ' midpoint. For bulge 0.4142 (a quarter circle) the offset equals half the
                        ' chord.
                        If abulge <> 0 And i2 > 0 Then 'arc from last vertex to this
                            Call oMath(avIndex).LineCenter(x1(i2 + 1), y1(i2 + 1), x1(i2), y1(i2), p1, p2) 'point on perpendicular from chord center
                            Call oMath(avIndex).Distance(x1(i2 + 1), y1(i2 + 1), x1(i2), y1(i2), db2) 'half-chord
                            db2 = db2 / 2  'half chord
                            db2 = db2 / oMath(avIndex).FnTan(2 * abulge)  '(radius)
                            Call oMath(avIndex).LineInclination(x1(i2 + 1), y1(i2 + 1), p1, p2, p21) 'inclination of perpendicular line
                            ' Both branches aim along p21 + 90, because p21 - 270 is the same
                            ' direction; the sign of db2 picks the side. For a positive bulge the
                            ' two ends are swapped before the arc is built.
                            If oMath(avIndex).FnTan(abulge) > 0 Then
                                Call oMath(avIndex).PolarPoint(p1, p2, db2, p21 - 270, p3, p4) 'arc center
                                Call Swap(x1(i2 + 1), x1(i2))
                                Call Swap(y1(i2 + 1), y1(i2))
                            Else
                                Call oMath(avIndex).PolarPoint(p1, p2, db2, p21 + 90, p3, p4) 'arc center
                            End If
                            ' True arc mode. The straight run collected so far is sent as its own
                            ' polyline when it holds at least two points. The arc goes to
                            ' AddCurveArc with the center, radius db1 and the angles of both ends
                            ' seen from the center. The point list then restarts at the current
                            ' vertex.
                            If oProp(avIndex).DXFCurveArcOn And elem(ix).flag <> 16 Then
                                Call oMath(avIndex).Distance(p3, p4, x1(i2), y1(i2), db1)
                                Call oMath(avIndex).LineInclination(x1(i2), y1(i2), p3, p4, p41)
                                Call oMath(avIndex).LineInclination(x1(i2 + 1), y1(i2 + 1), p3, p4, p42)
                                Call HasTransformation(mMat2D)
                                Call AddCurveArc(p3, p4, z1(i2), db1, p42, p41, iOldColor, 0, mMat2D)
                                If i2 - 1 > 0 Then
                                    If oMath(avIndex).FnTan(abulge) > 0 Then 'swap points
                                        x1(i2) = x1(i2 + 1)
                                        y1(i2) = y1(i2 + 1)
                                    End If
                                    ReDim Preserve x1(i2)
                                    ReDim Preserve y1(i2)
                                    ReDim Preserve z1(i2)
                                    Call AddPolyLine(x1, y1, z1, iOldColor, i)
                                End If
                                ReDim x1(nv + 1), y1(nv + 1), z1(nv + 1)
                                i2 = 0
                                x1(i2 + 1) = pX
                                y1(i2 + 1) = pY
                                z1(i2 + 1) = pz
                            Else
                                ' Chord mode. The sector count is CircleSectors, or with
                                ' ArcSegmentsLength set it is arc length / segment length clamped
                                ' to MinCircleSectors..MaxCircleSectors. Example: radius 10 and a
                                ' 90-degree sweep give length 15.708, and a segment length of 2
                                ' gives Int(7.85) = 7 sectors.
                                i22 = oProp(avIndex).CircleSectors
                                i22 = oProp(avIndex).CircleSectors
                                If oProp(avIndex).ArcSegmentsLength Then
                                    Call oMath(avIndex).Distance(p3, p4, x1(i2), y1(i2), db1)
                                    Call oMath(avIndex).LineInclination(x1(i2), y1(i2), p3, p4, p41)
                                    Call oMath(avIndex).LineInclination(x1(i2 + 1), y1(i2 + 1), p3, p4, p42)
                                    If p42 < p41 Then p42 = 360 + p42
                                    p43 = p42 - p41
                                    If p43 > 360 Then p43 = p43 - 360
                                    p44 = 6.28318531 * db1 * (p43 / 360)
                                    i22 = Int(p44 / oProp(avIndex).ArcSegmentsLength)
                                    If i22 < oProp(avIndex).MinCircleSectors Then i22 = oProp(avIndex).MinCircleSectors
                                    If i22 > oProp(avIndex).MaxCircleSectors Then i22 = oProp(avIndex).MaxCircleSectors
                                End If
                                Call oMath(avIndex).Distance(x1(i2 + 1), y1(i2 + 1), x1(i2), y1(i2), lDist3)
                                ' Chords shorter than 0.025 get a fifth of the sectors; the 7
                                ' sectors above become CInt(1.4) = 1.
                                If (lDist3 < 0.025) Then
                                    db3 = 0.2
                                Else
                                    db3 = 1
                                End If
                                ' The arc points replace the two chord ends. The arrays grow by
                                ' the arc point count minus two, and i2 steps back two slots
                                ' before writing. The points are written in reverse for a negative
                                ' bulge so the path keeps its direction, and each takes the
                                ' current vertex's z.
                                If oMath(avIndex).GetArcVertices(x1(i2 + 1), y1(i2 + 1), x1(i2), y1(i2), p3, p4, CInt(db3 * i22), xn, yn, zn, False) Then
                                    'new arc vertices beyond 1-st point to 1-st+n-1 the vertice
                                    ReDim Preserve x1(UboundSngX(x1) - 2 + UboundSngX(xn))
                                    ReDim Preserve y1(UboundSngX(y1) - 2 + UboundSngX(yn))
                                    ReDim Preserve z1(UboundSngX(z1) - 2 + UboundSngX(zn))
                                    i2 -= 2
                                    If oMath(avIndex).FnTan(abulge) > 0 Then
                                        For j = 1 To UboundSngX(xn)
                                            i2 += 1
                                            crb = xn(j)
                                            cry = yn(j)
                                            crz = pz
                                            x1(i2 + 1) = crb
                                            y1(i2 + 1) = cry
                                            z1(i2 + 1) = crz
                                        Next j
                                    Else 'reverse order
                                        For j = UboundSngX(xn) To 1 Step -1
                                            i2 += 1
                                            crb = xn(j)
                                            cry = yn(j)
                                            crz = pz
                                            x1(i2 + 1) = crb
                                            y1(i2 + 1) = cry
                                            z1(i2 + 1) = crz
                                        Next j
                                    End If
                                End If 'GetArcVertices
                            End If 'Dxfcurvearc
                            ' The pending bulge has been used.
                            abulge = 0
                        End If
                        If m > nv Then Exit For
                        ' The bulge of vertex m belongs to the segment from m to m + 1. A mirrored
                        ' insert reverses the turning direction, so the sign is flipped.
                        dBulge = elem(ix).Vert(m).bulge
                        If bMirrorStatus Then dBulge = -dBulge
                        abulge = oMath(avIndex).FnArcTan(CSng(dBulge))
                        ' A closed polyline whose last vertex has a bulge continues at m = nv + 1,
                        ' which builds the closing arc back to vertex 0.
                        If (dBulge <> 0 And m = nv) And (elem(ix).flag And 1) Then
                            m += 1
                            GoTo nextVertex
                        End If
                    Next m
                    ' Cut the arrays to the points actually written.
                    If i2 > 0 Then
                        ReDim Preserve x1(i2 + 1)
                        ReDim Preserve y1(i2 + 1)
                        ReDim Preserve z1(i2 + 1)
                    End If
                    ' Closed without a trailing bulge: one slot is added for a copy of the first
                    ' point. When nothing was collected (i2 = 0), a two-point path from the last
                    ' vertex to vertex 0 is built instead.
                    If (elem(ix).flag And 1) And dBulge = 0 Then
                        ReDim Preserve x1(UboundSngX(x1) + 1)
                        ReDim Preserve y1(UboundSngX(y1) + 1)
                        ReDim Preserve z1(UboundSngX(z1) + 1)
                        If i2 = 0 Then
                            ReDim x1(2), y1(2), z1(2)
                            x1(1) = elem(ix).Vert(nv).X
                            y1(1) = elem(ix).Vert(nv).Y
                            z1(1) = elem(ix).Vert(nv).z
                            x1(2) = elem(ix).Vert(0).X
                            y1(2) = elem(ix).Vert(0).Y
                            z1(2) = elem(ix).Vert(0).z
                            i2 = 2
                        End If
                        x1(UboundSngX(x1)) = x1(1)
                        y1(UboundSngX(y1)) = y1(1)
                        z1(UboundSngX(z1)) = z1(1)
                        ' A further pass runs only if abulge is still non-zero while i1 is unset.
                        ' i1 then holds m, which is past nv, so that pass adds just the closing
                        ' vertex.
                        If abulge <> 0 And i1 = 0 Then
                            i1 = m
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
                If i2 > 0 Then
                    ' For extrusion z = -1 the collected points are passed once more through a
                    ' mirrored copy of mMat2D before drawing.
                    If elem(ix).Extrusion.X = 0 And elem(ix).Extrusion.Y = 0 Then
                        db1 = elem(ix).Extrusion.z + 1
                        If Fnzero(db1) = 1 Then
                            mat3x3 = CType(mMat2D.Clone, Single(,))
                            Call MirrorMat(True, False, 1, mat3x3)
                            db1 = UboundSngX(x1)
                            For i22 = 1 To db1
                                oMath1.Transform2xy(x1(i22), y1(i22), mat3x3)
                            Next i22
                        End If
                    End If
                    Call AddPolyLine(x1, y1, z1, iOldColor, i)
                End If
            ElseIf iType = 11 And Not m_fNoText Then
                ' MTEXT: the height is scaled by the matrix, %% codes and formatting codes are
                ' translated, and bold, underline and italic come back from TranslateMText.
                pX = elem(ix).Vert(0).X
                pY = elem(ix).Vert(0).Y
                pz = elem(ix).Vert(0).z
                Call Transform2xy(pX, pY, mMat2D)
                TextHeight = elem(ix).TextHeight               'textheight
                TextHeight = TransformR(TextHeight, mMat2D) 'use textheight as radius
                TextStr = AcadText(elem(ix).Text)
                TextJustify = elem(ix).TextJustify
                TextStr = TranslateMText(TextStr, fBold, fUnderline, fItalic)
                dir1 = 1
                StrRot = elem(ix).Angle
                ' Rotation comes from the direction vector in Vert(1) when it exists: atan(Y/X),
                ' plus 180 when X < 0, and 0 when X is 0. Example: direction (-1, 1) gives -45 +
                ' 180 = 135.
                If UBound(elem(ix).Vert) >= 1 Then
                    If elem(ix).Vert(1).X Then
                        db2 = elem(ix).Vert(1).Y / elem(ix).Vert(1).X
                        StrRot = FnArcTan(db2)
                        If elem(ix).Vert(1).X < 0 Then StrRot = StrRot + 180
                    Else
                        StrRot = 0
                    End If
                End If
                Call AddText(TextStr, pX, pY, pz, TextHeight, TransformAngle(StrRot, mMat2D), iOldColor, dir1, fBold, fItalic, fUnderline, , , TextJustify)
            ElseIf iType = 4 And Not m_fNoText Then
                ' TEXT/ATTRIB: invisible ones are skipped. The %%U marker turns underlining on and
                ' is removed, and \U+XXXX escapes are decoded.
                If Not elem(ix).TextInvisible Then
                    pX = elem(ix).Vert(0).X
                    pY = elem(ix).Vert(0).Y
                    pz = elem(ix).Vert(0).z
                    Call Transform2xy(pX, pY, mMat2D)
                    TextHeight = elem(ix).TextHeight               'textheight
                    TextHeight = TransformR(TextHeight, mMat2D) 'use textheight as radius
                    TextStr = elem(ix).Text
                    TextStr = AcadText(TextStr)
                    fUnderline = False
                    If InStr(1, TextStr, "%%U") Then
                        fUnderline = True
                        Call Replacement(TextStr, "%%U", Nothing)
                    End If
                    TextStr = ReplaceUnicodeChar(TextStr)
                    dir1 = 1
                    Call AddText(TextStr, pX, pY, pz, TextHeight, TransformAngle(elem(ix).Angle, mMat2D), iOldColor, dir1, False, , fUnderline)
                End If
            ElseIf iType = 5 Then
                ' CIRCLE: the radius is group 40. In curve-arc mode a full 0 to 360 arc is sent
                ' together with the matrix. Otherwise only the center goes through the matrix, and
                ' the radius is passed as read.
                If elem(ix).Extrusion.X = 0 And elem(ix).Extrusion.Y = 0 Then
                    pX = elem(ix).Vert(0).X
                    pY = elem(ix).Vert(0).Y
                    pz = elem(ix).Vert(0).z
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    If Fnzero(elem(ix).Extrusion.z + 1) = 1 Then
                        Call MirrorMat(True, False, 0, mat3x3)
                    End If
                    TextHeight = elem(ix).TextHeight             '  Radius
                    If oProp(avIndex).DXFCurveArcOn Then
                        Call AddCurveArc(pX, pY, pz, TextHeight, 0, 360, iOldColor, 1, mat3x3)
                    Else
                        Call Transform2xy(pX, pY, mat3x3)
                        Call AddCircle(pX, pY, pz, TextHeight, iOldColor)
                    End If
                End If
            ElseIf iType = 6 Then
                ' ARC: start and end angles are groups 50 and 51 in degrees. True arcs are tried
                ' only for radii below 2000, and AddArc's chord segments are used when AddCurveArc
                ' returns 0.
                If elem(ix).Extrusion.X = 0 And elem(ix).Extrusion.Y = 0 Then
                    pX = elem(ix).Vert(0).X
                    pY = elem(ix).Vert(0).Y
                    pz = elem(ix).Vert(0).z
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    If Fnzero(elem(ix).Extrusion.z + 1) = 1 Then
                        Call MirrorMat(True, False, 0, mat3x3)
                    End If
                    TextHeight = elem(ix).TextHeight             'textheight
                    If oProp(avIndex).DXFCurveArcOn And TextHeight < 2000 Then
                        If AddCurveArc(pX, pY, pz, TextHeight, elem(ix).Angle, elem(ix).ang2, iOldColor, 1, mat3x3) = 0 Then
                            Call AddArc(pX, pY, pz, TextHeight, elem(ix).Angle, elem(ix).ang2, iOldColor, 1, mat3x3)
                        End If
                    Else
                        Call AddArc(pX, pY, pz, TextHeight, elem(ix).Angle, elem(ix).ang2, iOldColor, 1, mat3x3)
                    End If
                End If
            ElseIf iType = 17 Then
                ' ELLIPSE: Vert(1) is the major-axis end relative to the center. RotY is its
                ' direction, built from atan(|Y/X|) and the signs. Example: (-3, 4) gives
                ' atan(4/3) = 53.13, and with only X negative that becomes 180 - 53.13 = 126.87. A
                ' rotation about the center is merged into a copy of the matrix.
                If elem(ix).Extrusion.X = 0 And elem(ix).Extrusion.Y = 0 Then
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    pX = elem(ix).Vert(0).X
                    pY = elem(ix).Vert(0).Y
                    pz = elem(ix).Vert(0).z
                    TextHeight = elem(ix).TextHeight 'for ellipse the textheight = b/a
                    If elem(ix).Vert(1).X = 0 Then
                        If elem(ix).Vert(1).Y > 0 Then
                            RotY = 90
                        Else
                            RotY = -90
                        End If
                    Else
                        db1 = Math.Abs(elem(ix).Vert(1).Y / elem(ix).Vert(1).X)
                        RotY = FnArcTan(db1)
                        If elem(ix).Vert(1).X < 0 And elem(ix).Vert(1).Y < 0 Then
                            RotY = RotY + 180
                        ElseIf elem(ix).Vert(1).X < 0 Then
                            RotY = 180 - RotY
                        ElseIf elem(ix).Vert(1).Y < 0 Then
                            RotY = -RotY
                        End If
                    End If
                    If FnzeroM(RotY) <> 1 Then
                        Dim mRot(3, 3) As Single
                        Call MATidn(mRot)
                        Call Rot2dMat(RotY, pX, pY, done, mRot)
                        Call MATmul(mRot, mat3x3, done)
                        Call MATputres(mat3x3, done)
                        mRot = Nothing
                    End If
                    'new stuff to get new angle points
                    db4 = CSng(Math.Sqrt(Math.Pow((elem(ix).Vert(1).X), 2) + Math.Pow((elem(ix).Vert(1).Y), 2)))
                    db5 = db4 * elem(ix).TextHeight
                    db1 = AngleD(elem(ix).StartAngle)
                    db2 = AngleD(elem(ix).EndAngle)
                    db3 = db2 - db1
                    If Fnzero(elem(ix).Extrusion.z + 1) = 1 Then
                        db1 = -db2
                        db2 = db1 + db3
                    End If
                    Call AddEllipseArc(pX, pY, pz, db4, db5, db1, db2, iOldColor, 1, mat3x3)
                End If
            ElseIf iType = 16 Then
                ' 3DFACE edges run 0-1, 1-2, 2-3 and 3-0. Edge j is skipped when it has zero
                ' length or when bit 2^(j-1) of group 70, the invisible-edge flags, is set; a flag
                ' of 5 hides edges 1 and 3.
                For j = 1 To 4
                    Select Case j
                        Case 1
                            p3 = elem(ix).Vert(0).X
                            p4 = elem(ix).Vert(0).Y
                            p5 = elem(ix).Vert(0).z
                            p1 = elem(ix).Vert(1).X
                            p2 = elem(ix).Vert(1).Y
                            p6 = elem(ix).Vert(1).z
                        Case 2
                            p3 = elem(ix).Vert(1).X
                            p4 = elem(ix).Vert(1).Y
                            p5 = elem(ix).Vert(1).z
                            p1 = elem(ix).Vert(2).X
                            p2 = elem(ix).Vert(2).Y
                            p6 = elem(ix).Vert(2).z
                        Case 3
                            p3 = elem(ix).Vert(2).X
                            p4 = elem(ix).Vert(2).Y
                            p5 = elem(ix).Vert(2).z
                            p1 = elem(ix).Vert(3).X
                            p2 = elem(ix).Vert(3).Y
                            p6 = elem(ix).Vert(3).z
                        Case 4
                            p3 = elem(ix).Vert(3).X
                            p4 = elem(ix).Vert(3).Y
                            p5 = elem(ix).Vert(3).z
                            p1 = elem(ix).Vert(0).X
                            p2 = elem(ix).Vert(0).Y
                            p6 = elem(ix).Vert(0).z
                    End Select
                    If Not (p1 = p3 And p2 = p4) And Not ((elem(ix).flag And 2 ^ (j - 1)) = 2 ^ (j - 1)) Then
                        Call Transform2xy(p1, p2, mMat2D)
                        Call Transform2xy(p3, p4, mMat2D)
                        Call AddLine(p3, p4, p5, p1, p2, p6, iOldColor, 0)
                    End If
                Next j
            ElseIf (iType = 7 Or iType = 14) And Not m_fNoBlock Then
                ' INSERT or DIMENSION: the block named in TextAttrib is expanded from memBLK.
                ' DIMENSION is skipped when m_fNoDimension is set.
                If Len(elem(ix).TextAttrib) Then
                    If elem(ix).Extrusion.X = 0 And elem(ix).Extrusion.Y = 0 Then
                        TextStr = elem(ix).TextAttrib
                        If iType = 14 Then 'find if it is dimension block
                            fFace = True
                        Else
                            fFace = False
                        End If
                        If Not (m_fNoDimension And fFace) Then
                            If elem(ix).nv > 1 Then 'drop the first dimension points determined by (11,21) group code
                                pX = elem(ix).Vert(2).X
                                pY = elem(ix).Vert(2).Y
                            ElseIf elem(ix).nv > 0 Then     'drop the first dimension point determined by (10,20) group code
                                pX = elem(ix).Vert(1).X
                                pY = elem(ix).Vert(1).Y
                            Else
                                pX = elem(ix).Vert(0).X   'leave the dimension point
                                pY = elem(ix).Vert(0).Y
                            End If
                            dir1 = 0
                            ' keep the current transformation
                            For i2 = 1 To 3
                                For i22 = 1 To 3
                                    oldMat2D(i2, i22, m_Stack) = mMat2D(i2, i22)
                                Next i22
                            Next i2
                            'xform insert to block 2d equivalent
                            xX = pX           ' use pX,pY()  (insertion point of this block) as origin in this new block
                            xY = pY
                            InsRotZ = elem(ix).Angle
                            ScaleX = elem(ix).ScaleX
                            ScaleY = elem(ix).ScaleY
                            ixScale = ScaleX
                            iyScale = ScaleY
                            ' A zero scale, which is what a missing group 41/42 leaves, counts as
                            ' 1.
                            If ixScale = 0 Then ixScale = 1
                            If iyScale = 0 Then iyScale = 1
                            InsX = 0
                            InsY = 0
                            ' Reads the block base point and the block flags. The base is taken
                            ' off the translation row once the matrix is built, so block
                            ' coordinates are measured from it.
                            Call GetBlockInsertionPoint(TextStr, InsX, InsY, iDotstyle)
                            'Compute effective matrix
                            Dim mat1(3, 3) As Single
                            Call MATidn(mat1)
                            fMirrorstatus = bMirrorStatus
                            If (elem(ix).Extrusion.z < 0) Then
                                Call MirrorMat(True, False, 0, mat1)
                                bMirrorStatus = Not bMirrorStatus
                            End If
                            If (ixScale <= 0) Then
                                ixScale = Math.Abs(ixScale)
                                fMirror1 = True
                                bMirrorStatus = Not bMirrorStatus
                            End If
                            If (iyScale <= 0) Then
                                iyScale = Math.Abs(iyScale)
                                fMirror2 = True
                                bMirrorStatus = Not bMirrorStatus
                            End If
                            Call MirrorMat(fMirror1, fMirror2, 0, mat1)
                            If Not (Fnzero(ixScale - 1) = 1 And Fnzero(iyScale - 1) = 1) Then
                                Dim mat2(3, 3) As Single
                                Call MATidn(mat2)
                                Call oMath1.Scale2dMat(ixScale, iyScale, 0, 0, dir1, mat2)
                                Call MATmul(mat1, mat2, dir1)
                                Call MATputres(mat1, dir1)
                                mat2 = Nothing
                            End If
                            If Not (xX = 0 And xY = 0) Then
                                Dim mat2(3, 3) As Single
                                Call MATidn(mat2)
                                Call oMath1.Move2dMat(xX, xY, dir1, mat2)
                                Call MATmul(mat1, mat2, dir1)
                                Call MATputres(mat1, dir1)
                                mat2 = Nothing
                            End If
                            If FnzeroM(InsRotZ) <> 1 Then
                                Dim mat2(3, 3) As Single
                                Call MATidn(mat2)
                                Call Rot2dMat(InsRotZ, xX, xY, dir1, mat2)
                                Call MATmul(mat1, mat2, dir1)
                                Call MATputres(mat1, dir1)
                                mat2 = Nothing
                            End If
                            ' Combine the insert transform with the caller's matrix, then remove
                            ' the block base point from the translation row.
                            Call oMath1.MATmul(mat1, mMat2D, dir1)
                            Call oMath1.MATputRes(mMat2D, dir1)
                            mMat2D(3, 1) = mMat2D(3, 1) - InsX   'translate it back to the insert block coords
                            mMat2D(3, 2) = mMat2D(3, 2) - InsY   'translate it back to the insert block coords
                            ' Color handed to the block. DIMENSION uses its own color. When bit 1
                            ' of the block flags is set (an anonymous block in DXF), nested
                            ' inserts are told to switch to by-block and by-block mode is paused
                            ' for this block. An insert reached under bColorByNextBlock turns
                            ' by-block on with its own color. Otherwise by-block mode passes the
                            ' inherited BlockColor on.
                            If iType = 14 Then
                                iOkWBlock = elem(ix).Color
                            ElseIf iDotstyle And 1 Then
                                bColorByNextBlock = True
                                bColorByNextBlock1 = bColorByBlock
                                bColorByBlock = False
                                iOkWBlock = elem(ix).Color
                            ElseIf bColorByNextBlock Then
                                bColorByBlock = True
                                iOkWBlock = elem(ix).Color
                            Else
                                If bColorByBlock Then
                                    iOkWBlock = BlockColor
                                Else
                                    iOkWBlock = elem(ix).Color
                                End If
                            End If
                            ' Bit 1 of the insert layer's status, which SetLayer uses for layers
                            ' that are off or frozen, puts all block elements on that layer.
                            ' Otherwise they keep their own layers.
                            iLayerStatus = oProp(avIndex).GetLayerStatus(m_iLayer)
                            If iLayerStatus And 1 Then
                                'call write dxf to while new transformation
                                If iType = 14 Then
                                    Call WriteElements(memBLK, mMat2D, TextStr, iOkWBlock, m_iLayer, False, False, bMirrorStatus)
                                Else
                                    Call WriteElements(memBLK, mMat2D, TextStr, iOkWBlock, m_iLayer, bColorByBlock, bColorByNextBlock, bMirrorStatus)
                                End If
                            Else
                                If iType = 14 Then
                                    Call WriteElements(memBLK, mMat2D, TextStr, iOkWBlock, -1, False, False, bMirrorStatus)

                                Else
                                    Call WriteElements(memBLK, mMat2D, TextStr, iOkWBlock, -1, bColorByBlock, bColorByNextBlock, bMirrorStatus)
                                End If
                            End If
                            ' Undo the mirror state and color flags changed for this insert so
                            ' later elements at this level see the old values, then copy the saved
                            ' matrix back.
                            bMirrorStatus = fMirrorstatus
                            If iType <> 14 Then
                                If iDotstyle And 1 Then
                                    bColorByNextBlock = False
                                    bColorByBlock = bColorByNextBlock1
                                ElseIf bColorByNextBlock Then
                                    bColorByBlock = False
                                End If
                            End If
                            ' give back old transformation
                            For i2 = 1 To 3
                                For i22 = 1 To 3
                                    mMat2D(i2, i22) = oldMat2D(i2, i22, m_Stack)
                                Next i22
                            Next i2
                        End If
                    End If
                End If
            ElseIf iType = 10 Then
                ' POINT: one transformed position drawn as a point.
                pX = elem(ix).Vert(0).X
                pY = elem(ix).Vert(0).Y
                pz = elem(ix).Vert(0).z
                Call Transform2xy(pX, pY, mMat2D)
                Call AddPoint(pX, pY, pz, iOldColor)
            ElseIf iType = 19 Then
                ' IMAGE: the size is the pixel counts (group 13) times the pixel size (group 11 X
                ' and group 22 Y); 640 pixels of 0.01 give 6.4. The file path comes from the
                ' IMAGEDEF record in the same array whose handle matches group 340, resolved
                ' against the drawing's folder.
                sImageDefFile = Nothing
                pX = elem(ix).Vert(0).X
                pY = elem(ix).Vert(0).Y
                p1 = elem(ix).Vert(1).X * elem(ix).PixelWidthX
                p2 = elem(ix).Vert(1).Y * elem(ix).PixelWidthY
                Call Transform2xy(pX, pY, mMat2D)
                For iDef = 1 To nAcadPerimeter
                    If elem(iDef).elemType = 20 Then
                        If elem(iDef).Handle = elem(ix).ImageDefHandle Then
                            sImageDefFile = elem(iDef).Text
                            Exit For
                        End If
                    End If
                Next iDef
                If sImageDefFile <> Nothing Then
                    sImageDefFile = CorrectFilePath(sImageDefFile, sTrimFPath(m_sDxfFile))
                    Call AddImage(sImageDefFile, pX, pY, p1, p2, iOldColor, i)
                End If
            End If
zzzContinue:


        Next ix

        'Pop it off the stack
        m_Stack -= 1

        Exit Sub

cERR:
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws a picture file as a shape filling the rectangle from (x1, y1) with the given width and
    ''' height, corners running top-left, top-right, bottom-right, bottom-left. IncludePictureFile
    ''' first writes a temporary file named "~" plus the file name plus ".TMP" in the work folder's
    ''' TMP subfolder. That file feeds SetShapePatternData and is deleted after Add_Shape. Returns
    ''' the new shape id, or 0 when avIndex is 0, the file is missing, the folder can't be made or
    ''' the conversion fails.
    ''' </summary>
    Private Function AddImage(ByVal sFile As String, ByVal x1 As Single, ByVal y1 As Single, ByVal Width1 As Single, ByVal Height1 As Single, ByVal iClr As Short, ByVal iStyle As Short) As Integer

        Dim iWidth As Short
        Dim zzProp As CyrazoFill_t
        Dim sShapePat As String
        Dim pat_Orient As Win.XFORM
        Dim HatchIndex As Integer
        Dim zzOrder As Short
        Dim zzp(4) As Single
        Dim zzq(4) As Single
        Dim zzr(4) As Single
        Dim sPath As String
        Dim sNewFile As String
        Dim sTempBmp As String

        '    *****************************************************************************
        '    FUNCTION: AddImage()
        '
        '    PURPOSE: Add a bitmap to drawing
        '
        '    PARAMETERS: sFile - Name of file
        '
        '    RETURNS: Shape entity id
        '
        '    *****************************************************************************

        AddImage = 0
        If avIndex = 0 Or fInitError Then Exit Function

        If Not IsFile(sFile) Then Exit Function

        iWidth = 1

        zzOrder = m_iLayer
        HatchIndex = 8

        zzp(1) = x1
        zzq(1) = y1 + Height1

        zzp(2) = x1 + Width1
        zzq(2) = y1 + Height1

        zzp(3) = x1 + Width1
        zzq(3) = y1

        zzp(4) = x1
        zzq(4) = y1

        With pat_Orient
            .eDx = 0
            .eDy = 0
            .eM11 = 1
            .eM12 = 0
            .eM21 = 0
            .eM22 = 1
        End With

        sShapePat = SetShapePatternData(sFile, pat_Orient)

        With zzProp
            .lFlags = 0
            .iType = 254
            .zOrder = 0
            .lHatchIndex = HatchIndex
        End With

        sPath = oDim(avIndex).sWorkDir & "TMP\"

        ' The TMP folder is created on first use; if that fails nothing is drawn.
        If isDirectory(sPath) = False Then
            If MakeDirectory(sPath) = False Then GoTo zzzEnd
        End If

        sNewFile = sTrimFileName(sFile)
        Call AllagiCha(sNewFile, ".", "_")
        sTempBmp = sPath & "~" & sNewFile & ".TMP"

        If IncludePictureFile(sFile, sTempBmp, HatchIndex) = True Then

            sShapePat = SetShapePatternData(sTempBmp, pat_Orient)
            zzProp.sPattern = sShapePat

            zzOrder = m_iLayer
            If iWidth <= 0 Or iWidth > 255 Then iWidth = 1

            ' ExtractOff is held True only while Add_Shape runs, the same as in AddSolid.
            oDim(avIndex).ExtractOff = True
            AddImage = oCyrazo(avIndex).Add_Shape(zzp, zzq, zzr, zzProp, sProp, iClr, iWidth, iStyle, zzOrder, CType(254, CyrazoShapeType))
            oDim(avIndex).ExtractOff = False
            oModSxd(avIndex).MainExplodeStr()

            Call DeleteFile(sTempBmp)
        End If

zzzEnd:

    End Function

    ''' <summary>
    ''' Produces the file that AddImage turns into a shape pattern. AVI and WMF files are copied
    ''' unchanged. Any other picture is loaded into the picture box of a FrmImageX, using
    ''' LoadImageFromFile if Load raises an error, and SavePictureToWMF2 writes it out using
    ''' nMapMode. Returns True when that step succeeds. The code at zzzEND runs on every path and
    ''' disposes the graphics, the image and the form.
    ''' </summary>
    Private Function IncludePictureFile(ByRef sBmpFile As String, ByRef sTmpBmpFile As String, ByRef nMapMode As Integer) As Boolean

        On Error GoTo zzzEND

        Dim fPic As New FrmImageX
        Dim gg As System.Drawing.Graphics

        If IsAVIFile(sBmpFile) Then

            DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = IsFile(sTmpBmpFile)

        ElseIf IsWMFFile(sBmpFile) Then

            DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = IsFile(sTmpBmpFile)

        Else

            ' Errors from Load and FromImage are checked by hand just below rather than jumping to
            ' zzzEND.
            On Error Resume Next
            fPic.Picture1.Load(sBmpFile)
            gg = System.Drawing.Graphics.FromImage(fPic.Picture1.Image)

            If Err.Number Then
                LoadImageFromFile(sBmpFile, fPic.Picture1.Image)
                gg = System.Drawing.Graphics.FromImage(fPic.Picture1.Image)
                Err.Clear()
                On Error GoTo zzzEND
            End If

            gg.GetHdc()

            ' Create the enhanced metafile
            IncludePictureFile = SavePictureToWMF2(sBmpFile, sTmpBmpFile, fPic.Picture1.Image, 0, 0, fPic.Picture1.Image.Width, fPic.Picture1.Image.Height, 0, 0, fPic.Picture1.Image.Width, fPic.Picture1.Image.Height, _
                                                   avIndex, nMapMode, SRCCOPY)
            gg.ReleaseHdc()
            gg.Dispose()

        End If

zzzEND:

        If Not gg Is Nothing Then gg.Dispose()
        If Not fPic Is Nothing Then
            If Not fPic.Picture1.Image Is Nothing Then fPic.Picture1.Image.Dispose()
            fPic.Dispose()
        End If

    End Function

    ''' <summary>
    ''' Decodes the first \U+XXXX escape. The four characters after "+" are read as hexadecimal, and
    ''' that escape is replaced by the character in both case spellings. Only one distinct code is
    ''' handled per call, and the length test makes sure all four digits are present. Example:
    ''' "A\U+0042" becomes "AB".
    ''' </summary>
    Private Function ReplaceUnicodeChar(ByRef sText As String) As String

        Dim l As Integer
        Dim lVal As Integer

        l = InStr(sText, "\u+")
        If l = 0 Then l = InStr(sText, "\U+")
        If l <> 0 And l + 6 <= Len(sText) Then

            Dim tText As String

            tText = Mid(sText, l + 3, 4)
            lVal = CInt(Val("&H" & tText))
            Call Replacement(sText, "\U+" & tText, ChrW(lVal))
            Call Replacement(sText, "\u+" & tText, ChrW(lVal))


        End If


        ReplaceUnicodeChar = sText

    End Function

    ''' <summary>
    ''' Fills mat2d with a rotation by theta degrees about (RotX, RotY), treating a point as the row
    ''' [x, y, 1]; the translation row keeps the pivot fixed. Example: 90 degrees about (1, 0) gives
    ''' translation (1, -1), and (2, 0) maps to (1, 1). done is set to 1 for the MATmul calls that
    ''' follow.
    ''' </summary>
    Public Sub Rot2dMat(ByRef theta As Single, ByRef RotX As Single, ByRef RotY As Single, ByRef done As Short, ByRef mat2d(,) As Single)
        Call MATidn(mat2d)
        mat2d(1, 1) = FnCos(theta)
        mat2d(1, 2) = FnSin(theta)
        mat2d(2, 1) = -FnSin(theta)
        mat2d(2, 2) = FnCos(theta)
        mat2d(3, 1) = -RotX * (FnCos(theta) - 1) + RotY * FnSin(theta)
        mat2d(3, 2) = -RotY * (FnCos(theta) - 1) - RotX * FnSin(theta)
        mat2d(3, 3) = 1
        done = 1
    End Sub

    ''' <summary>
    ''' Premultiplies mat3x3 by a mirror. bMirrorX passes the points (0,-1) and (0,1) to Mirror2dMat
    ''' and bMirrorY passes (-1,0) and (1,0); both may be applied. iTrns becomes 1 when anything
    ''' changed.
    ''' </summary>
    Private Sub MirrorMat(ByVal bMirrorX As Boolean, ByVal bMirrorY As Boolean, ByRef iTrns As Short, ByRef mat3x3(,) As Single)
        Dim i As Short
        Dim mat1(,) As Single
        If bMirrorX Then
            ReDim mat1(3, 3)
            Call MATidn(mat1)
            i = 0
            Call oMath(avIndex).Mirror2dMat(0, -1, 0, 1, i, mat1)
            Call MATmul(mat1, mat3x3, i)
            Call MATputres(mat3x3, i)
            iTrns = 1
        End If
        If bMirrorY Then
            ReDim mat1(3, 3)
            Call MATidn(mat1)
            i = 0
            Call oMath(avIndex).Mirror2dMat(-1, 0, 1, 0, i, mat1)
            Call MATmul(mat1, mat3x3, i)
            Call MATputres(mat3x3, i)
            iTrns = 1
        End If
    End Sub

    ''' <summary>
    ''' Radians to degrees, since 57.2957795 is 180/π; 1.5708 gives about 90.
    ''' </summary>
    Private Function AngleD(ByVal ThetaRad As Single) As Single
        AngleD = CSng(ThetaRad * 57.2957795130824)
    End Function

    ''' <summary>
    ''' Strips MTEXT inline formatting and reports bold, underline and italic through the ByRef
    ''' flags. Each code with a value (\C, |c, |p, \f, \h, \q, \a, \w, \t) is cut out up to its end
    ''' mark, which is the nearer of the next separator and the next ";". When any code was found,
    ''' only the text after the last ";" is kept. A font named by \f is added to oProp's font list
    ''' when it is not known yet.
    ''' </summary>
    Private Function TranslateMText(ByRef sText As String, ByRef fBold As Boolean, ByRef fUnderline As Boolean, ByRef fItalic As Boolean) As String

        Dim fStrUsed As Boolean
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim ldb1 As Single
        Dim ldb2 As Single
        Dim lHeight As Single
        Dim bold() As String
        Dim boldL() As Integer
        Dim i As Integer
        Dim fExist As Boolean
        Dim j As Integer
        Dim sItalic As String
        Dim lCharSet As Integer

        fStrUsed = False
        ' \P, the MTEXT paragraph break, becomes a carriage return before anything else is parsed.
        Call Replacement(sText, "\P", Chr(13))
        fBold = False
        fUnderline = False
        fItalic = False
        sItalic = Nothing

        'Hide no wanted characters
        Call Replacement(sText, "\~", Chr(0))
        Call Replacement(sText, "\\", Chr(1))
        Call Replacement(sText, "\{", Chr(2))
        Call Replacement(sText, "\}", Chr(3))


        If (InStr(sText, "\b") <> 0 Or InStr(sText, "\B") <> 0) Then
            fBold = True
            fStrUsed = True
        End If
        Call Replacement(sText, "\b", Nothing)
        Call Replacement(sText, "\B", Nothing)

        If (InStr(sText, "\l") <> 0 Or InStr(sText, "\L") <> 0) Then
            fUnderline = True
            fStrUsed = True
        End If
        Call Replacement(sText, "\L", Nothing)
        Call Replacement(sText, "\l", Nothing)

        If (InStr(sText, "\i") <> 0 Or InStr(sText, "\I") <> 0) Then
            fItalic = True
            fStrUsed = True
        End If
        Call Replacement(sText, "\I", Nothing)
        Call Replacement(sText, "\i", Nothing)

        Call Replacement(sText, "\0", Nothing)
        Call Replacement(sText, "\o", Nothing)

        i1 = InStr(sText, "\c")
        If i1 = 0 Then i1 = InStr(sText, "\C")
        ' Example: "\C1;Hello". The end mark is the ";" at 4, the value is "1", and cutting leaves
        ' ";Hello"; the leading ";" is then dropped, giving "Hello".
        If i1 Then
            i2 = InStr(i1 + 1, sText, "\")
            i3 = InStr(i1 + 1, sText, ";")
            ' i2 becomes the nearer of the next separator and ";", or the ";" when no separator
            ' follows. When a separator follows but no ";", i2 ends up 0 and nothing is cut.
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            ' i2 And (comparison) is a bitwise And with True = -1, so it reads as "i2 is non-zero
            ' and the value is not empty".
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                j = CType(Val(Mid(sText, i1 + 2, i2 - i1 - 2)), Integer)
                sText = Mid(sText, 1, i1 - 1) & Mid(sText, i2, Len(sText) - (i2) + 1)
                'remove first ";"
                If Left(sText, 1) = ";" Then
                    If Len(sText) = 1 Then
                        sText = Nothing
                    Else
                        sText = Mid(sText, 2, Len(sText) - 1)
                    End If
                End If
            End If
        End If

        i1 = InStr(sText, "|c")
        If i1 = 0 Then i1 = InStr(sText, "|C")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                j = CType(Val(Mid(sText, i1 + 2, i2 - i1 - 2)), Integer)
                sText = Mid(sText, 1, i1 - 1) & Mid(sText, i2, Len(sText) - (i2) + 1)
                'remove first ";"
                If Left(sText, 1) = ";" Then
                    If Len(sText) = 1 Then
                        sText = Nothing
                    Else
                        sText = Mid(sText, 2, Len(sText) - 1)
                    End If
                End If
            End If
        End If

        i1 = InStr(sText, "|p")
        If i1 = 0 Then i1 = InStr(sText, "|P")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)

            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                sText = Mid(sText, 1, i1 - 1) & Mid(sText, i2, Len(sText) - (i2) + 1)
                'remove first ";"
                If Left(sText, 1) = ";" Then
                    If Len(sText) = 1 Then
                        sText = Nothing
                    Else
                        sText = Mid(sText, 2, Len(sText) - 1)
                    End If
                End If
            End If
        End If

        'remove bold
        i1 = InStr(sText, "|b0")

        If i1 = 0 Then i1 = InStr(sText, "|B0")

        If i1 Then
            fBold = False
            Call Replacement(sText, "|B0", Nothing)
            Call Replacement(sText, "|b0", Nothing)
            fStrUsed = True
        End If
        'insert bold
        i1 = InStr(sText, "|b1")

        If i1 = 0 Then i1 = InStr(sText, "|B1")
        If i1 Then
            fBold = True
            Call Replacement(sText, "|B1", Nothing)
            Call Replacement(sText, "|b1", Nothing)
            fStrUsed = True
        End If

        'remove Italic
        i1 = InStr(sText, "|i0")
        If i1 = 0 Then i1 = InStr(sText, "|I0")
        If i1 Then
            fItalic = False
            Call Replacement(sText, "|i0", Nothing)
            Call Replacement(sText, "|I0", Nothing)
            fStrUsed = True
        End If
        'insert Italic
        i1 = InStr(sText, "|i1")
        If i1 = 0 Then i1 = InStr(sText, "|I1")
        If i1 Then
            fItalic = True
            Call Replacement(sText, "|i1", Nothing)
            Call Replacement(sText, "|I1", Nothing)
            fStrUsed = True
        End If

        ' The font name between \f and its end mark is kept in sItalic for the font lookup at the
        ' end.
        i1 = InStr(sText, "\f")
        If i1 = 0 Then i1 = InStr(sText, "\F")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                sItalic = Mid(sText, i1 + 2, i2 - i1 - 2)
                Call Replacement(sText, "\f" & sItalic, Nothing)
                Call Replacement(sText, "\F" & sItalic, Nothing)
            End If
        End If

        i1 = InStr(sText, "\h")
        If i1 = 0 Then i1 = InStr(sText, "\H")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                ' A height ending in "x" multiplies lHeight; any other value replaces it. Both
                ' spellings of the code are then removed.
                If Right(Mid(sText, i1 + 2, i2 - i1 - 2), 1) = "x" Then 'if ends with "x" ex. 1.5x$ then multiply by current height
                    lHeight *= Val(Mid(sText, i1 + 2, i2 - i1 - 3))
                Else
                    lHeight = Val(Mid(sText, i1 + 2, i2 - i1 - 2))
                End If
                Call Replacement(sText, "\h" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
                Call Replacement(sText, "\H" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
                fStrUsed = True
            End If
        End If


        i1 = InStr(sText, "\q")
        If i1 = 0 Then i1 = InStr(sText, "\Q")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                ldb1 = AngleD(Val(Mid(sText, i1 + 2, i2 - i1 - 2)))
                Call Replacement(sText, "\q" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
                Call Replacement(sText, "\Q" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)

            End If
        End If

        'number value(degrees) - font vertical orientation
        i1 = InStr(sText, "\a")
        If i1 = 0 Then i1 = InStr(sText, "\A")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                j = CType(Val(Mid(sText, i1 + 2, i2 - i1 - 2)), Integer)
                Call Replacement(sText, "\a" & Mid(sText, i1 + 2, i2 - i1 - 2) & ";", Nothing)
                Call Replacement(sText, "\A" & Mid(sText, i1 + 2, i2 - i1 - 2) & ";", Nothing)
                Call Replacement(sText, "\a" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
                Call Replacement(sText, "\A" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
            End If
        End If

        'number val.factor -special fonts "w" scale on width.
        i1 = InStr(sText, "\w")
        If i1 = 0 Then i1 = InStr(sText, "\W")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                ldb2 = CSng(Val(Mid(sText, i1 + 2, i2 - i1 - 2)))
                Call Replacement(sText, "\w" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
                Call Replacement(sText, "\W" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)

            End If
        End If

        i1 = InStr(sText, "\t")
        If i1 = 0 Then i1 = InStr(sText, "\T")
        If i1 Then
            i2 = InStr(i1 + 1, sText, "|")
            i3 = InStr(i1 + 1, sText, ";")
            If i2 > i3 Or i2 = 0 Then Swap(i2, i3)
            If i2 And (i2 - i1 - 2) > 0 Then
                fStrUsed = True
                Call Replacement(sText, "\t" & Mid(sText, i1 + 2, i2 - i1 - 2) & ";", Nothing)
                Call Replacement(sText, "\T" & Mid(sText, i1 + 2, i2 - i1 - 2) & ";", Nothing)
                Call Replacement(sText, "\t" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
                Call Replacement(sText, "\T" & Mid(sText, i1 + 2, i2 - i1 - 2), Nothing)
            End If
        End If

        sText = ReplaceUnicodeChar(sText)

        ' A whole string wrapped as "{;...}" loses the wrapper; strings of three characters or
        ' fewer are left alone.
        If Len(Trim(sText)) > 3 Then
            If Left(Trim(sText), 2) = "{;" And Right(Trim(sText), 1) = "}" Then
                Call Replacement(sText, "{;", Nothing)
                Call Replacement(sText, "}", Nothing)
            End If
        End If

        ' When codes were present, everything up to and including the last ";" is treated as code
        ' residue and dropped. Nothing is dropped when ";" is the final character.
        If fStrUsed Then
            'remove Last ";"
            Call findinstrlast(1, sText, ";", i1)
            If i1 And (Len(sText) - i1 > 0) Then
                sText = Mid(sText, i1 + 1, Len(sText) - i1)
                sText = RTrim(sText)
            End If
        End If

        'Now unhide no wanted characters

        Call Replacement(sText, Chr(0), " ")
        Call Replacement(sText, Chr(1), "\")
        Call Replacement(sText, Chr(2), "{")
        Call Replacement(sText, Chr(3), "}")

        i1 = m_iFontNumber                     'checking the SHX fonts
        lCharSet = oProp(avIndex).FontCharset


        ' Font lookup: the name is compared without regard to case with the registered fonts and
        ' with the default font. A new name is appended with the current charset only while fewer
        ' than 247 fonts exist and the name contains no ".SHX".
        If sItalic <> Nothing Then
            j = CType(oProp(avIndex).GetFonts(bold, boldL), Integer)
            sItalic = UCase(sItalic)
            fExist = False
            For i = 1 To j
                If sItalic = UCase(bold(i)) Then
                    fExist = True
                    i1 = boldL(i)
                    Exit For
                End If
            Next i
            If sItalic = UCase(oProp(avIndex).FontName) Then        'compare with SHX default
                fExist = True                                       'font
                i1 = oProp(avIndex).FontNumber
                lCharSet = oProp(avIndex).FontCharset
            End If

            If fExist = False Then                      'add if not exist
                If j < 247 Then
                    If InStr(sItalic, ".SHX") = 0 Then
                        j += 1
                        ReDim Preserve bold(j)
                        ReDim Preserve boldL(j)
                        bold(j) = sItalic
                        boldL(j) = oProp(avIndex).FontCharset
                        Call oProp(avIndex).SetFonts(bold, boldL)
                        lCharSet = oProp(avIndex).FontCharset
                    Else
                        i1 = oProp(avIndex).FontNumber
                        lCharSet = oProp(avIndex).FontCharset
                    End If
                Else
                    i1 = oProp(avIndex).FontNumber
                    lCharSet = oProp(avIndex).FontCharset
                End If
            End If
        End If
        TranslateMText = sText

    End Function

    ''' <summary>
    ''' Widens Maxx/Minx/Maxy/Miny over what WriteElements would draw from Elem, using the same
    ''' layer filter, block selection and matrices but only rough sizes. Text counts as Len × height
    ''' wide and one height tall, circles and arcs as the square around the full circle, and
    ''' ellipses as the unrotated box of both semi-axes. INSERT and DIMENSION recurse into memBLK
    ''' with the combined matrix, and mMat2D is restored from a clone afterwards.
    ''' </summary>
    Private Sub CalcBorders(ByRef Elem() As DXFElem, ByRef mMat2D(,) As Single, Optional ByRef sBlockName As String = Nothing, Optional ByRef bMirrorStatus As Boolean = False)

        Dim i As Integer
        Dim db4 As Single
        Dim db5 As Single
        Dim mat3x3(,) As Single
        Dim TextStr As String
        Dim ic As Short
        Dim px1 As Single
        Dim py1 As Single
        Dim MyRotY As Single
        Dim mat1(,) As Single
        Dim mat2(,) As Single
        Dim mtr1 As Short
        Dim i2 As Integer
        Dim Nvert As Integer
        Dim VertX() As Single
        Dim VertY() As Single
        Dim j As Short
        Dim p1 As Single
        Dim p2 As Single
        Dim p3 As Single
        Dim crb As Single
        Dim cry As Single
        Dim crz As Single
        Dim fFace As Boolean
        Dim fMirror1 As Boolean
        Dim fMirror2 As Boolean
        Dim InsRotZ As Single
        Dim InsX As Single
        Dim InsY As Single

        Dim px As Single
        Dim py As Single
        Dim crd As Single
        Dim nAcadPerimeter As Integer

        Dim rb As Single
        Dim rx As Single
        Dim mirror1 As Single
        Dim mirror2 As Single


        nAcadPerimeter = UBound(Elem)
        For i = 1 To nAcadPerimeter
            fMirror1 = False
            fMirror2 = False
            ic = Elem(i).elemType
            If fBadLayer(Elem(i).Layer) Then GoTo zzzContinue
            If Len(sBlockName) Then
                If Elem(i).Block <> sBlockName Then GoTo zzzContinue
                If ic = 14 Then 'find if it is dimension block
                    fFace = True
                Else
                    fFace = False
                End If
            End If
            If ic = 1 Then
                px = Elem(i).Vert(0).X
                py = Elem(i).Vert(0).Y
                p1 = Elem(i).Vert(1).X
                p2 = Elem(i).Vert(1).Y
                Call Transform2xy(px, py, mMat2D)
                Call Transform2xy(p1, p2, mMat2D)
                ' FindMaxMinXY widens the shared extents by one transformed point; each entity
                ' feeds the points that bound it.
                Call FindMaxMinXY(px, py, Maxx, Minx, Maxy, Miny)
                Call FindMaxMinXY(p1, p2, Maxx, Minx, Maxy, Miny)
            ElseIf ic = 2 Then
                If Elem(i).Extrusion.X = 0 And Elem(i).Extrusion.Y = 0 Then
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    If Fnzero(Elem(i).Extrusion.z + 1) = 1 Then
                        Call MirrorMat(True, False, 1, mat3x3)
                    End If
                    Nvert = Elem(i).nv
                    'top view
                    ReDim VertX(Nvert + 1)
                    ReDim VertY(Nvert + 1)
                    For i2 = 0 To Nvert
                        px = Elem(i).Vert(i2).X
                        py = Elem(i).Vert(i2).Y
                        Call Transform2xy(px, py, mat3x3)
                        VertX(i2 + 1) = px
                        VertY(i2 + 1) = py
                        Call FindMaxMinXY(px, py, Maxx, Minx, Maxy, Miny)

                    Next i2
                    If Elem(i).flag And 1 Then 'need to close polygon
                        ReDim Preserve VertX(Nvert + 2)
                        ReDim Preserve VertY(Nvert + 2)
                        VertX(Nvert + 2) = VertX(1)
                        VertY(Nvert + 2) = VertY(1)
                    End If
                End If
            ElseIf ic = 3 Or ic = 18 Then
                If ic = 3 Then
                    If Elem(i).flag Then
                        ' Mesh polylines (bits 16, 32, 64) are left out of the extents, as they
                        ' are left out of the drawing.
                        If ((Elem(i).flag And 16) = 16) Or ((Elem(i).flag And 32) = 32) Or ((Elem(i).flag And 64) = 64) Then GoTo zzzContinue
                    End If
                End If
                'Top view
                Nvert = Elem(i).nv
                ReDim VertX(Nvert + 1), VertY(Nvert + 1)
                For i2 = 0 To Nvert
                    px = Elem(i).Vert(i2).X
                    py = Elem(i).Vert(i2).Y
                    Call Transform2xy(px, py, mMat2D)
                    VertX(i2 + 1) = px
                    VertY(i2 + 1) = py
                    Call FindMaxMinXY(px, py, Maxx, Minx, Maxy, Miny)
                Next i2
                If Elem(i).flag And 1 Then 'need to close polygon
                    ReDim Preserve VertX(Nvert + 2)
                    ReDim Preserve VertY(Nvert + 2)
                    VertX(Nvert + 2) = VertX(1)
                    VertY(Nvert + 2) = VertY(1)
                End If
            ElseIf ic = 11 And Not m_fNoText Then
                px = Elem(i).Vert(0).X
                py = Elem(i).Vert(0).Y
                Call Transform2xy(px, py, mMat2D)
                crd = Elem(i).TextHeight               'textheight
                crd = TransformR(crd, mMat2D) 'use textheight as radius
                TextStr = AcadText(Elem(i).Text)
                Call FindMaxMinXY(px, py, Maxx, Minx, Maxy, Miny)
                ' Rough text box: "ABC" at height 2 spans from (px, py) to (px + 6, py + 2).
                p1 = px + Len(TextStr) * crd
                p2 = py + crd
                Call FindMaxMinXY(p1, p2, Maxx, Minx, Maxy, Miny)
            ElseIf (ic = 4 And Not m_fNoText) Then
                If Not (Elem(i).TextInvisible) Then
                    px = Elem(i).Vert(0).X
                    py = Elem(i).Vert(0).Y
                    Call Transform2xy(px, py, mMat2D)
                    crd = Elem(i).TextHeight               'textheight
                    crd = TransformR(crd, mMat2D)  'use textheight as radius
                    TextStr = Elem(i).Text
                    TextStr = AcadText(TextStr)
                    'Now guess diag. size of first and last letter
                    Call FindMaxMinXY(px, py, Maxx, Minx, Maxy, Miny)
                    p2 = px + Len(TextStr) * crd
                    p1 = py + crd
                    Call FindMaxMinXY(p2, p1, Maxx, Minx, Maxy, Miny)
                End If
            ElseIf ic = 5 Then
                If Elem(i).Extrusion.X = 0 And Elem(i).Extrusion.Y = 0 Then
                    px = Elem(i).Vert(0).X
                    py = Elem(i).Vert(0).Y
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    If Fnzero(Elem(i).Extrusion.z + 1) = 1 Then
                        Call MirrorMat(True, False, 0, mat3x3)
                    End If
                    Call Transform2xy(px, py, mat3x3)
                    crd = Elem(i).TextHeight             '  Radius
                    crd = TransformR(crd, mat3x3)           'textheight
                    ' Circle corners: center (5, 5) with radius 2 adds (7, 7) and (3, 3).
                    p1 = px + crd       'Test 4 corners
                    p2 = py + crd
                    Call FindMaxMinXY(p1, p2, Maxx, Minx, Maxy, Miny)
                    p2 = px - crd
                    p1 = py - crd
                    Call FindMaxMinXY(p2, p1, Maxx, Minx, Maxy, Miny)
                End If
            ElseIf ic = 6 Then
                If Elem(i).Extrusion.X = 0 And Elem(i).Extrusion.Y = 0 Then
                    px = Elem(i).Vert(0).X
                    py = Elem(i).Vert(0).Y
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    If Fnzero(Elem(i).Extrusion.z + 1) = 1 Then
                        Call MirrorMat(True, False, 0, mat3x3)
                    End If
                    Call Transform2xy(px, py, mat3x3)
                    crd = Elem(i).TextHeight             'textheight
                    crd = TransformR(crd, mat3x3)          'textheight
                    p1 = px + crd       'Test 4 corners
                    p2 = py + crd
                    Call FindMaxMinXY(p1, p2, Maxx, Minx, Maxy, Miny)
                    p2 = px - crd
                    p1 = py - crd
                    Call FindMaxMinXY(p2, p1, Maxx, Minx, Maxy, Miny)
                End If
            ElseIf ic = 17 Then 'ellypse
                If Elem(i).Extrusion.X = 0 And Elem(i).Extrusion.Y = 0 Then
                    mat3x3 = CType(mMat2D.Clone, Single(,))
                    px = Elem(i).Vert(0).X
                    py = Elem(i).Vert(0).Y
                    crd = Elem(i).TextHeight 'for ellipse the textheight = b/a
                    If Elem(i).Vert(1).X = 0 Then
                        If Elem(i).Vert(1).Y > 0 Then
                            MyRotY = 90
                        Else
                            MyRotY = -90
                        End If
                    Else
                        p1 = Math.Abs(Elem(i).Vert(1).Y / Elem(i).Vert(1).X)
                        MyRotY = FnArcTan(p1)
                        If Elem(i).Vert(1).X < 0 And Elem(i).Vert(1).Y < 0 Then
                            MyRotY = MyRotY + 180
                        ElseIf Elem(i).Vert(1).X < 0 Then
                            MyRotY = 180 - MyRotY
                        ElseIf Elem(i).Vert(1).Y < 0 Then
                            MyRotY = -MyRotY
                        End If
                    End If
                    If FnzeroM(MyRotY) <> 1 Then
                        ReDim mat1(3, 3)
                        Call MATidn(mat1)
                        Call Rot2dMat(MyRotY, px, py, mtr1, mat1)
                        Call MATmul(mat1, mat3x3, mtr1)
                        Call MATputres(mat3x3, mtr1)
                        mat1 = Nothing
                    End If
                    'new stuff to get new angle points
                    db4 = CSng(Math.Sqrt(Math.Pow((Elem(i).Vert(1).X), 2) + Math.Pow((Elem(i).Vert(1).Y), 2)))    'now db4 has major axis of Ellipse
                    db5 = db4 * Elem(i).TextHeight
                    p1 = px - db4
                    p2 = py - db5
                    Call FindMaxMinXY(p1, p2, Maxx, Minx, Maxy, Miny)
                    p2 = px + db4
                    p1 = py + db5
                    Call FindMaxMinXY(p2, p1, Maxx, Minx, Maxy, Miny)
                End If
            ElseIf ic = 16 Then
                For j = 1 To 4
                    Select Case j
                        Case 1
                            px1 = Elem(i).Vert(0).X
                            py1 = Elem(i).Vert(0).Y
                            p3 = Elem(i).Vert(0).z
                            crb = Elem(i).Vert(1).X
                            cry = Elem(i).Vert(1).Y
                            crz = Elem(i).Vert(1).z
                        Case 2
                            px1 = Elem(i).Vert(1).X
                            py1 = Elem(i).Vert(1).Y
                            p3 = Elem(i).Vert(1).z
                            crb = Elem(i).Vert(2).X
                            cry = Elem(i).Vert(2).Y
                            crz = Elem(i).Vert(2).z
                        Case 3
                            px1 = Elem(i).Vert(2).X
                            py1 = Elem(i).Vert(2).Y
                            p3 = Elem(i).Vert(2).z
                            crb = Elem(i).Vert(3).X
                            cry = Elem(i).Vert(3).Y
                            crz = Elem(i).Vert(3).z
                        Case 4
                            px1 = Elem(i).Vert(3).X
                            py1 = Elem(i).Vert(3).Y
                            p3 = Elem(i).Vert(3).z
                            crb = Elem(i).Vert(0).X
                            cry = Elem(i).Vert(0).Y
                            crz = Elem(i).Vert(0).z
                    End Select

                    ' Hidden and zero-length 3DFACE edges are left out, the same as when drawing.
                    If Not (px1 = crb And py1 = cry) And Not ((Elem(i).flag And 2 ^ (j - 1)) = 2 ^ (j - 1)) Then
                        Call Transform2xy(px1, py1, mMat2D)
                        Call Transform2xy(crb, cry, mMat2D)
                        Call FindMaxMinXY(px1, py1, Maxx, Minx, Maxy, Miny)
                        Call FindMaxMinXY(crb, cry, Maxx, Minx, Maxy, Miny)
                    End If
                Next j

            ElseIf (ic = 7 Or ic = 14) And Not m_fNoBlock Then  'Insert or viewport
                If Len(Elem(i).TextAttrib) Then
                    If Elem(i).Extrusion.X = 0 And Elem(i).Extrusion.Y = 0 Then
                        TextStr = Elem(i).TextAttrib
                        If ic = 14 Then 'find if it is dimension block
                            fFace = True
                        Else
                            fFace = False
                        End If
                        If Not (m_fNoDimension And fFace) Then
                            If Elem(i).nv > 1 Then 'drop the first dimension points determined by (11,21) group code
                                px = Elem(i).Vert(2).X
                                py = Elem(i).Vert(2).Y
                            ElseIf Elem(i).nv > 0 Then     'drop the first dimension point determined by (10,20) group code
                                px = Elem(i).Vert(1).X
                                py = Elem(i).Vert(1).Y
                            Else
                                px = Elem(i).Vert(0).X   'leave the dimension point
                                py = Elem(i).Vert(0).Y
                            End If
                            ' The chosen insertion point goes through mMat2D before it becomes the
                            ' move of the insert matrix.
                            Call Transform2xy(px, py, mMat2D)
                            mtr1 = 0
                            ' Clone of the caller's matrix, copied back after the recursion so
                            ' later elements use it unchanged.
                            mat3x3 = CType(mMat2D.Clone, Single(,))
                            'xform insert to block 2d equivalent
                            rb = px           ' use rb,rx  (insertion point of this block) as origin in this new block
                            rx = py
                            InsRotZ = Elem(i).Angle
                            mirror1 = Elem(i).ScaleX
                            mirror2 = Elem(i).ScaleY
                            db4 = mirror1
                            db5 = mirror2
                            If db4 = 0 Then db4 = 1
                            If db5 = 0 Then db5 = 1
                            InsX = 0
                            InsY = 0
                            Call GetBlockInsertionPoint(TextStr, InsX, InsY, CByte(0))
                            'Compute effective matrix
                            ReDim mat1(3, 3)
                            Call MATidn(mat1)
                            If (Elem(i).Extrusion.z < 0) Then
                                Call MirrorMat(True, False, 0, mat1)
                                bMirrorStatus = Not bMirrorStatus
                            End If
                            If (db4 <= 0) Then
                                db4 = Math.Abs(db4)
                                fMirror1 = True
                                bMirrorStatus = Not bMirrorStatus
                            End If
                            If (db5 <= 0) Then
                                db5 = Math.Abs(db5)
                                fMirror2 = True
                                bMirrorStatus = Not bMirrorStatus
                            End If
                            Call MirrorMat(fMirror1, fMirror2, 0, mat1)
                            If Not (Fnzero(db4 - 1) = 1 And Fnzero(db5 - 1) = 1) Then
                                ReDim mat2(3, 3)
                                Call MATidn(mat2)
                                Call oMath1.Scale2dMat(db4, db5, 0, 0, mtr1, mat2)
                                Call MATmul(mat1, mat2, mtr1)
                                Call MATputres(mat1, mtr1)
                            End If
                            If Not (rb = 0 And rx = 0) Then
                                ReDim mat2(3, 3)
                                Call MATidn(mat2)
                                Call oMath1.Move2dMat(rb, rx, mtr1, mat2)
                                Call MATmul(mat1, mat2, mtr1)
                                Call MATputres(mat1, mtr1)
                            End If
                            If FnzeroM(InsRotZ) <> 1 Then
                                ReDim mat2(3, 3)
                                Call MATidn(mat2)
                                Call Rot2dMat(InsRotZ, rb, rx, mtr1, mat2)
                                Call MATmul(mat1, mat2, mtr1)
                                Call MATputres(mat1, mtr1)
                            End If
                            Call MATmul(mat1, mMat2D, mtr1)
                            Call MATputres(mMat2D, mtr1)
                            mMat2D(3, 1) = mMat2D(3, 1) - InsX   'translate it back to the insert block coords
                            mMat2D(3, 2) = mMat2D(3, 2) - InsY   'translate it back to the insert block coords
                            'call CalcBorders with block elem array
                            CalcBorders(memBLK, mMat2D, TextStr, bMirrorStatus)
                            'put it back so the rest translations work ok
                            mMat2D = CType(mat3x3.Clone, Single(,))
                        End If
                    End If
                End If
            ElseIf ic = 10 Then
                px = Elem(i).Vert(0).X
                py = Elem(i).Vert(0).Y
                Call Transform2xy(px, py, mMat2D)
                Call FindMaxMinXY(px, py, Maxx, Minx, Maxy, Miny)
            End If
zzzContinue:
        Next i
    End Sub


    ''' <summary>
    ''' Appends one finished entity: to memDXF when Block is empty, otherwise to memBLK, raising
    ''' DXFCount or BLKCount first so records start at 1. Vertices 0..iv go into a fresh array and
    ''' Knot is copied item by item when non-empty, so later resets of the reader's arrays leave
    ''' stored records intact. On Error Resume Next lets a failing assignment skip just that field.
    ''' </summary>
    Private Sub WriteObj(ByRef Status As Short, ByRef iv As Short, ByRef Vert() As Coord, ByRef flag As Short, ByRef Layer As String, ByRef Col As Short, ByRef Text As String, ByRef Angle As Single, ByRef TextHeight As Single, ByRef Block As String, ByRef TextAttrib As String, ByRef ang2 As Single, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef pStartW As Single, ByRef pEndW As Single, ByRef TextJustify As Integer, ByRef sLineTypeName As String, ByRef TextInvisible As Boolean, ByRef Extrusion As ElemExtrusion, ByRef StartAngle As Single, ByRef EndAngle As Single, ByRef ImageDefHandle As String, ByRef Handle As String, ByVal PixelWidthX As Single, ByVal PixelWidthY As Single, ByVal PaperSpace As Boolean, ByVal Degree As Short, ByVal ControlPointsCount As Short, ByVal KnotPointsCount As Short, ByVal Knot() As Single, ByVal FitPointsCount As Short)
        On Error Resume Next
        Dim i As Short, i1 As Short
        If Len(Block) = 0 Then
            DXFCount += 1
            i = DXFCount
            ReDim Preserve memDXF(i)
            ReDim memDXF(i).Vert(iv)
            memDXF(i).nv = iv
            memDXF(i).elemType = Status
            memDXF(i).flag = flag
            memDXF(i).Layer = Layer
            memDXF(i).Text = Text
            memDXF(i).Angle = Angle
            memDXF(i).TextHeight = TextHeight
            memDXF(i).TextJustify = TextJustify

            memDXF(i).Block = Block
            memDXF(i).TextAttrib = TextAttrib
            memDXF(i).ang2 = ang2
            memDXF(i).Color = Col
            memDXF(i).ScaleX = ScaleX
            memDXF(i).ScaleY = ScaleY

            For i1 = 0 To iv
                memDXF(i).Vert(i1) = Vert(i1)
            Next i1
            memDXF(i).pStartW = pStartW
            memDXF(i).pEndW = pEndW
            memDXF(i).LineTypeName = sLineTypeName
            memDXF(i).TextInvisible = TextInvisible
            memDXF(i).Extrusion = Extrusion
            memDXF(i).StartAngle = StartAngle
            memDXF(i).EndAngle = EndAngle
            memDXF(i).ImageDefHandle = ImageDefHandle

            memDXF(i).Handle = Handle
            memDXF(i).PixelWidthX = PixelWidthX
            memDXF(i).PixelWidthY = PixelWidthY
            memDXF(i).PaperSpace = PaperSpace

            memDXF(i).Degree = Degree
            memDXF(i).ControlPointsCount = ControlPointsCount
            memDXF(i).KnotPointsCount = KnotPointsCount
            memDXF(i).FitPointsCount = FitPointsCount


            If Not Knot Is Nothing Then
                If Knot.Length > 0 Then
                    ReDim memDXF(i).Knot(UBound(Knot))
                    For i1 = 0 To UBound(Knot)
                        memDXF(i).Knot(i1) = Knot(i1)
                    Next i1
                End If
            End If
        Else
            BLKCount += 1
            i = BLKCount
            ReDim Preserve memBLK(i)
            ReDim memBLK(i).Vert(iv)
            memBLK(i).nv = iv
            memBLK(i).elemType = Status
            memBLK(i).flag = flag
            memBLK(i).Layer = Layer
            memBLK(i).Text = Text
            memBLK(i).Angle = Angle
            memBLK(i).TextHeight = TextHeight
            memBLK(i).TextJustify = TextJustify

            memBLK(i).Block = Block
            memBLK(i).TextAttrib = TextAttrib
            memBLK(i).ang2 = ang2
            memBLK(i).Color = Col
            memBLK(i).ScaleX = ScaleX
            memBLK(i).ScaleY = ScaleY
            For i1 = 0 To iv
                memBLK(i).Vert(i1) = Vert(i1)
            Next i1
            memBLK(i).pStartW = pStartW
            memBLK(i).pEndW = pEndW
            memBLK(i).LineTypeName = sLineTypeName
            memBLK(i).TextInvisible = TextInvisible
            memBLK(i).Extrusion = Extrusion
            memBLK(i).StartAngle = StartAngle
            memBLK(i).EndAngle = EndAngle
            memBLK(i).ImageDefHandle = ImageDefHandle

            memBLK(i).Handle = Handle
            memBLK(i).PixelWidthX = PixelWidthX
            memBLK(i).PixelWidthY = PixelWidthY
            memBLK(i).PaperSpace = PaperSpace
            memBLK(i).Degree = Degree
            memBLK(i).ControlPointsCount = ControlPointsCount
            memBLK(i).KnotPointsCount = KnotPointsCount
            memBLK(i).FitPointsCount = FitPointsCount

            If Not Knot Is Nothing Then
                If Knot.Length > 0 Then
                    ReDim memBLK(i).Knot(UBound(Knot))
                    For i1 = 0 To UBound(Knot)
                        memBLK(i).Knot(i1) = Knot(i1)
                    Next i1
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads one DXF pair: a group-code line turned into a number with Val, so padding such as "
    ''' 8" gives 8, then the value line as is. Example: lines "  8" and "WALLS" give dxfgroup 8 and
    ''' dxfvalue "WALLS".
    ''' </summary>
    Private Sub Readkey(ByRef fInp As Short, ByRef dxfgroup As Short, ByRef dxfvalue As String)
        sReadStr = LineInput(fInp)
        dxfgroup = CShort(Val(sReadStr))
        sReadStr = LineInput(fInp)
        dxfvalue = sReadStr
    End Sub

    ''' <summary>
    ''' Records one LAYER table entry in the drawing's layer list. A name already there, compared
    ''' trimmed and without regard to case, is left alone. Otherwise the first empty slot, or the
    ''' slot after the last one while under 255, gets the upper-cased name and a status of 1 (off or
    ''' frozen), 2 (locked) or 3 (both). Only a newly filled slot also adds a Layers entry with
    ''' Abs(Col), so GetLayerColor knows that color.
    ''' </summary>
    Private Sub SetLayer(ByRef Layer As String, ByRef Col As Short, ByRef pON As Byte, ByRef pFrozen As Byte, ByRef pLocked As Byte)
        Dim ix As Short
        Dim iFound As Boolean
        Dim bAdded As Boolean

        ' Val(Layer) = 0 = False reads as Val(Layer) <> 0. A negative color, meaning the layer is
        ' off in DXF, marks it frozen only when its name begins with a non-zero number.
        If Col < 0 And Val(Layer) = 0 = False Then
            pFrozen = 1
        End If

        'Check if the layer has been inserted in layer table, else initiate new values
        iFound = False
        For ix = 1 To lCyrazoLayers
            If Trim(UCase(Layer)) = Trim(UCase(sLayerNames(ix - 1))) Then
                iFound = True
                Exit For
            End If
        Next ix
        If Not iFound Then
            For ix = 1 To lCyrazoLayers
                If Trim(sLayerNames(ix - 1)) = Nothing Then
                    sLayerNames(ix - 1) = UCase(Layer)
                    If pON = 0 Or pFrozen = 1 Then
                        iStatus(ix - 1) = 1
                    End If
                    If pLocked = 1 Then
                        iStatus(ix - 1) = 2
                    End If
                    If pLocked = 1 And (pON = 0 Or pFrozen = 1) Then
                        iStatus(ix - 1) = 3
                    End If
                    bAdded = True
                    iFound = True
                    Exit For
                End If
            Next ix
            If Not iFound Then
                If ix <= 255 Then
                    sLayerNames(ix - 1) = UCase(Layer)
                    If pON = 0 Or pFrozen = 1 Then
                        iStatus(ix - 1) = 1
                    End If
                    If pLocked = 1 Then
                        iStatus(ix - 1) = 2
                    End If
                    If pLocked = 1 And (pON = 0 Or pFrozen = 1) Then
                        iStatus(ix - 1) = 3
                    End If
                    bAdded = True
                Else
                    lCyrazoLayers = 255
                End If
            End If
        End If
        ' The Layers table and oProp's layer list grow together here, and SetLayers receives the
        ' whole name and status arrays.
        If bAdded Then
            nLayers += 1
            ReDim Preserve Layers(nLayers)
            Layers(nLayers).Color = Math.Abs(Col)
            Layers(nLayers).onoma = UCase(Layer)
            Layers(nLayers).Visible = True
            Call oProp(avIndex).SetLayers(sLayerNames, iStatus)
        End If
    End Sub

    Private Sub SetStyle(ByRef Handle As String, ByRef ShapeFileName As String)
        nStyles += 1
        ReDim Preserve Styles(nStyles)
        Styles(nStyles).Handle = Handle
        Styles(nStyles).ShapeFileName = ShapeFileName
    End Sub

    ''' <summary>
    ''' Appends one LTYPE entry. Its elements are copied with VB6.CopyArray so the reader can erase
    ''' its own array for the next entry; element 0 stays unused because elements are filled from 1.
    ''' </summary>
    Private Sub SetLineTypes(ByRef LineTypeName As String, ByRef nLineTypeElems As Integer, ByRef LineTypeElems() As LineTypeElem)
        nLineTypes += 1
        If nLineTypes = 1 Then
            ReDim LineTypes(nLineTypes)
        Else
            ReDim Preserve LineTypes(nLineTypes)
        End If
        LineTypes(nLineTypes).Name = LineTypeName
        If nLineTypeElems > 0 Then
            LineTypes(nLineTypes).ElemsCount = CShort(nLineTypeElems)
            LineTypes(nLineTypes).Elems = CType(VB6.CopyArray(LineTypeElems), cACADIn.LineTypeElem())
        End If
    End Sub

    ''' <summary>
    ''' Looks up the layer's color by upper-cased name; 0 when the layer is not in Layers.
    ''' </summary>
    Private Function GetLayerColor(ByRef Layer As String) As Integer
        Dim i As Integer
        For i = 1 To nLayers
            If Layers(i).onoma = UCase(Layer) Then
                GetLayerColor = Layers(i).Color
                Exit For
            End If
        Next i
    End Function


    ''' <summary>
    ''' Looks up a block by exact, case-sensitive name and returns its base point and flags. When it
    ''' is not found, X, Y and flag keep their values and the result is False.
    ''' </summary>
    Private Function GetBlockInsertionPoint(ByRef Block As String, ByRef X As Single, ByRef Y As Single, Optional ByRef flag As Byte = 0) As Boolean
        Dim i As Integer
        For i = 1 To nBlocks
            If Blocks(i).onoma = Block Then
                X = Blocks(i).X
                Y = Blocks(i).Y
                flag = Blocks(i).flag
                GetBlockInsertionPoint = True
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Turns the DXF %% codes into characters; %%% is handled first, so "45%%d" becomes "45°" and
    ''' "%%p0.5" becomes "±0.5".
    ''' </summary>
    Private Function AcadText(ByRef sText As String) As String

        Dim sTextH As String

        sTextH = sText
        Call Replacement(sTextH, "%%%", "%")
        Call Replacement(sTextH, "%%d", "°")
        Call Replacement(sTextH, "%%p", "±")
        AcadText = sTextH

    End Function

    ''' <summary>
    ''' Maps (0, 0) and (r, 0) through the matrix and returns their distance, that is r scaled along
    ''' X. A matrix that doubles X turns a radius of 3 into 6.
    ''' </summary>
    Private Function TransformR(ByVal r As Single, ByRef mat2(,) As Single) As Single
        Dim xnew As Single
        Dim ynew As Single
        Dim x1 As Single
        Dim y1 As Single

        x1 = 0.0
        y1 = 0.0
        Call Transform2xy(x1, y1, mat2)
        xnew = r
        ynew = 0
        Call Transform2xy(xnew, ynew, mat2)
        Call oMath1.Distance(x1, y1, xnew, ynew, TransformR)
    End Function

    ''' <summary>
    ''' Maps a unit vector at sAngle through the matrix and returns the inclination of the result,
    ''' so rotations and mirrors in the matrix carry over to text angles.
    ''' </summary>
    Private Function TransformAngle(ByVal sAngle As Single, ByRef mat2(,) As Single) As Single
        Dim r As Single
        Dim xnew As Single, ynew As Single
        Dim x1 As Single, y1 As Single
        r = sAngle
        x1 = 0.0
        y1 = 0.0
        xnew = x1 + FnCos(r) * 1
        ynew = y1 + FnSin(r) * 1
        Call Transform2xy(x1, y1, mat2)
        Call Transform2xy(xnew, ynew, mat2)
        Call oMath1.LineInclination(xnew, ynew, x1, y1, TransformAngle)
    End Function

    ''' <summary>
    ''' The Add helpers share one pattern. Nothing happens while avIndex is 0 or fInitError is set.
    ''' The entity goes to oCyrazo(avIndex) on layer m_iLayer with sProp, and MainExplodeStr runs
    ''' after each add.
    ''' </summary>
    Private Function AddPoint(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal iClr As Short) As Integer
        Dim lResult As Integer
        Dim iWidth As Short
        Dim iStyle As Short

        If avIndex = 0 Or fInitError Then Exit Function

        iWidth = 1
        iStyle = 0

        lResult = oCyrazo(avIndex).Add_Point(x1, y1, z1, iClr, iWidth, iStyle, m_iLayer, sProp)
        AddPoint = lResult
        Call oModSxd(avIndex).MainExplodeStr()
    End Function

    Private Function AddLine(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single, ByVal iClr As Short, ByVal iStyle As Short) As Integer
        Dim lResult As Integer
        Dim iWidth As Short
        If avIndex = 0 Or fInitError Then Exit Function
        iWidth = 1
        lResult = oCyrazo(avIndex).Add_Line(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, m_iLayer, sProp)
        AddLine = lResult
        Call oModSxd(avIndex).MainExplodeStr()
    End Function

    ''' <summary>
    ''' SOLID corners come in DXF order 1, 2, 4, 3, so entries 3 and 4 of the 1-based arrays are
    ''' swapped to make a perimeter before the shape is added.
    ''' </summary>
    Private Function AddSolid(ByRef xp() As Single, ByRef yp() As Single, ByRef zp() As Single, ByVal iClr As Short, ByVal iType As Short) As Integer
        Dim myFill As CyrazoFill_t
        Dim lResult As Integer
        Dim iWidth As Short
        Dim iStyle As Short

        If avIndex = 0 Or fInitError Then Exit Function

        iWidth = 1
        iStyle = 0
        myFill.iInForeColor = iClr
        Call Swap(xp(3), xp(4))
        Call Swap(yp(3), yp(4))
        Call Swap(zp(3), zp(4))

        oDim(avIndex).ExtractOff = True
        lResult = oCyrazo(avIndex).Add_Shape(xp, yp, zp, myFill, sProp, iClr, iWidth, iStyle, m_iLayer, CyrazoShapeType.Any_s)
        oDim(avIndex).ExtractOff = False
        AddSolid = lResult

        Call oModSxd(avIndex).MainExplodeStr()

    End Function

    ''' <summary>
    ''' Adds an open or closed path from 1-based point arrays; iType is passed on as the line style.
    ''' </summary>
    Private Function AddPolyLine(ByRef xp() As Single, ByRef yp() As Single, ByRef zp() As Single, ByVal iClr As Short, ByVal iType As Short) As Integer
        Dim lResult As Integer
        Dim iW As Short

        If avIndex = 0 Or fInitError Then Exit Function
        iW = 1
        lResult = oCyrazo(avIndex).Add_PolyLine(xp, yp, zp, iClr, iW, iType, m_iLayer, sProp)
        AddPolyLine = lResult
        Call oModSxd(avIndex).MainExplodeStr()

    End Function

    ''' <summary>
    ''' Adds text at (X, Y). The height is turned into a scale factor, the font flags are swapped in
    ''' and restored afterwards, and a rotation about the insertion point is built when sAngle is
    ''' non-zero. mTextJustify uses the MTEXT attachment codes (1 top left to 9 bottom right), and 7
    ''' and 0 leave the point unchanged.
    ''' </summary>
    Private Function AddText(ByVal sText As String, ByVal X As Single, ByVal Y As Single, ByVal z As Single, ByVal sHeight As Single, ByVal sAngle As Single, ByVal iClr As Short, ByRef iFontNumber As Short, Optional ByRef fBold As Boolean = False, Optional ByRef fItalic As Boolean = False, Optional ByRef fUnderline As Boolean = False, Optional ByRef fStrikeOut As Boolean = False, Optional ByRef lCharSet As Integer = 0, Optional ByVal mTextJustify As Integer = 0) As Integer
        Dim s As Single
        Dim x1() As Single
        Dim y1() As Single
        Dim x2() As Single
        Dim y2() As Single
        Dim i As Integer
        Dim m_TextHeight As Single
        Dim lResult As Integer
        Dim iW As Short
        Dim iStyle As Short
        Dim mat1(,) As Single
        Dim p As Short
        Dim dir1 As Short
        Dim idb1 As Integer
        Dim p1 As Single
        Dim p2 As Single
        Dim db1 As Single
        Dim db2 As Single
        Dim fOldBold As Boolean, fOldItalic As Boolean, fOldUnderline As Boolean, fOldStrikethrough As Boolean, lCharSetOld As Integer
        Dim lxMin As Single, lxMax As Single, lyMin As Single, lyMax As Single

        If avIndex = 0 Or fInitError Then Exit Function

        iStyle = 0
        ' Height as a factor of two thirds of TextInitHeight: height 8 with TextInitHeight 12
        ' gives 1.
        m_TextHeight = sHeight / (oProp(avIndex).TextInitHeight * 2 / 3)
        ' The charset parameter is overwritten with -1 before it is stored in oProp.
        lCharSet = -1

        If iFontNumber <= 0 Or iFontNumber > 255 Then iFontNumber = 1

        Call Replacement(sText, vbCrLf, vbCr)

        iW = 1

        p = m_iLayer
        dir1 = 0

        ReDim mat1(3, 3)
        Call MATidn(mat1)

        ' The rotation matrix is built before any justification shift, and the shift below is
        ' applied only to unrotated text.
        If sAngle <> 0 Then
            dir1 = 0
            Call oMath1.Rot2dMat(sAngle, X, Y, dir1, mat1)
            dir1 = 1 'We have an angle
        End If

        If m_TextHeight <= 0 Then m_TextHeight = 1

        db1 = m_TextHeight
        db2 = m_TextHeight

        If iFontNumber = 0 Then iFontNumber = 1

        fOldBold = oProp(avIndex).FontBold
        fOldItalic = oProp(avIndex).FontItalic
        fOldUnderline = oProp(avIndex).FontUnderline
        fOldStrikethrough = oProp(avIndex).FontStrikethrough
        lCharSetOld = oProp(avIndex).FontCharset

        oProp(avIndex).FontBold = fBold
        oProp(avIndex).FontItalic = fItalic
        oProp(avIndex).FontUnderline = fUnderline
        oProp(avIndex).FontStrikethrough = fStrikeOut
        oProp(avIndex).FontCharset = lCharSet

        ' Justification measures the text outline with GetTextVectors and shifts the point by its
        ' width and height. Example: code 5 (middle center) with a 10 × 4 box moves X by -5 and Y
        ' by -2.
        If mTextJustify Then
            If sAngle = 0 Then
                idb1 = GetTextVectors(sText, oProp(avIndex).FontName, m_TextHeight, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2)
                If idb1 > 0 Then
                    lxMax = x1(1)
                    lxMin = x1(1)
                    lyMax = y1(1)
                    lyMin = y1(1)
                    For i = 1 To idb1
                        Call FindMaxMinXYZ(x1(i), y1(i), s, lxMax, lxMin, lyMax, lyMin, p1, p2)
                        Call FindMaxMinXYZ(x2(i), y2(i), s, lxMax, lxMin, lyMax, lyMin, p1, p2)
                    Next i
                    Select Case mTextJustify
                        Case 1
                            Y -= lyMax - lyMin
                        Case 2
                            X -= (lxMax - lxMin) / 2
                            Y -= lyMax - lyMin
                        Case 3
                            X -= lxMax - lxMin
                            Y -= lyMax - lyMin
                        Case 4
                            Y -= (lyMax - lyMin) / 2
                        Case 5
                            X -= (lxMax - lxMin) / 2
                            Y -= (lyMax - lyMin) / 2
                        Case 6
                            X -= lxMax - lxMin
                            Y -= (lyMax - lyMin) / 2
                        Case 8
                            X -= (lxMax - lxMin) / 2
                        Case 9
                            X -= lxMax - lxMin
                    End Select
                End If
            End If
        End If
        lResult = oCyrazo(avIndex).Add_Text(sText, X, Y, z, db1, db2, dir1, mat1, iFontNumber, iClr, iW, iStyle, p, sProp)
        AddText = lResult
        Call oModSxd(avIndex).MainExplodeStr()

        oProp(avIndex).FontBold = fOldBold
        oProp(avIndex).FontItalic = fOldItalic
        oProp(avIndex).FontUnderline = fOldUnderline
        oProp(avIndex).FontStrikethrough = fOldStrikethrough
        oProp(avIndex).FontCharset = lCharSetOld
    End Function

    ''' <summary>
    ''' Gets glyph outline segments for measuring text. It returns 0 for empty text or a
    ''' non-positive scale, and otherwise uses a height of TextScale × TextInitHeight × 0.6.
    ''' </summary>
    Private Function GetTextVectors(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single) As Integer

        Dim m_TextHeight As Single
        Dim db1 As Single

        If Len(sText) = 0 Then Exit Function
        If TextScale <= 0 Then Exit Function

        m_TextHeight = TextScale * oProp(avIndex).TextInitHeight * 0.6
        db1 = m_TextHeight

        If db1 <= 0 Then Exit Function
        GetTextVectors = GetTextVectorsAPI(sText, sFontName, db1, fBold, fItalic, fUnderline, fStrikeOut, x1, y1, x2, y2, avIndex)

    End Function

    Private Function AddCircle(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal r1 As Single, ByVal iClr As Short) As Integer
        Dim lResult As Integer
        Dim iWidth As Short
        Dim iStyle As Short
        If avIndex = 0 Or fInitError Then Exit Function
        iWidth = 1
        iStyle = 0
        lResult = oCyrazo(avIndex).Add_Circle(x1, y1, z1, r1, iClr, iWidth, iStyle, m_iLayer, sProp)
        AddCircle = lResult
        Call oModSxd(avIndex).MainExplodeStr()

    End Function

    ''' <summary>
    ''' Adds a true arc from thetaS to thetaE in degrees around (xc, yc). The end points are found
    ''' with PolarPoint, and the matrix and iTrns are passed on to Add_Arc.
    ''' </summary>
    Private Function AddCurveArc(ByVal xc As Single, ByVal yc As Single, ByVal zc As Single, ByVal r As Single, ByVal thetaS As Single, ByVal thetaE As Single, ByVal iClr As Short, ByVal iTrns As Short, ByRef mat3x3(,) As Single) As Integer
        Dim lResult As Integer
        Dim iPts As Short
        Dim iWidth As Short
        Dim iStyle As Short
        Dim x1 As Single
        Dim y1 As Single
        Dim z1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim z2 As Single

        If avIndex = 0 Or fInitError Then Exit Function

        iWidth = 1
        iStyle = 0

        Call oMath(avIndex).PolarPoint(xc, yc, r, thetaS, x1, y1)
        Call oMath(avIndex).PolarPoint(xc, yc, r, thetaE, x2, y2)

        iPts = 2
        lResult = oCyrazo(avIndex).Add_Arc(x1, y1, z1, x2, y2, z2, xc, yc, zc, iClr, iWidth, iStyle, m_iLayer, sProp, iPts, iTrns, mat3x3)

        AddCurveArc = lResult
        Call oModSxd(avIndex).MainExplodeStr()

    End Function

    ''' <summary>
    ''' Approximates an arc with chords from thetaS to thetaE in degrees: 72 steps per full turn, so
    ''' 5 degrees each. Example: 0 to 90 gives points at 0, 5, ..., 90 and 18 segments stored at
    ''' 1..18, plus one more to the exact end if the last step falls short. With iTrns = 1 every
    ''' segment end goes through mat3x3. Returns Add_BlockLines' id, or 0 when fewer than two points
    ''' came out.
    ''' </summary>
    Private Function AddArc(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal r1 As Single, ByVal thetaS As Single, ByVal thetaE As Single, ByVal iClr As Short, ByVal iTrns As Short, ByRef mat3x3(,) As Single) As Integer
        Dim lResult As Integer
        Dim iWidth As Short
        Dim iStyle As Short
        Dim db As Single
        Dim j As Integer
        Dim k As Single
        Dim p1 As Single
        Dim p2 As Single
        Dim p3 As Single
        Dim p4 As Single
        Dim pPrevX As Single
        Dim pPrevY As Single
        Dim pEndX As Single
        Dim pEndY As Single
        Dim theta As Single
        Dim xs(), ys(), zs(), xe(), ye(), ze() As Single

        If avIndex = 0 Or fInitError Then Exit Function

        iWidth = 1
        iStyle = 0

        k = z1
        db = 72.0!  'number of points
        ReDim xs(db)
        ReDim ys(db)
        ReDim zs(db)
        ReDim xe(db)
        ReDim ye(db)
        ReDim ze(db)

        p1 = 360.0! / db
        j = 0
        ' Arcs run counter-clockwise: 350 to 10 becomes 350 to 370, and angles over 360 are
        ' wrapped when points are computed.
        If thetaE < thetaS Then thetaE = thetaE + 360  'close to correct direction

        ' Spans of 5 degrees or less get a finer step of span / 18, so a 3-degree arc steps by
        ' about 0.167.
        If Math.Abs(thetaE - thetaS) <= p1 Then p1 = Math.Abs(thetaE - thetaS) / (db / 4)

        If p1 > 0 Then   'if p1 is very small (almost equal zero) this is a loop!!!!!
            For theta = thetaS To thetaE Step p1
                j = j + 1
                p2 = theta
                If p2 > 360 Then p2 = p2 - 360
                p3 = x1 + r1 * FnCos(p2)
                p4 = y1 + r1 * FnSin(p2)
                If j > 1 Then
                    xs(j - 1) = pPrevX
                    ys(j - 1) = pPrevY
                    xe(j - 1) = p3
                    ye(j - 1) = p4
                End If
                pPrevX = p3
                pPrevY = p4
            Next theta
        End If

        pEndX = x1 + r1 * FnCos(thetaE)
        pEndY = y1 + r1 * FnSin(thetaE)

        ' Adds a last segment to the exact end point when the stepping did not land on it.
        If pPrevX <> pEndX Or pPrevY <> pEndY Then
            p3 = pEndX
            p4 = pEndY
            j = j + 1
            If j > 1 Then
                xs(j - 1) = pPrevX
                ys(j - 1) = pPrevY
                xe(j - 1) = p3
                ye(j - 1) = p4
            End If
        End If

        If j > 1 Then
            ReDim Preserve xs(j - 1)
            ReDim Preserve ys(j - 1)
            ReDim Preserve zs(j - 1)
            ReDim Preserve xe(j - 1)
            ReDim Preserve ye(j - 1)
            ReDim Preserve ze(j - 1)
            If iTrns = 1 Then
                Dim nTransX As Single
                Dim nTransY As Single
                Dim i1 As Integer
                For i1 = 1 To j - 1
                    nTransX = xs(i1)
                    nTransY = ys(i1)
                    Call Transform2xy(nTransX, nTransY, mat3x3)
                    xs(i1) = nTransX
                    ys(i1) = nTransY
                    nTransX = xe(i1)
                    nTransY = ye(i1)
                    Call Transform2xy(nTransX, nTransY, mat3x3)
                    xe(i1) = nTransX
                    ye(i1) = nTransY
                Next i1
            End If
            lResult = oCyrazo(avIndex).Add_BlockLines(xs, ys, zs, xe, ye, ze, iClr, iWidth, iStyle, m_iLayer, sProp)
            AddArc = lResult
            Call oModSxd(avIndex).MainExplodeStr()

        End If

    End Function

    ''' <summary>
    ''' Same chord scheme as AddArc for an ellipse, with aR along X and bR along Y at the parametric
    ''' angle. It relies on the caller's matrix for rotation and placement when iTrns is 1, and
    ''' returns True when Add_BlockLines gives a non-zero id.
    ''' </summary>
    Private Function AddEllipseArc(ByRef fx As Single, ByRef fy As Single, ByRef fz As Single, ByRef aR As Single, ByRef bR As Single, ByRef thetaS As Single, ByRef thetaE As Single, ByVal iClr As Short, ByVal iTrns As Short, ByRef mat3x3(,) As Single) As Boolean
        Dim iWidth As Short
        Dim iStyle As Short
        Dim db As Single
        Dim i As Integer
        Dim k As Single
        Dim p1 As Single
        Dim p2 As Single
        Dim p3 As Single
        Dim p4 As Single
        Dim pPrevX As Single
        Dim pPrevY As Single
        Dim pEndX As Single
        Dim pEndY As Single
        Dim theta As Single
        Dim xs(), ys(), zs(), xe(), ye(), ze() As Single

        If avIndex = 0 Or fInitError Then Exit Function

        iWidth = 1
        iStyle = 0

        k = fz
        db = 72.0!  'number of points
        ReDim xs(db)
        ReDim ys(db)
        ReDim zs(db)
        ReDim xe(db)
        ReDim ye(db)
        ReDim ze(db)

        p1 = 360.0! / db
        i = 0
        If thetaE < thetaS Then thetaE = thetaE + 360  'close to correct direction

        If Math.Abs(thetaE - thetaS) <= p1 Then p1 = Math.Abs(thetaE - thetaS) / (db / 4)

        If p1 > 0 Then   'if p1 is very small (almost equal zero) this is a loop!!!!!
            For theta = thetaS To thetaE Step p1
                i = i + 1
                p2 = theta
                If p2 > 360 Then p2 = p2 - 360
                p3 = fx + aR * FnCos(p2)
                p4 = fy + bR * FnSin(p2)
                If i > 1 Then
                    xs(i - 1) = pPrevX
                    ys(i - 1) = pPrevY
                    xe(i - 1) = p3
                    ye(i - 1) = p4
                End If
                pPrevX = p3
                pPrevY = p4
            Next theta
        End If

        pEndX = fx + aR * FnCos(thetaE)
        pEndY = fy + bR * FnSin(thetaE)

        If pPrevX <> pEndX Or pPrevY <> pEndY Then

            p3 = pEndX
            p4 = pEndY
            i = i + 1
            If i > 1 Then
                xs(i - 1) = pPrevX
                ys(i - 1) = pPrevY
                xe(i - 1) = p3
                ye(i - 1) = p4
            End If
        End If

        If i > 1 Then
            ReDim Preserve xs(i - 1)
            ReDim Preserve ys(i - 1)
            ReDim Preserve zs(i - 1)
            ReDim Preserve xe(i - 1)
            ReDim Preserve ye(i - 1)
            ReDim Preserve ze(i - 1)
            If iTrns = 1 Then
                Dim nTransX As Single
                Dim nTransY As Single
                Dim i1 As Integer
                For i1 = 1 To i - 1
                    nTransX = xs(i1)
                    nTransY = ys(i1)
                    Call Transform2xy(nTransX, nTransY, mat3x3)
                    xs(i1) = nTransX
                    ys(i1) = nTransY
                    nTransX = xe(i1)
                    nTransY = ye(i1)
                    Call Transform2xy(nTransX, nTransY, mat3x3)
                    xe(i1) = nTransX
                    ye(i1) = nTransY
                Next i1
            End If
            AddEllipseArc = oCyrazo(avIndex).Add_BlockLines(xs, ys, zs, xe, ye, ze, iClr, iWidth, iStyle, m_iLayer, sProp) <> 0
            Call oModSxd(avIndex).MainExplodeStr()
        End If
    End Function

    ''' <summary>
    ''' Starts drawing the stored entities: an identity matrix whose translation row holds the
    ''' insertion point is handed to WriteElements; pInsZ is not used.
    ''' </summary>
    Private Function StartImport(ByRef pInsX As Single, ByRef pInsY As Single, ByRef pInsZ As Single) As Boolean
        Dim mat3x3(3, 3) As Single

        Call MATidn(mat3x3)
        If Not (pInsX = 0 And pInsY = 0) Then
            mat3x3(3, 1) = pInsX
            mat3x3(3, 2) = pInsY
        End If

        Call WriteElements(memDXF, mat3x3)
        StartImport = True

    End Function

    ''' <summary>
    ''' Parses the DXF pairs into the tables and entity arrays, then finds the extents and draws.
    ''' iStatus is the kind of record being read (see DXFElem), plus 8 BLOCK, 9 LAYER, 12 STYLE, 13
    ''' LTYPE and 25/26 for the header extents. iWhatBox is the index of the last vertex read, or -1
    ''' for none. Returns False for an empty or missing path, otherwise StartImport's result.
    ''' </summary>
    Private Function BeginReadDXF(ByRef sDxfFile As String, ByRef pInsX As Single, ByRef pInsY As Single, ByRef pInsZ As Single) As Boolean
        Dim iFile As Short
        Dim dxfgroup As Short
        Dim iStatus As Short
        Dim iWhatBox As Short
        Dim LineTypeName As String
        Dim StyleHandle As String
        Dim ShapeFileName As String
        Dim Handle As String
        Dim Layer As String
        Dim Text As String
        Dim TextHeight As Single
        Dim TextInvisible As Boolean
        Dim TextJustify As Integer
        Dim TextAttrib As String
        Dim ang2 As Single
        Dim Angle As Single
        Dim StartAngle As Single
        Dim EndAngle As Single
        Dim iColor As Short
        Dim Extrusion As ElemExtrusion
        Dim Block As String
        Dim Verts() As Coord
        Dim flag As Short
        Dim pStartW As Single
        Dim pEndW As Single
        Dim ScaleX As Single
        Dim ScaleY As Single
        Dim Attrib As Boolean
        Dim LineTypeElems() As LineTypeElem
        Dim nLineTypeElems As Integer
        Dim nLineTypeElem As Integer
        Dim sLineTypeName As String
        Dim sValue As String
        Dim lngValue As Integer
        Dim ControlPointsCount As Short
        Dim KnotPointsCount As Short
        Dim FitPointsCount As Short
        Dim Knot() As Single
        Dim LayerON As Byte
        Dim LayerFrozen As Byte
        Dim LayerLocked As Byte

        Dim ImageDefHandle As String
        Dim lPixelWidthX As Single
        Dim lPixelWidthY As Single
        Dim bPaperSpace As Boolean
        Dim iSplineDegree As Short

        BeginReadDXF = False

        If sDxfFile = Nothing Then Exit Function
        If IsFile(sDxfFile) = False Then Exit Function

        ' Sentinel for the extents: Max starts at -1e9 and Min at +1e9, so the first point sets
        ' all four.
        lngValue = 1000000000
        ReDim Verts(50)

        On Error GoTo cErr

        ' Me.iStatus is the layer status field; the local iStatus declared above hides it inside
        ' this method.
        lCyrazoLayers = oProp(avIndex).GetLayers(sLayerNames, Me.iStatus)
        Erase memDXF
        DXFCount = 0
        Erase memBLK
        BLKCount = 0
        Erase Blocks
        nBlocks = 0
        Erase Styles
        nStyles = 0
        Erase LineTypes
        nLineTypes = 0
        fLim = False

        ' open file for input
        iFile = CShort(FreeFile())
        FileOpen(iFile, sDxfFile, OpenMode.Input)

        ' loop for each valid entry

        Do While Not EOF(iFile)
            ' focus on an entry
            Call Readkey(iFile, dxfgroup, sValue)
            If sValue = "EOF" Then Exit Do 'Exit the loop.
' Label lets the SPLINE branch handle again the group-0 pair that ended the spline, without
' reading a new pair.
Label:
            ' check n read the group
            If dxfgroup = 9 And sValue = "$EXTMIN" Then
                iWhatBox = -1
                iStatus = 25
                GoTo zzzNext
            ElseIf dxfgroup = 9 And sValue = "$EXTMAX" Then
                iStatus = 26
                GoTo zzzNext
            ElseIf Attrib And sValue = "SEQEND" Then
                Attrib = False
            ElseIf Attrib And iStatus = 7 Then
                Attrib = False
            End If

            If iStatus <> 9 And iStatus <> 12 And iStatus <> 13 Then 'If NOT looking for a block or layer entry then..

                ' A group 0 pair closes the current record. It is stored when it has at least one
                ' vertex and is not a BLOCK, unless attribute mode is on or the new record is a
                ' VERTEX. POLYLINE or SEQEND also close a record with vertices, and a spline with
                ' data is stored when its reading loop hands control back.
                If (Not Attrib And (dxfgroup = 0 And iStatus <> 0 And iStatus <> 8 And sValue <> "VERTEX" And iWhatBox >= 0)) _
                        Or (sValue = "POLYLINE" And iWhatBox >= 0) _
                        Or (sValue = "SEQEND" And iWhatBox >= 0) _
                        Or (iStatus = 18 And iWhatBox >= 0) Then

                    ' Color 256 (BYLAYER) or -1 (no group 62 read) takes the layer's color from
                    ' the LAYER table.
                    If (iColor = 256 Or iColor = -1) Then
                        iColor = GetLayerColor(Layer)
                    End If

                    Call WriteObj(iStatus, iWhatBox, Verts, flag, Layer, iColor, Text, Angle, TextHeight, Block, TextAttrib, ang2, ScaleX, ScaleY, pStartW, pEndW, TextJustify, sLineTypeName, TextInvisible, Extrusion, StartAngle, EndAngle, ImageDefHandle, Handle, lPixelWidthX, lPixelWidthY, bPaperSpace, iSplineDegree, ControlPointsCount, KnotPointsCount, Knot, FitPointsCount)

                    ' A fresh 51-slot vertex array for the next record; the spline fields are
                    ' cleared only after a spline.
                    ReDim Verts(50)

                    If iStatus = 18 Then
                        ControlPointsCount = 0
                        KnotPointsCount = 0
                        FitPointsCount = 0
                        iSplineDegree = 0
                        ReDim Knot(0)
                    End If
                    iWhatBox = -1
                    iStatus = 0
                End If

                ' Field reset at each new record except VERTEX, so a POLYLINE's header values stay
                ' in force for its vertices.
                If dxfgroup = 0 And sValue <> "VERTEX" Then
                    flag = 0
                    iColor = -1
                    Text = Nothing
                    Layer = Nothing
                    Angle = 0
                    ang2 = 0
                    TextHeight = 0
                    TextJustify = 0
                    ScaleX = 0
                    ScaleY = 0
                    TextAttrib = Nothing
                    pStartW = 0
                    pEndW = 0
                    sLineTypeName = Nothing
                    TextInvisible = False
                    Extrusion.X = 0
                    Extrusion.Y = 0
                    Extrusion.z = 0
                    bPaperSpace = False
                End If

            ElseIf iStatus = 9 Then 'Looking for a layer entry

                ' A LAYER entry ends at the next group 0; its collected name, color and flags go
                ' to SetLayer, then the values are cleared.
                If dxfgroup = 0 Then 'Flag to save the layer name.

                    Call SetLayer(Layer, iColor, LayerON, LayerFrozen, LayerLocked)

                    iColor = -1
                    LayerON = 0
                    LayerFrozen = 0
                    LayerLocked = 0
                    Layer = Nothing

                End If

            ElseIf iStatus = 12 Then 'Looking for style entry
                ' A STYLE entry is kept only when it has both a handle (group 5) and a shape file
                ' name (group 3).
                If dxfgroup = 0 Then
                    If StyleHandle <> Nothing And ShapeFileName <> Nothing Then
                        Call SetStyle(StyleHandle, ShapeFileName)
                    End If
                    StyleHandle = Nothing
                    ShapeFileName = Nothing
                End If

            ElseIf iStatus = 13 Then 'Looking for linetype entry
                ' An LTYPE entry ends at the next group 0; its collected elements are passed on,
                ' then cleared for the next entry.
                If dxfgroup = 0 Then
                    If LineTypeName <> Nothing Then
                        Call SetLineTypes(LineTypeName, nLineTypeElems, LineTypeElems)
                    End If
                    Erase LineTypeElems
                    nLineTypeElems = 0
                    nLineTypeElem = 0
                    LineTypeName = Nothing
                End If
            End If

            ' Group 0 names the next record; iStatus is set from it, and unknown names leave 0 so
            ' their groups are ignored.
            If dxfgroup = 0 Then

                iStatus = 0

                If sValue = "LINE" Then
                    iWhatBox = -1
                    iStatus = 1

                ElseIf sValue = "POINT" Then
                    iWhatBox = -1
                    iStatus = 10

                ElseIf sValue = "SOLID" Then
                    iWhatBox = -1
                    iStatus = 2

                ElseIf sValue = "LWPOLYLINE" Then
                    iWhatBox = -1
                    iStatus = 3

                ElseIf sValue = "POLYLINE" Then
                    ' POLYLINE header: pairs are read here up to the first VERTEX or SEQEND.
                    ' Widths 40/41 are kept, the header's own 10/20/30 point is ignored, and other
                    ' codes (layer, flag, color) go to DxfGroupValue. The following VERTEX records
                    ' then add their points with iStatus still 3.
                    iStatus = 3

                    Do
                        ' focus on an entry
                        Call Readkey(iFile, dxfgroup, sValue)
                        If sValue = "EOF" Or sValue = "SEQEND" Or sValue = "VERTEX" Then Exit Do
                        If dxfgroup = 40 Then
                            pStartW = CSng(Val(sValue))
                        ElseIf dxfgroup = 41 Then
                            pEndW = CSng(Val(sValue))
                        ElseIf dxfgroup = 10 Or dxfgroup = 20 Or dxfgroup = 30 Then
                        Else
                            Call DxfGroupValue(dxfgroup, sValue, iStatus, flag, Layer, Angle, Text, TextHeight, TextJustify, TextInvisible, ScaleX, ScaleY, iColor, Block, TextAttrib, ang2, Attrib, StyleHandle, ShapeFileName, LineTypeName, LineTypeElems, nLineTypeElems, nLineTypeElem, sLineTypeName, LayerON, LayerFrozen, LayerLocked, Extrusion, StartAngle, EndAngle, iWhatBox, Verts, ControlPointsCount, KnotPointsCount, FitPointsCount, Handle, lPixelWidthX, lPixelWidthY, bPaperSpace, iSplineDegree)
                        End If
                    Loop While (sValue <> "VERTEX") And (sValue <> "SEQEND")

                    iWhatBox = -1
                    GoTo zzzNext

                ElseIf sValue = "SPLINE" Then
                    ' SPLINE: pairs are read here until the next group 0. Each group 40 knot is
                    ' appended after slot 0 and the rest go to DxfGroupValue; GoTo Label then
                    ' handles the group 0 pair so the spline is stored.
                    iStatus = 18
                    iWhatBox = -1

                    ReDim Knot(0)

                    Do

                        Call Readkey(iFile, dxfgroup, sValue)
                        If sValue = "EOF" Then GoTo Label

                        If dxfgroup = 40 Then
                            ReDim Preserve Knot(UboundSngX(Knot) + 1)
                            Knot(UboundSngX(Knot)) = CSng(Val(sValue))
                        Else
                            Call DxfGroupValue(dxfgroup, sValue, iStatus, flag, Layer, Angle, Text, TextHeight, TextJustify, TextInvisible, ScaleX, ScaleY, iColor, Block, TextAttrib, ang2, Attrib, StyleHandle, ShapeFileName, LineTypeName, LineTypeElems, nLineTypeElems, nLineTypeElem, sLineTypeName, LayerON, LayerFrozen, LayerLocked, Extrusion, StartAngle, EndAngle, iWhatBox, Verts, ControlPointsCount, KnotPointsCount, FitPointsCount, Handle, lPixelWidthX, lPixelWidthY, bPaperSpace, iSplineDegree)
                        End If

                    Loop Until Val(dxfgroup) = 0
                    GoTo Label

                ElseIf sValue = "MTEXT" Then
                    iWhatBox = -1
                    iStatus = 11

                ElseIf sValue = "TEXT" Or sValue = "ATTRIB" Then
                    iWhatBox = -1
                    iStatus = 4

                ElseIf sValue = "ATTDEF" Then
                    iWhatBox = -1
                    iStatus = 15

                ElseIf sValue = "CIRCLE" Then
                    iStatus = 5
                    iWhatBox = -1

                ElseIf sValue = "ARC" Then
                    iStatus = 6
                    iWhatBox = -1

                ElseIf sValue = "ELLIPSE" Then
                    iStatus = 17
                    iWhatBox = -1

                ElseIf sValue = "LAYER" Then
                    iStatus = 9
                    iWhatBox = -1

                ElseIf sValue = "BLOCK" Then
                    iStatus = 8

                ElseIf sValue = "INSERT" Then
                    iStatus = 7

                ElseIf sValue = "DIMENSION" Then
                    iStatus = 14

                ElseIf sValue = "STYLE" Then
                    iStatus = 12
                    iWhatBox = -1

                ElseIf sValue = "LTYPE" Then
                    iStatus = 13
                    iWhatBox = -1

                ElseIf (sValue = "ENDBLK") Or (sValue = "ENDTAB") Then
                    Block = Nothing
                    iStatus = 0
                ElseIf sValue = "VERTEX" Then
                    ' VERTEX keeps iWhatBox, so each vertex's 10/20/30 adds to the same polyline.
                    iStatus = 3
                ElseIf sValue = "3DFACE" Then
                    iStatus = 16
                    iWhatBox = -1

                ElseIf sValue = "IMAGE" Then
                    iStatus = 19

                ElseIf sValue = "IMAGEDEF" Then
                    iStatus = 20

                ElseIf iStatus = 0 Then
                    iWhatBox = -1
                End If
            ElseIf dxfgroup = 340 Then
                If iStatus = 13 Then
                    LineTypeElems(nLineTypeElem).StylePointer = sValue
                ElseIf iStatus = 19 Then
                    ImageDefHandle = sValue
                End If
            End If
            ' The ENTITIES section follows the tables, so the LTYPE and STYLE entries are complete
            ' and can be turned into Cyrazo line styles before any entity uses them.
            If dxfgroup = 2 And sValue = "ENTITIES" Then
                Call AddCyrazoLineTypes(m_sDxfFile)
            End If

            ' DxfGroupValue is not called with no active record, on group 0, or for codes above 80
            ' other than the extrusion codes 210/220/230 (so group 100 subclass markers, for
            ' example, are skipped).
            If iStatus = 0 Or dxfgroup = 0 Or (dxfgroup > 80 And dxfgroup <> 210 And dxfgroup <> 220 And dxfgroup <> 230) Then GoTo zzzNext

            Call DxfGroupValue(dxfgroup, sValue, iStatus, flag, Layer, Angle, Text, _
            TextHeight, TextJustify, TextInvisible, ScaleX, ScaleY, iColor, Block, TextAttrib, ang2, _
            Attrib, StyleHandle, ShapeFileName, LineTypeName, _
            LineTypeElems, nLineTypeElems, nLineTypeElem, sLineTypeName, LayerON, LayerFrozen, LayerLocked, Extrusion, StartAngle, EndAngle, iWhatBox, Verts, ControlPointsCount, KnotPointsCount, FitPointsCount, Handle, lPixelWidthX, lPixelWidthY, bPaperSpace, iSplineDegree)
zzzNext:

        Loop

        FileClose(iFile)

        ' Without header extents, CalcBorders measures the stored entities and the box is widened
        ' by 20% of its size on each side.
        If Not fLim Then

            Maxx = -lngValue
            Minx = lngValue
            Maxy = -lngValue
            Miny = lngValue

            Dim mat3x3(,) As Single

            ReDim mat3x3(3, 3)

            Call MATidn(mat3x3)

            Call CalcBorders(memDXF, mat3x3)

            'Extend limits
            Dim lDX As Single = Maxx - Minx
            Dim lDY As Single = Maxy - Miny
            ' Example: X from 0 to 100 becomes -20 to 120.
            Minx = Minx - 0.2 * lDX
            Maxx = Maxx + 0.2 * lDX
            Miny = Miny - 0.2 * lDY
            Maxy = Maxy + 0.2 * lDY
            fLim = True
        End If

        BeginReadDXF = StartImport(pInsX, pInsY, pInsZ)
        Exit Function


' On an error the result is set False and execution continues with the next statement.
cErr:

        BeginReadDXF = False
        Resume Next

    End Function

    ''' <summary>
    ''' Stores one group value in the record fields by the current Status; all reader state comes in
    ''' ByRef. For most kinds each X code 10 to 19 adds a vertex (iv + 1), each Y code writes
    ''' Vert(code - 20).Y, and Z codes write the latest vertex. Polylines, splines, images, arcs,
    ''' MTEXT and dimensions follow the special rules below.
    ''' </summary>
    Private Sub DxfGroupValue(ByRef dxfgroup As Short, ByRef dxfvalue As String, ByRef Status As Short, ByRef flag As Short, ByRef Layer As String, ByRef Angle As Single, ByRef Text As String, ByRef TextHeight As Single, ByRef TextJustify As Integer, ByRef TextInvisible As Boolean, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef Col As Short, ByRef Block As String, ByRef TextAttrib As String, ByRef ang2 As Single, ByRef Attrib As Boolean, ByRef StyleHandle As String, ByRef ShapeFileName As String, ByRef LineTypeName As String, ByRef LineTypeElems() As LineTypeElem, ByRef nLineTypeElems As Integer, ByRef nLineTypeElem As Integer, ByRef sLineTypeName As String, ByRef pLayerON As Byte, ByRef pLayerFrozen As Byte, ByRef pLayerLocked As Byte, ByRef Extrusion As ElemExtrusion, ByRef StartAngle As Single, ByRef EndAngle As Single, ByRef iv As Short, ByRef Vert() As Coord, ByRef ControlPointsCount As Short, ByRef KnotPointsCount As Short, ByRef FitPointsCount As Short, ByRef Handle As String, ByRef PixelWidthX As Single, ByRef PixelWidthY As Single, ByRef PaperSpace As Boolean, ByVal Degree As Short)
        On Error Resume Next
        Dim iRet As Short
        Select Case dxfgroup

            Case 1
                Text = dxfvalue

            Case 2
                ' Each BLOCK name opens a new Blocks entry. Block stays set until ENDBLK, so every
                ' entity read in between goes to memBLK under that name.
                If Status = 8 Then
                    Block = dxfvalue
                    nBlocks += 1
                    ReDim Preserve Blocks(nBlocks)
                    Blocks(nBlocks).onoma = Block

                ElseIf Status = 7 Or Status = 14 Then
                    TextAttrib = dxfvalue

                ElseIf Status = 9 Then
                    Layer = dxfvalue
                ElseIf Status = 13 Then
                    LineTypeName = dxfvalue
                End If
            Case 3
                If Status = 12 Then
                    ShapeFileName = dxfvalue
                ElseIf Status = 20 Then
                    Handle = dxfvalue
                End If
            Case 5
                If Status = 12 Then
                    StyleHandle = dxfvalue
                ElseIf Status = 20 Then
                    Handle = dxfvalue
                End If
            Case 6
                If Status = 1 Then
                    sLineTypeName = dxfvalue
                End If
            Case 8

                Layer = dxfvalue

            Case 9

                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).Text = dxfvalue

                End If
            Case 10 To 19
                If Status = 8 And nBlocks Then
                    Blocks(nBlocks).X = CSng(Val(dxfvalue))
                ElseIf Status = 14 Then ' dimension
                    iv += 1
                    If UBound(Vert) < iv Then
                        ReDim Preserve Vert(iv)
                    End If

                ElseIf Status = 11 And (dxfgroup = 11 Or dxfgroup = 21 Or dxfgroup = 31) Then ' Mtext
                    If dxfgroup = 11 Then
                        iv += 1
                        If UBound(Vert) < iv Then
                            ReDim Preserve Vert(iv)
                        End If
                        Vert(iv).X = CSng(Val(dxfvalue))
                    ElseIf dxfgroup = 21 Then
                        Vert(iv).Y = CSng(Val(dxfvalue))
                    ElseIf dxfgroup = 22 Then
                        Vert(iv).z = CSng(Val(dxfvalue))
                    End If
                ElseIf Status = 18 Then 'spline
                    If dxfgroup = 10 Then
                        iv += 1
                        If UBound(Vert) < iv Then
                            ReDim Preserve Vert(iv)
                        End If

                        Vert(iv).X = CSng(Val(dxfvalue))
                    ElseIf dxfgroup = 11 And ControlPointsCount = 0 Then
                        iv += 1
                        If UBound(Vert) < iv Then
                            ReDim Preserve Vert(iv)
                        End If
                        Vert(iv).X = CSng(Val(dxfvalue))
                    End If
                ElseIf Status = 19 Then 'image
                    ' IMAGE: group 10 (insertion point) and group 13 (pixel counts) become Vert(0)
                    ' and Vert(1); group 11 X is the pixel width.
                    If dxfgroup = 10 Or dxfgroup = 13 Then
                        iv += 1
                        If UBound(Vert) < iv Then
                            ReDim Preserve Vert(iv)
                        End If

                        Vert(iv).X = CSng(Val(dxfvalue))
                    ElseIf dxfgroup = 11 Then
                        PixelWidthX = CSng(Val(dxfvalue))
                    End If
                ElseIf Status = 6 Then
                    ' ARC: group 10 resets the array to the single center vertex.
                    If dxfgroup = 10 Then
                        iv = 0
                        ReDim Vert(iv)
                        Vert(iv).X = CSng(Val(dxfvalue))
                    End If
                Else
                    iv += 1
                    If UBound(Vert) < iv Then
                        ReDim Preserve Vert(iv)
                    End If

                    Vert(iv).X = CSng(Val(dxfvalue))
                End If
            Case 20 To 29
                If Status = 8 And nBlocks Then
                    Blocks(nBlocks).Y = CSng(Val(dxfvalue))
                Else
                    ' The Y and Z codes of a DIMENSION are ignored.
                    If Status = 14 Then
                        Exit Sub
                    ElseIf Status = 18 Then

                        If dxfgroup = 20 Then
                            If iv <> -1 Then Vert(iv).Y = CSng(Val(dxfvalue))
                        ElseIf dxfgroup = 21 And ControlPointsCount = 0 Then
                            If iv <> -1 Then Vert(iv).Y = CSng(Val(dxfvalue))
                        End If
                    ElseIf Status = 19 Then
                        ' IMAGE: Y codes 20 and 23 fill the current vertex and group 22 is the
                        ' pixel height.
                        If dxfgroup = 20 Or dxfgroup = 23 Then
                            Vert(iv).Y = CSng(Val(dxfvalue))
                        ElseIf dxfgroup = 22 Then
                            PixelWidthY = CSng(Val(dxfvalue))
                        End If
                    ElseIf Status = 3 Then
                        Vert(iv).Y = CSng(Val(dxfvalue))
                    ElseIf Status = 6 Then
                        If dxfgroup = 20 Then
                            Vert(iv).Y = CSng(Val(dxfvalue))
                        End If
                    Else
                        ' General rule: the Y code picks the vertex by its own index, so 21 fills
                        ' Vert(1) after 11 added it.
                        If UBound(Vert) >= (dxfgroup - 20) Then
                            Vert(dxfgroup - 20).Y = CSng(Val(dxfvalue))
                        End If
                        ' $EXTMAX's Y code jumps to m2855, which copies Vert(0) and Vert(1) into
                        ' the extents.
                        If Status = 26 Then
                            iRet = 1
                            GoTo m2855
                        End If
                    End If
                End If
            Case 30 To 39
                If Status = 14 Then
                    Exit Sub
                ElseIf Status = 18 Then
                    If dxfgroup = 30 Then
                        If iv <> -1 Then Vert(iv).z = CSng(Val(dxfvalue))
                    ElseIf dxfgroup = 31 And ControlPointsCount = 0 Then
                        If iv <> -1 Then Vert(iv).z = CSng(Val(dxfvalue))
                    End If
                Else
                    If Status = 6 Then
                        If dxfgroup = 30 Then
                            Vert(iv).z = CSng(Val(dxfvalue))
                        End If
                    ElseIf iv <> -1 Then
                        Vert(iv).z = CSng(Val(dxfvalue))
                    End If
                End If
            Case 40
                TextHeight = CSng(Val(dxfvalue))
            ' Group 41 is the ELLIPSE start parameter, or the X scale for kinds below 14, which
            ' covers INSERT.
            Case 41
                If Status = 17 Then
                    StartAngle = CSng(Val(dxfvalue))
                Else
                    If Status < 14 Then
                        ScaleX = CSng(Val(dxfvalue))
                    End If
                End If
            Case 42
                ' Group 42 is the bulge of the current polyline or spline vertex, the ELLIPSE end
                ' parameter, or the Y scale.
                If (Status = 3 Or Status = 18) And iv <> -1 Then
                    Vert(iv).bulge = CSng(Val(dxfvalue))
                ElseIf Status = 17 Then
                    EndAngle = CSng(Val(dxfvalue))
                Else
                    If Status < 14 Then
                        ScaleY = CSng(Val(dxfvalue))
                    End If
                End If
            Case 44
                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).OffsetX = CSng(Val(dxfvalue))
                End If
            Case 45
                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).OffsetY = CSng(Val(dxfvalue))
                End If
            Case 46
                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).ShapeScale = CSng(Val(dxfvalue))
                End If
            Case 49
                If Status = 13 Then
                    ' Each group 49 starts a new linetype element (1-based); the 44, 45, 46, 50,
                    ' 74, 75, 9 and 340 codes that follow fill it.
                    nLineTypeElem += 1
                    If nLineTypeElem = 1 Then
                        ReDim LineTypeElems(nLineTypeElem)
                    Else
                        ReDim Preserve LineTypeElems(nLineTypeElem)
                    End If
                    LineTypeElems(nLineTypeElem).DashDotSpaceLength = CSng(Val(dxfvalue))

                End If
            Case 50

                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).ShapeRotation = CSng(Val(dxfvalue))
                Else
                    If Status <> 14 Then
                        Angle = CSng(Val(dxfvalue))
                    End If
                End If
            Case 51

                ang2 = CSng(Val(dxfvalue))

            Case 62

                Col = CShort(Val(dxfvalue))
            Case 66
                ' Group 66 = 1 announces attached ATTRIB or VERTEX records; attribute mode starts
                ' and the vertex index is reset to -1.
                Attrib = (Val(dxfvalue) = 1)  'If attached text to entity
                If Attrib Then iv = -1
            Case 67
                PaperSpace = (Val(dxfvalue) = 1)
            Case 70
                ' The polyline and spline flag is taken only while iv is -1, so the header flag is
                ' kept and the flags of later vertices are ignored.
                If (Status = 3 Or Status = 18) And iv = -1 Then
                    flag = CShort(Val(dxfvalue))
                ElseIf Status = 16 Then
                    flag = CShort(Val(dxfvalue))
                ElseIf Status = 4 Or Status = 15 Then
                    If (CLng(Val(dxfvalue)) And 1) = 1 Then
                        TextInvisible = True
                    End If
                    If (CLng(Val(dxfvalue)) And 2) = 2 Then 'for attribute
                        TextInvisible = True
                    End If
                    If oProp(avIndex).DXFAttdefAsTextOn = False And Status = 15 Then 'for attdef
                        TextInvisible = True
                    End If
                ElseIf Status = 9 Then 'layer
                    ' LAYER flags: bit 1 frozen, bit 4 locked; a layer that is not frozen counts
                    ' as on.
                    pLayerFrozen = 0 : pLayerON = 0 : pLayerLocked = 0
                    If (CLng(Val(dxfvalue)) And 1) = 1 Then 'Frozen
                        pLayerFrozen = 1
                    End If
                    If (CLng(Val(dxfvalue)) And 4) = 4 Then 'Locked
                        pLayerLocked = 1
                    End If
                    If pLayerFrozen = 0 Then 'Frozen
                        pLayerON = 1
                    End If
                ElseIf Status = 8 Then 'Block
                    Blocks(nBlocks).flag = CByte(Val(dxfvalue))
                End If
            Case 71
                ' Group 71 is the spline degree, or the text justification (the MTEXT attachment
                ' point) for other kinds.
                If Status = 18 Then
                    Degree = CShort(Val(dxfvalue))
                Else
                    TextJustify = CInt(Val(dxfvalue))
                End If
            Case 72
                If Status = 18 Then KnotPointsCount = CShort(Val(dxfvalue))
            Case 73
                If Status = 13 Then
                    nLineTypeElems = CInt(Val(dxfvalue))
                ElseIf Status = 18 Then 'Spline
                    ControlPointsCount = CShort(Val(dxfvalue))
                End If
            Case 74
                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).ShapeFlag = CByte(Val(dxfvalue))
                ElseIf Status = 18 Then 'Spline
                    FitPointsCount = CShort(Val(dxfvalue))
                End If

            Case 75
                If Status = 13 Then
                    LineTypeElems(nLineTypeElem).ShapeCode = CInt(Val(dxfvalue))
                End If

            Case 210
                ' Extrusion components are truncated by CInt and kept only for SOLID, polylines,
                ' CIRCLE, ARC, INSERT and ELLIPSE.
                If Status = 2 Or Status = 3 Or Status = 5 Or Status = 6 Or Status = 7 Or Status = 17 Then
                    Extrusion.X = CInt(Val(dxfvalue))
                End If
            Case 220
                If Status = 2 Or Status = 3 Or Status = 5 Or Status = 6 Or Status = 7 Or Status = 17 Then
                    Extrusion.Y = CInt(Val(dxfvalue))
                End If
            Case 230
                If Status = 2 Or Status = 3 Or Status = 5 Or Status = 6 Or Status = 7 Or Status = 17 Then
                    Extrusion.z = CInt(Val(dxfvalue))
                End If
        End Select

        Exit Sub

SetLim_Ret:
        ' Status 0 and iv -1 end the header record, so the extents point is not stored as an
        ' entity at the next group 0.
        Status = 0
        iv = -1
        Exit Sub

m2855:
        ' With fLim set here, BeginReadDXF does not run CalcBorders.
        fLim = True
        Minx = Vert(0).X
        Miny = Vert(0).Y
        Maxx = Vert(1).X
        Maxy = Vert(1).Y

        If iRet = 1 Then GoTo SetLim_Ret
        MsgBox("SetLim_Ret error at DxfGroupValue")

    End Sub

    ''' <summary>
    ''' Returns a path the reader can use. That is the file itself, unless it has LF but no CR line
    ''' ends, in which case Convert writes a CRLF copy to a temporary file in the work folder.
    ''' Returns Nothing when the file is missing or the conversion fails. The whole file is read
    ''' into a string once for the test.
    ''' </summary>
    Private Function CorrectDXFFile(ByRef sFile As String) As String

        Dim sFileStr As String
        Dim Inp As Short

        If IsFile(sFile) Then

            sFileStr = Space(CInt(FileLen(sFile)))
            Inp = CShort(FreeFile())
            FileOpen(Inp, sFile, OpenMode.Binary)
            FileGet(Inp, sFileStr)
            FileClose(Inp)

            If InStr(sFileStr, Chr(13)) = 0 And InStr(sFileStr, Chr(10)) <> 0 Then

                Dim sTmp As String

                sTmp = GetTempFile("~gv", oDim(avIndex).sWorkDir)
                Call DeleteFile(sTmp)
                If Convert(sFile, sTmp) Then
                    CorrectDXFFile = sTmp
                Else
                    CorrectDXFFile = Nothing
                End If

            Else

                CorrectDXFFile = sFile

            End If


        End If


    End Function


    ''' <summary>
    ''' Writes sFile1 to sFile2 with CRLF line ends. A file that already holds CRLF is copied
    ''' unchanged, otherwise each LF becomes CRLF. Returns False when the file contains no LF at
    ''' all.
    ''' </summary>
    Private Function Convert(ByRef sFile1 As String, ByRef sFile2 As String) As Boolean

        Dim Inp As Short

        Inp = CShort(FreeFile())
        FileOpen(Inp, sFile1, OpenMode.Binary)

        Dim sFileStr As String

        sFileStr = Space(CInt(LOF(Inp)))
        FileGet(Inp, sFileStr)
        FileClose(Inp)

        If InStr(sFileStr, vbCrLf) <> 0 Then

            FileCopy(sFile1, sFile2)
            Convert = True

        ElseIf InStr(sFileStr, vbLf) <> 0 Then


            Call Replacement(sFileStr, vbLf, vbCrLf)

            Call DeleteFile(sFile2)
            Dim Inp1 As Short
            Inp1 = CShort(FreeFile())
            FileOpen(Inp1, sFile2, OpenMode.Binary)

            FilePut(Inp1, sFileStr)
            FileClose(Inp1)

            Convert = True

        End If

    End Function

    ''' <summary>
    ''' Public entry point: selects the drawing by myIndex, stores the options and the drawing's
    ''' current pen, layer and font, and runs BeginReadDXF on the converted copy with AutoRedraw
    ''' off, restoring it afterwards. Returns False without importing when the file doesn't exist.
    ''' </summary>
    Public Function ImportDXFFile(ByRef sDxfFile As String, ByRef pInsX As Single, ByRef pInsY As Single, ByRef pInsZ As Single, ByRef sLayerNames As String, ByRef sDxfProperties() As String, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean, ByRef myIndex As Integer) As Boolean
        Dim bUpdate As Boolean
        Dim sTmp As String

        avIndex = myIndex


        sTmp = CorrectDXFFile(sDxfFile)

        If IsFile(sDxfFile) Then

            m_sDxfFile = sDxfFile

            m_Stack = 0  'Reset number of wBlock calls
            sReadStr = Nothing

            ' The sLayerNames parameter is the bracketed filter string and hides the field of the
            ' same name inside this method.
            m_sLayerNames = UCase(sLayerNames)
            m_fNoText = fNoText
            m_fNoBlock = fNoBlock
            m_fNoDimension = fNoDimension

            sProp = CType(VB6.CopyArray(sDxfProperties), String())

            m_iClr = oProp(myIndex).ColorPenIndex
            m_iWidth = oProp(myIndex).WidthPen
            m_iStyle = oProp(myIndex).LineStyle
            m_iLayer = oProp(myIndex).LayerPen
            m_iPointStyle = oProp(myIndex).PointStyle
            m_iFontNumber = oProp(myIndex).FontNumber

            bUpdate = oProp(avIndex).AutoRedraw
            oProp(avIndex).AutoRedraw = False

            ImportDXFFile = BeginReadDXF(sTmp, pInsX, pInsY, pInsZ)

            ' The temporary CRLF copy is deleted once reading is done.
            If sTmp <> sDxfFile Then Call DeleteFile(sTmp)

            oProp(avIndex).AutoRedraw = bUpdate

        End If

    End Function

    ''' <summary>
    ''' Registers each DXF linetype that is not BYLAYER or CONTINUOUS, has elements and is unknown
    ''' to oProp. The definition string is "NAME,len1,len2,...", e.g. "DASHED,0.5,-0.25". Shape
    ''' elements add "[name| bytes|x=..|y=..|s=..|r=..]" from the shape file found through the style
    ''' handle, and text elements add "['text'|STANDARD|...]". Any error ends the whole pass.
    ''' </summary>
    Private Sub AddCyrazoLineTypes(ByRef sDxfFile As String)

        Dim i As Integer
        Dim j As Integer
        Dim Idb As Integer
        Dim sFullFile As String
        Dim sLineTypeElems As String
        Dim sTmp As String
        Dim lineDefs() As String
        Dim lTypeCount As Short
        Dim lineDefsB() As Byte
        Dim lineDefsJ As Integer
        Dim sNameX As String
        Dim iLine As Integer
        Dim LTx As String
        Dim sp As String

        On Error GoTo cERR

        For i = 1 To nLineTypes
            sp = UCase(LineTypes(i).Name)
            If sp <> "BYLAYER" Then
                If sp <> "CONTINUOUS" Then
                    sTmp = sTrimFPath(sDxfFile)
                    iLine = CType(oProp(avIndex).LineStyleIndexByName(sp), Integer)
                    If iLine = 0 Then
                        sLineTypeElems = Nothing
                        If LineTypes(i).ElemsCount Then
                            lTypeCount = CShort(oProp(avIndex).GetLineStyles(lineDefs))
                            For j = 1 To LineTypes(i).ElemsCount
                                ' Numbers are written with "." in place of a decimal comma so they
                                ' can't be taken for the list separator.
                                sLineTypeElems = sLineTypeElems & Replace(LineTypes(i).Elems(j).DashDotSpaceLength, ",", ".") & ","
                                ' Element type exactly 4 with a shape code embeds a shape; the
                                ' shape file is taken from the STYLE whose handle matches the
                                ' element's group 340, in the drawing's folder.
                                If LineTypes(i).Elems(j).ShapeFlag = 4 Then
                                    If LineTypes(i).Elems(j).ShapeCode <> 0 Then
                                        For Idb = 1 To nStyles
                                            If Styles(Idb).Handle = LineTypes(i).Elems(j).StylePointer Then

                                                sFullFile = sTmp & Styles(Idb).ShapeFileName
                                                If IsFile(sFullFile) Then

                                                    lineDefsJ = LineTypes(i).Elems(j).ShapeCode
                                                    sLineTypeElems = sLineTypeElems & "["
                                                    sNameX = ReadSHXFile(sFullFile, lineDefsJ, vbNullString, lineDefsB)
                                                    If sNameX <> Nothing Then
                                                        sNameX = sNameX & "|"
                                                        For lineDefsJ = 1 To UBound(lineDefsB) - 1
                                                            sNameX = sNameX & " " & lineDefsB(lineDefsJ)
                                                        Next lineDefsJ
                                                        sNameX = sNameX & "|"
                                                        sLineTypeElems = sLineTypeElems & sNameX
                                                        If LineTypes(i).Elems(j).OffsetX <> 0 Then sLineTypeElems = sLineTypeElems & "x=" & Replace(LineTypes(i).Elems(j).OffsetX, ",", ".") & "|"
                                                        If LineTypes(i).Elems(j).OffsetY <> 0 Then sLineTypeElems = sLineTypeElems & "y=" & Replace(LineTypes(i).Elems(j).OffsetY, ",", ".") & "|"
                                                        If LineTypes(i).Elems(j).ShapeScale <> 1 Then sLineTypeElems = sLineTypeElems & "s=" & Replace(LineTypes(i).Elems(j).ShapeScale, ",", ".") & "|"
                                                        If LineTypes(i).Elems(j).ShapeRotation <> 0 Then sLineTypeElems = sLineTypeElems & "r=" & Replace(LineTypes(i).Elems(j).ShapeRotation, ",", ".") & "|"
                                                        If Right(sLineTypeElems, 1) = "|" Then sLineTypeElems = Left(sLineTypeElems, Len(sLineTypeElems) - 1)
                                                    End If
                                                    sLineTypeElems = sLineTypeElems & "],"
                                                End If
                                            End If
                                        Next
                                    End If
                                ElseIf LineTypes(i).Elems(j).ShapeFlag = 2 Then
                                    ' Element type exactly 2 embeds the element's text.
                                    sLineTypeElems = sLineTypeElems & "['" & LineTypes(i).Elems(j).Text & "'|STANDARD|"
                                    If LineTypes(i).Elems(j).OffsetX <> 0 Then sLineTypeElems = sLineTypeElems & "x=" & Replace(LineTypes(i).Elems(j).OffsetX, ",", ".") & "|"
                                    If LineTypes(i).Elems(j).OffsetY <> 0 Then sLineTypeElems = sLineTypeElems & "y=" & Replace(LineTypes(i).Elems(j).OffsetY, ",", ".") & "|"
                                    If LineTypes(i).Elems(j).ShapeScale <> 1 Then sLineTypeElems = sLineTypeElems & "s=" & Replace(LineTypes(i).Elems(j).ShapeScale, ",", ".") & "|"
                                    If LineTypes(i).Elems(j).ShapeRotation <> 0 Then sLineTypeElems = sLineTypeElems & "r=" & Replace(LineTypes(i).Elems(j).ShapeRotation, ",", ".") & "|"
                                    If Right(sLineTypeElems, 1) = "|" Then sLineTypeElems = Left(sLineTypeElems, Len(sLineTypeElems) - 1)
                                    sLineTypeElems = sLineTypeElems & "],"
                                End If
                            Next
                            ' The trailing comma is dropped, and the definition is appended to the
                            ' drawing's style list.
                            If Right(sLineTypeElems, 1) = "," Then sLineTypeElems = Left(sLineTypeElems, Len(sLineTypeElems) - 1)
                            LTx = sp & "," & sLineTypeElems
                            lTypeCount = lTypeCount + 1
                            ReDim Preserve lineDefs(lTypeCount)
                            lineDefs(lTypeCount) = LTx
                            Call oProp(avIndex).SetLineStyles(lineDefs)
                        End If
                    End If
                End If
            End If
        Next i
cERROREXIT:
        Exit Sub
cERR:
        Resume cERROREXIT
    End Sub

    ''' <summary>
    ''' Maps a DXF linetype name to a Cyrazo style index: -1 for BYLAYER, otherwise oProp's index
    ''' for the trimmed upper-cased name.
    ''' </summary>
    Private Function CyrazoLineType(ByRef LineTypeName As String) As Short

        Dim sName As String

        sName = UCase(Trim(LineTypeName))
        If sName = "BYLAYER" Then
            CyrazoLineType = -1
            Exit Function
        Else
            CyrazoLineType = oProp(avIndex).LineStyleIndexByName(sName)
        End If
    End Function

    ''' <summary>
    ''' Returns the 0-based index of the layer in the drawing's list, comparing trimmed upper-cased
    ''' names and skipping empty slots. A name not found, other than empty or "0", takes the first
    ''' empty slot from index 1 on with status 0, and the list is pushed back to oProp. The result
    ''' is 0 when no slot is found.
    ''' </summary>
    Private Function GetCyrazoLayerNumber(ByRef sName As String) As Short
        Dim i As Short

        For i = 1 To lCyrazoLayers
            If Len(sLayerNames(i - 1)) = 0 Then GoTo zzzNext
            If Trim(UCase(sName)) = sLayerNames(i - 1) Then
                GetCyrazoLayerNumber = CShort(i - 1)
                GoTo zzzExit
            End If
zzzNext:
        Next i

        If sName <> Nothing Then
            If sName <> "0" Then
                For i = 2 To lCyrazoLayers
                    If Len(sLayerNames(i - 1)) = 0 Then
                        sLayerNames(i - 1) = Trim(UCase(sName))
                        iStatus(i - 1) = 0
                        Call oProp(avIndex).SetLayers(sLayerNames, iStatus)
                        GetCyrazoLayerNumber = CShort(i - 1)
                        Exit For
                    End If
                Next i
            End If
        End If
zzzExit:

    End Function

    ''' <summary>
    ''' True when a layer filter is set and "[NAME]" does not appear in it. With the filter
    ''' "[WALLS][DOORS]", layer "walls" passes and "TEXT" is rejected; an empty layer name always
    ''' passes.
    ''' </summary>
    Private Function fBadLayer(ByRef sLay As String) As Boolean
        If Len(m_sLayerNames) = 0 Then Exit Function

        If Len(sLay) = 0 Then Exit Function

        If InStr(m_sLayerNames, "[" & UCase(sLay) & "]") = 0 Then fBadLayer = True
    End Function

End Class

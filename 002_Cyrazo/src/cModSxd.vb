' Part of the cModSxd drawing editor's state: a long list of private fields for modes, selection,
' zoom, grid, layer and page data, plus freehand line capture and a status snapshot. The freehand
' path is driven by the public counter FreehandLineOn. A caller sets it to 1, then calls
' SetFreehandLine once per drawn segment to build up point arrays. CloseFreeHandPolyline then
' turns the gathered points into one polyline when line mode is on, and resets the arrays and
' counter. GetCyrazoStatus and GetEndpointOn copy the current mode flags out for callers without
' changing them.
Imports System.Math
Imports System.String
Partial Friend Class cModSxd
    Private m_Index As Integer
    Private sxdarr() As Short
    ''' <summary>
    ''' Dim at class level gives private access, so these three fields are private like the rest of
    ''' the fields.
    ''' </summary>
    Dim aasxdar As Single
    Dim objpoi As Single
    Dim MaxBytes As Single

    Private sxdheader As String
    ''' <summary>
    ''' Several names share one As clause here, so each of the six listed names is a Short; the same
    ''' pattern holds for the grouped declarations below.
    ''' </summary>
    Private maxzoom, nonew, telch, arxcc, StartPos, BLKlen As Short
    Private BFKill As String
    Private MaxLayer, LayerNo As Short
    Private LayerOff() As Short
    Private LayerLock() As Short
    Private LayerNonPrintable() As Short
    Private dragoff, aaChange, dragon, ZoomUndoOn As Short
    Private LtypeScl As Single
    Private ExplodeStr, chrS, chr0, chr1 As String
    Private oldlastrec, LastRec As String
    Private inpcomy, cmndlx0 As Short
    Private inpcomx As Short
    Private cmndlinew As Short
    Private OldComH As String

    Private fHasPic As Boolean
    Private sBlockPic As String
    Private ty2 As Integer
    Private msgline, SelectStr As String
    Private SelectStay, upycmnd, NeedSelStr, IconExpain As Short
    Private xmaxv, scrwx, xminv, yminv, scrwy, ymaxv As Int32
    Private synt, horind As Single
    Private LastObjs As String
    Private GrPtype, GrPax, GrClr, GrStyle, where, GrTxtSt As Short
    Private zmEnerg As Short
    Private GrtxtScl, Arrdst, Hdist, CpWall, Htheta As Single
    Private Hin, Hbrd As Short
    Private HMask As String
    Private DrawPax, DrawStyle As Short
    Private Bselx2m, Bselx1m, Bsely1m, Bsely2m, Minz, Maxx, Minx, Miny, Maxy, Maxz As Single
    Private MultiOn, RedrawLast As Short
    Private dminz, dminy, dminx, dmaxx, dmaxy, dmaxz As Single
    Private minscrx, minscry As Int32
    Private ZoomDx, ZoomDy As Single

    Private SelectAll, ZoomBox, clipon, transtart, ZoomBon As Short
    Private AllSp As String
    Private oldxm, stauroson, oldstauros, oldym, BakRnd, yesxms, Stclr, maxkvd, noshow, refreshz As Short
    Private tzx2, tzx1, tzy1, tzy2 As Single
    Private ntx2, ntx1, nty1, nty2 As Int32
    Private nowin, energty As Short

    Private ArcCenter As Short
    Private tx2, tx1, ty1 As Int32
    Private selecton, Mmove, eventmouse As Short
    Private zoomon, transdone As Short

    Private sxdk() As String
    Private mselect As Short
    Private selectoff, oldselecton As Short
    Private selectw As Short
    ''' <summary>
    ''' Read together with endpointon in GetCyrazoStatus: when both equal 1, the reported snap mode
    ''' becomes 8 instead of the plain endpointon value.
    ''' </summary>
    Private OnlyPointOn As Short
    Private entolmsg As String

    Private selxc, selx2m, selx1m, sely1m, sely2m, selyc As Single

    Private noselected, OnlyCircleOn As Short
    Private Secndx, FirstY, FirstX, FirstZ, Secndy As Single
    Private lineon, firstsec As Short
    Private endpointon, lineoff As Short
    Private TojoOn, eraseon, intersecon, intersecoff As Short
    Private inwinsel, TransformOn, redoon As Short
    Private rotateon, klikevent As Short
    Private RotX, theta, RotY As Single
    Private zoomxy(,) As Single
    Private LVSel As String
    Private seladd, klikx, mirroron, kliky, ChPstyle As Short
    Private mirX2, mirX1, mirY1, mirY2 As Single
    Private dim3, scaleon, moveon, pulldnon As Short
    Private ScaleY, ScaleX As Single
    Private Sxdmoustyp As Single
    Private pointOn As Short
    Private drawchange As Short
    Private zoompoint, Click, pointW As Short

    Private selectcnt As Single
    Private SlPointW As Single

    Private cmndline As String
    Private SelClr, ScrW As Short
    Private SelPoi As Short

    Private wdmaxz, wdmaxy, wdmaxx, wdminx, wdminy, wdminz, zy2, zy1, zx1, zx2 As Single

    Private OffsetD As Single
    Private CopyDone As Short
    Private RefrTxtArc, OffsetOn, DimOn, scaleequ As Short
    Private onlyselect, RangeSel As Short
    Private x1dist, y1dist As Single
    Private nowfile, savefile As String
    Private extcnt, extendoff, extendon, refrxyz, flcnt As Short
    Private extstr, oldxyz As String
    Private jcx2, jcx1, jcy1, jcy2 As Single
    Private CancelOn, BreakOn, BreakOff As Short
    Private redostr, RedoStr1 As String
    Private BlockOn, ArcOn As Short
    Private ContRedo, RedoPush, ContUndo As Short
    Private OrthoOn As Short

    Private ExplodeOn, NoTextOn As Short
    Private textOn, FastTextOn As Short  'Simple Text
    Private polyLnOn, PeditOn As Short
    Private numberVrt As Single
    Private selx2L, selx1L, sely1L, sely2L As Single
    Private StretchOn As Short
    Private UndofsStr As String
    Private MeasureOn, DivideOn, DivideCount As Short
    Private points3On As Short
    Private MeasureD, ArcPoints As Single
    Private ExpodeFlag, StayOld As Short
    Private MacroClick As Short
    Private InfoOn As Short
    Private EllpseArea As Single
    Private SelectV As Short
    Private MakeVertOn, PTaxiNomisi, VertRec As Short
    Private VertexSel As String
    Private GrSthZ1, GrSthZ2 As Single
    Private PlaneOn, DxfOutOn As Short
    Private BlockFN, filelabel As String
    Private NewGridMdx, GridMdx, GridDX, GridDY, GridMdy, NewGridMdy As Single
    Private GridClr, GridOn, SnapOn As Short
    Private ChangeFont, DivGrStyle, OnlyBlock, ChTFont As Short
    Private CentRadOn, ChangeOn, ChangeText As Short
    Private ChangeW As Single
    Private SelText As String
    Private flx22, flx21, flx12, flx11, fly11, fly12, fly21, fly22 As Single
    Private WallOn, hasMchip, SetBlock, RedrawFlag As Short
    Private ShowBl As String
    Private WallWidth, TmpX2, TmpX1, TmpY1, TmpY2 As Single
    Private RestBlock, ParentBL As String
    Private oldeventm, checkclick, GrPnt As Short
    Private icx2, icx1, Xhorind, icy1, icy2 As Single


    Private sxdhndl() As Short
    Private sxdfile() As String
    Private maxHandle As Single
    Private wasopen As Short
    Private LShow, NowNewText, asisobj, ObjInFile As Short
    Private fAddDirect As Boolean
    Private svbytes, svoffset, RefreshText As Short
    Private dwb() As Short
    Private SelectAllPoi As Single
    Private drawtrans, megaln, SxdCancel As Short
    Private mat2d(,) As Single
    Private Rnm As Short
    Private Rest, Stathm As String
    Private mat3d() As Single, Tmat2d(,) As Single
    Private dmaxz1, dmaxy1, dmaxx1, dminx1, dminy1, dminz1 As Single
    Private NewBlRange As Short
    Private BLKT2(,) As Single
    Private ShowFather, BLKdim3, BLKtrans, btrns As Short
    Private Ysclorllp, Xsclorll, Ysclorll, Xsclorllp As Single
    Private zMaxSel, yMaxSel, xMaxSel, xMinSel, yMinSel, zMinSel As Single
    Private fHasExtraData As Boolean
    Private fHasKey As Boolean
    Private fDozOrder As Boolean

    Private oObjStr As cAddString

    ' Print Zoom 21.12.05
    Private xMaxPrintZoom As Single
    Private xMinPrintZoom As Single
    Private yMinPrintZoom As Single
    Private yMaxPrintZoom As Single

    Private fPrintZoom As Boolean

    Private fIsSaving As Boolean

    Private xMinPage() As Single
    Private yMinPage() As Single
    Private xMaxPage() As Single
    Private yMaxPage() As Single
    Private PageObjectsCount() As Int32
    Private PageHasBorder() As Boolean
    Private ProgressType As CyrazoProgress

    Private vAttr() As CyrazoAttributes_t
    Private InHandles() As Int32
    Private OutHandles() As Int32
    Private CountHandles() As Int32
    Private vPropArr() As Object
    Private iPropType() As CyrazoItemType
    Private vPropData() As Object
    Private TransFormArr(,) As Single
    Private ClipHandles() As Int32
    Private ClipzOrder() As Int32
    Private lExistHandles() As Int32
    Private lExistXpolylineIDs() As String
    Private m_x1 As Single
    Private m_y1 As Single

    Private m_Cord As Boolean

    Private TrimEllipseHandle As Int32

    ''' <summary>
    ''' Acts as both switch and cursor. Zero means freehand capture is off, 1 means a stroke is
    ''' starting, and any larger value is the index at which the next point will be stored.
    ''' </summary>
    Public FreehandLineOn As Int32
    ''' <summary>
    ''' The three arrays run in parallel and hold points from index 1 upward. Index 0 stays at its
    ''' default of zero because the first ReDim sizes them to 0..1.
    ''' </summary>
    Private FreehandX1() As Single
    Private FreehandY1() As Single
    Private FreehandZ1() As Single
    ''' <summary>
    ''' Adds one segment of a freehand stroke. On the first call it also stores the start point
    ''' x1,y1,z1; after that, only the end point x2,y2,z2 of each call is appended. Example: with
    ''' the counter at 1, a call with (0,0,0)-(5,5,0) stores (0,0,0) at index 1 and (5,5,0) at index
    ''' 2, leaving the counter at 3 and returning True.
    ''' </summary>
    Public Function SetFreehandLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single) As Boolean
        ' An Int32 used as a condition is true for any nonzero value, so a counter of 0 makes the
        ' call do nothing and return False.
        If FreehandLineOn Then
            If FreehandLineOn = 1 Then
                ' ReDim without Preserve discards points left over from an earlier stroke before
                ' the start point is stored.
                ReDim FreehandX1(FreehandLineOn)
                ReDim FreehandY1(FreehandLineOn)
                ReDim FreehandZ1(FreehandLineOn)
                FreehandX1(FreehandLineOn) = x1
                FreehandY1(FreehandLineOn) = y1
                FreehandZ1(FreehandLineOn) = z1
                FreehandLineOn = FreehandLineOn + 1
            End If
            ' OrElse skips reading the arrays when the first test holds. The end point is added
            ' only when LibMath.fSamePoint does not match it against the last stored X and Y; Z is
            ' not compared. Example: with (5,5) stored at index 2, a call ending at (5,5) adds
            ' nothing and returns False.
            If (FreehandLineOn <= 1) OrElse (Not LibMath.fSamePoint(x2, y2, FreehandX1(FreehandLineOn - 1), FreehandY1(FreehandLineOn - 1))) Then
                ReDim Preserve FreehandX1(FreehandLineOn)
                ReDim Preserve FreehandY1(FreehandLineOn)
                ReDim Preserve FreehandZ1(FreehandLineOn)
                FreehandX1(FreehandLineOn) = x2
                FreehandY1(FreehandLineOn) = y2
                FreehandZ1(FreehandLineOn) = z2
                FreehandLineOn = FreehandLineOn + 1
                ' True marks a stored point. Every other path falls through to the end, where the
                ' function returns the default Boolean False.
                Return True
            End If
        End If
    End Function
    Public Function GetEndpointOn() As Short
        Dim iResult As Short

        iResult = endpointon
        Return iResult
    End Function
    ''' <summary>
    ''' Fills the caller's structure field by field from the current mode flags and does not change
    ''' any state.
    ''' </summary>
    Public Function GetCyrazoStatus(ByRef CyrazoStatus As CyrazoStatus_t) As Boolean

        CyrazoStatus.zoomon = zoomon
        CyrazoStatus.selecton = selecton
        CyrazoStatus.rotateon = rotateon
        CyrazoStatus.mirroron = mirroron
        CyrazoStatus.scaleon = scaleon
        CyrazoStatus.StretchOn = StretchOn
        CyrazoStatus.moveon = moveon
        CyrazoStatus.lineon = lineon

        ' And evaluates both comparisons; the combined case is reported as 8 so callers can tell
        ' it apart from endpointon alone.
        If (OnlyPointOn = 1) And (endpointon = 1) Then
            CyrazoStatus.OsnapOn = 8
        Else
            CyrazoStatus.OsnapOn = endpointon
        End If

        CyrazoStatus.intersecon = intersecon
        CyrazoStatus.SelectVertices = SelectV
        CyrazoStatus.SnapOn = SnapOn
        CyrazoStatus.OrthoOn = OrthoOn
        CyrazoStatus.GridOn = GridOn

        CyrazoStatus.SelectAdd = seladd
        CyrazoStatus.pointOn = pointOn


        ' Returns True on every call; there is no failure path.
        Return True

    End Function
    ''' <summary>
    ''' Ends a freehand stroke. Any positive counter triggers the reset below, whether or not a
    ''' polyline is actually created.
    ''' </summary>
    Public Sub CloseFreeHandPolyline()
        Dim sIDs() As String
        If (FreehandLineOn > 0) Then
            ' Points are committed only while line mode equals 1; with any other value they are
            ' dropped by the reset that follows.
            If lineon = 1 Then
                ' The polyline is made only when LibGen.UboundSngX returns a nonzero result for
                ' the X array.
                If LibGen.UboundSngX(FreehandX1) Then
                    ' The new polyline uses the current color, pen, style and layer fields, so
                    ' changing those before closing changes how the stroke is drawn.
                    Direct_SxdXPolyLine(FreehandX1, FreehandY1, FreehandZ1, GrClr, GrPax, GrStyle, LayerNo, sIDs)
                End If
            End If
            ' Clearing the arrays and setting the counter to 0 turns SetFreehandLine into a no-op
            ' until a caller sets FreehandLineOn back to 1.
            FreehandX1 = Nothing
            FreehandY1 = Nothing
            FreehandZ1 = Nothing
            FreehandLineOn = 0
        End If
        Return
    End Sub

End Class

' Manages vertex selections for drawing and measuring commands, stored as strings of fixed-length
' records where each record packs an X and a Y single into four characters apiece, eight
' characters in all. Previews draw the selection through the per-instance drawing objects
' (oModSxd, oModSxd1, oModSxd2), which are picked by avIndex. They pause repainting or bitmap
' drawing while they draw and restore the saved flags afterwards. Area, length and dimension
' requests go to VertexEnergeia with an operation code. PutOneDim uses the shared PutToBuff and
' dBufferStr fields to collect dimension output in a buffer instead of writing a file. A temporary
' lock file and its directory are tracked through FlTempDir and sxd1hnd.
Option Strict Off
Option Explicit On

Imports CYRAZO.LibGen
Imports CYRAZO.LibMath
Imports CYRAZO.LibFileIO
Imports System.Math
Imports CYRAZO.LibEdt
Imports CYRAZO.LibSel
Imports CYRAZO.LibApi
Imports Microsoft.VisualBasic

Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Partial Friend Class cModCyrazo
    ''' <summary>
    ''' Backing value for avIndex; zero counts as unset, so the getter falls back to o_index.
    ''' </summary>
    Private m_Index As Integer
    Public Property avIndex() As Integer
        Get
            If m_Index = Nothing Then
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property
    Private Mviewcl As Short
    Private Countr As Short
    Private ScrMode As Short
    Private DxfStyle As Short
    Private dxffl As Short
    Private DxfClr As Short
    ''' <summary>
    ''' Set to 1 only by PutOneDim when it has no selection, and reset to 0 on every dimension path,
    ''' so it stays 0 outside that call.
    ''' </summary>
    Private PutToBuff As Short
    Private Layer As String
    ''' <summary>
    ''' PutOneDim hands this to the caller and then empties it, so each call starts with an empty
    ''' buffer.
    ''' </summary>
    Private dBufferStr As String
    Private Objpoint As String
    ''' <summary>
    ''' Set by OpenTempLockFile; KillTempFileDirectory removes this directory only when its name
    ''' carries the expected markers.
    ''' </summary>
    Private FlTempDir As String
    Private noSee As Short
    ''' <summary>
    ''' File handle for lock.tmp; zero means no file is open, which CloseTempLockFile checks before
    ''' closing.
    ''' </summary>
    Private sxd1hnd As Short
    Private pzY2 As Single
    Private pzY1 As Single
    Private pzX1 As Single
    Private pzX2 As Single
    Private pSynt As Single
    Private pScrWx As Short
    Private pScrWy As Short
    Private pMaxx As Single
    Private pMinx As Single
    Private pwdmaxx As Single
    Private pwdmaxy As Single
    Private pMiny As Single
    Private pMaxy As Single
    Private pzoomdx As Single
    Private pzoomdy As Single
    Private pyminv As Short
    Private pxminv As Short
    Private pxmaxv As Short
    Private dhandle As Short
    Private pminscrx As Short
    Private pymaxv As Short
    Private pminscry As Short
    Private close3d As Short
    Private dMaxPy As Single
    Private dMinPz As Single
    Private dMinPx As Single
    Private dMinPy As Single
    Private dMaxPx As Single
    Private dMaxPz As Single
    Private clPlot As Short
    Private clMaxPx As Single
    Private clMinPx As Single
    Private clMinPy As Single
    Private clMaxPy As Single
    Private MaxPx As Single
    Private MinPx As Single
    Private MinPy As Single
    Private MaxPy As Single
    Private phandle As Short
    Private Sav As Short
    Private CurPolyLinePax As Short
    Private CurPolyLineAtr As Short
    Private CurPolyLineStyle As Short
    Private m_DxfFile As String
    Private m_DxfImageDef As String
    Private PolyDataXYZ(,) As Single
    Private CurPolyLine As Short
    Private my_BlockName As String
    Public CtrlEnterFocus As Boolean
    Public CtrlMouseX As Integer
    Public CtrlMouseY As Integer
    Public CtrlMouseButton As Short
    Public CtrlMouseShift As Short
    Public EventMouseDown As Boolean
    Public EventMouseUp As Boolean

    ''' <summary>
    ''' Mode 1 turns the crosshair on with draw mode 10, and mode 0 turns it off with draw mode 13;
    ''' any other value changes nothing.
    ''' </summary>
    Public Sub OverwriteDrawMode(ByRef aA As Short)
        If aA = 1 Then
            oDim(avIndex).CrossHairOn = True
            oCyrazo(avIndex).DrawMode = 10
        ElseIf aA = 0 Then
            oDim(avIndex).CrossHairOn = False
            oCyrazo(avIndex).DrawMode = 13
        End If
    End Sub

    ''' <summary>
    ''' Remembers the data directory so that KillTempFileDirectory can remove it later, and opens
    ''' lock.tmp there, storing the handle in sxd1hnd.
    ''' </summary>
    Public Sub OpenTempLockFile()
        FlTempDir = oDim(avIndex).sDataDir
        Openf(0.0#, 2.0#, oDim(avIndex).sDataDir & "lock.tmp", sxd1hnd, 0, 0.0#, False)
    End Sub

    ''' <summary>
    ''' Resets the handle to zero after closing so a second call does nothing; any error is skipped
    ''' by Resume Next.
    ''' </summary>
    Public Sub CloseTempLockFile()
        On Error GoTo ErrHandlerX
        If sxd1hnd <> Nothing Then
            FileClose(sxd1hnd)
            sxd1hnd = Nothing
        End If
        Exit Sub
ErrHandlerX:
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True when the directory no longer exists, including when it never existed; an empty
    ''' FlTempDir returns False.
    ''' </summary>
    Public Function KillTempFileDirectory() As Boolean
        On Error GoTo ErrHandlerX
        If Len(FlTempDir) = Nothing Then
            Exit Function
        Else
            ' Deletes only directories whose upper-cased name contains both ".TMP" and "@AV", so
            ' other data directories are left in place.
            If InStr(UCase(FlTempDir), ".TMP") <> 0 And InStr(UCase(FlTempDir), "@AV") <> 0 Then
                DeleteFiles(FlTempDir, "*.*")
                RmDir(FlTempDir)
            End If
            If (Not isDirectory(FlTempDir)) Then
                KillTempFileDirectory = True
            End If
        End If
        Exit Function
ErrHandlerX:
        Resume Next
    End Function

    ''' <summary>
    ''' Draws the rubber-band segment from the last fixed vertex to the cursor point newxe/newye,
    ''' after optional ortho and snap correction. The corrected coordinates are written back to the
    ''' caller through ByRef.
    ''' </summary>
    Public Sub ShowPathVerices(ByRef vSel As String, ByRef VertRec As Short, ByRef newxe As Single, ByRef newye As Single, ByRef atr As Short, ByRef OrthoOn As Short, ByRef SnapOn As Short, ByRef GridMdx As Single, ByRef GridMdy As Single, ByRef sProperties() As String)
        Dim x1dv As Single
        Dim y1dv As Single
        Dim x2dv As Single
        Dim y2dv As Single
        Dim VertexSel As String
        Dim recs As Short
        Dim IoK As Short
        Dim pxmaxv1 As Short
        Dim Pauserep As Boolean
        ' A record length of zero defaults to 8 bytes, one packed X/Y pair.
        If VertRec = Nothing Then
            VertRec = 8
        End If
        ' Nothing is drawn until at least one vertex has been fixed.
        If Len(vSel) < VertRec Then
            Exit Sub
        End If
        ' Repainting is paused while drawing and the caller's setting is restored at the end.
        Pauserep = oDim(avIndex).PauseRepainted
        oDim(avIndex).PauseRepainted = True
        If oDim(avIndex).SelectPointsFree = False Then
            If OrthoOn = 1 Then
                ' Ortho measures from the last stored vertex, whose index equals the record count.
                recs = Len(vSel) / VertRec
                If recs Then
                    GiveMeVPoint(vSel, VertRec, recs, x1dv, y1dv)
                    oModSxd1(avIndex).OrthoSecondPoint(OrthoOn, 0, x1dv, y1dv, newxe, newye)
                End If
            End If
            If SnapOn = 1 Then
                IoK = 0
                oModSxd2(avIndex).StrogSnap(SnapOn, GridMdx, GridMdy, newxe, newye, IoK)
            End If
        End If
        ' Appends the cursor point to a local copy only; the caller's selection string is not
        ' changed.
        VertexSel = vSel & Mks(newxe) & Mks(newye)
        recs = Len(VertexSel) / VertRec
        ' Index of the last fixed vertex. For example, one stored vertex gives 16 characters, recs
        ' = 2 and pxmaxv1 = 1, so GiveMeVline returns the segment from vertex 1 to the cursor
        ' point.
        pxmaxv1 = recs - 1
        'Έναν τύπο σχεδίασης που είναι με box και cross έχει κόλουρα
        If oDim(avIndex).SelectPointsBoxOn And recs = 2 Then
            GiveMeVline(VertexSel, VertRec, recs, pxmaxv1, x1dv, y1dv, x2dv, y2dv)
            ShowBoxWithCross(x1dv, y1dv, x2dv, y2dv, atr, True, avIndex)
        Else
            GiveMeVline(VertexSel, VertRec, recs, pxmaxv1, x1dv, y1dv, x2dv, y2dv)
            oModSxd(avIndex).SxdLine(x1dv, y1dv, x2dv, y2dv, atr)
        End If
        oDim(avIndex).PauseRepainted = Pauserep
    End Sub

    ''' <summary>
    ''' Redraws a whole selection in colour atr. Erasing is done by passing the background colour,
    ''' as UndoLastVertexSel does.
    ''' </summary>
    Public Sub ShowVertices(ByRef VertexSel As String, ByRef VertRec As Short, ByRef atr As Short, Optional ByRef fNotPauseRep As Boolean = False)
        Dim recs As Short
        Dim x1dv As Single
        Dim y1dv As Single
        Dim x2dv As Single
        Dim y2dv As Single
        Dim I As Short
        Dim pxmaxv1 As Short
        Dim VertRecs As Short
        Dim Pauserep2 As Boolean
        Dim PauseBitmapDraw As Boolean
        If Len(VertexSel) = Nothing Then
            Exit Sub
        End If

        ' Bitmap drawing is paused for the whole redraw and restored to its saved value at the
        ' end.
        PauseBitmapDraw = oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw
        oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = True

        recs = Len(VertexSel) / VertRec
        Pauserep2 = oDim(avIndex).PauseRepainted
        ' Repaint pausing follows the optional flag, so passing True lets repaints continue while
        ' the selection is drawn.
        oDim(avIndex).PauseRepainted = Not (fNotPauseRep)
        If oDim(avIndex).SelectPoints Then
            ' In point-selection mode a single vertex draws nothing.
            If recs > 1 Then
                'Έναν τύπο σχεδίασης που είναι με box και cross έχει κόλουρα
                If oDim(avIndex).SelectPointsBoxOn And recs = 2 Then
                    pxmaxv1 = recs - 1
                    GiveMeVline(VertexSel, VertRec, recs, pxmaxv1, x1dv, y1dv, x2dv, y2dv)
                    ShowBoxWithCross(x1dv, y1dv, x2dv, y2dv, atr, False, avIndex)
                Else
                    pxmaxv1 = recs - 1
                    ' Stops at recs - 1, so the closing segment from the last vertex back to the
                    ' first is not drawn and the path stays open.
                    For I = 1 To pxmaxv1
                        GiveMeVline(VertexSel, VertRec, recs, I, x1dv, y1dv, x2dv, y2dv)
                        oModSxd(avIndex).SxdLine(x1dv, y1dv, x2dv, y2dv, atr)
                    Next I
                End If
            End If
        Else
            ' Runs up to recs, so GiveMeVline wraps the last segment back to vertex 1 and the
            ' outline is drawn closed.
            pxmaxv1 = recs
            For I = 1 To pxmaxv1
                GiveMeVline(VertexSel, VertRec, recs, I, x1dv, y1dv, x2dv, y2dv)
                ' A zero-length line marks the vertex itself; with a single record both calls draw
                ' only this mark.
                oModSxd(avIndex).SxdLine(x1dv, y1dv, x1dv, y1dv, atr)
                oModSxd(avIndex).SxdLine(x1dv, y1dv, x2dv, y2dv, atr)
            Next I
        End If
        oDim(avIndex).PauseRepainted = Pauserep2
        oBmpScreen(avIndex).oZoomBitmap.PauseBitmapDraw = PauseBitmapDraw
    End Sub

    ''' <summary>
    ''' Erases the current selection with the background colour, drops its last record and redraws
    ''' the rest in the selection colour. For example, 24 characters with VertRec 8 give vx = 3, and
    ''' the first 16 characters are kept.
    ''' </summary>
    Public Sub UndoLastVertexSel(ByRef VertexSel As String, ByRef VertRec As Short, ByRef BakRnd As Short, ByRef SelClr As Short)
        ShowVertices(VertexSel, VertRec, BakRnd, False)
        Dim vx As Short
        vx = Len(VertexSel) / VertRec
        ' With one record or none left the selection becomes empty.
        If vx <= 1 Then
            VertexSel = Nothing
        Else
            VertexSel = Mid(VertexSel, 1, (vx - 1) * VertRec)
        End If
        ShowVertices(VertexSel, VertRec, SelClr, False)
    End Sub

    ''' <summary>
    ''' Clipping test of segment sx1,sy1-sx2,sy2 against the rectangle pmnx,pmny-pmxx,pmxy, with the
    ''' result in okey.
    ''' </summary>
    Public Sub CheckPsalidisi(ByRef pmnx As Single, ByRef pmny As Single, ByRef pmxx As Single, ByRef pmxy As Single, ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef okey As Short)
        Dim S1x As Single
        Dim S1y As Single
        Dim S2x As Single
        Dim S2y As Single
        Dim pmnx2 As Single
        Dim pmny2 As Single
        Dim pmxx2 As Single
        Dim pmxy2 As Single
        ' The callees take ByRef arguments, so working on local copies keeps the caller's
        ' rectangle and segment unchanged.
        Equal4Single(pmnx2, pmny2, pmxx2, pmxy2, pmnx, pmny, pmxx, pmxy)
        Equal4Single(S1x, S1y, S2x, S2y, sx1, sy1, sx2, sy2)
        SwapSingle(pmnx2, pmny2, pmxx2, pmxy2)
        psalidisilineW(pmnx2, pmny2, pmxx2, pmxy2, S1x, S1y, S2x, S2y, okey)
        If okey = 2 Then
            ' Αν κείται εκτός ή σε ακμή, κάνε και γι'αυτους εναν άλλο έλεγχο
            Equal4Single(S1x, S1y, S2x, S2y, sx1, sy1, sx2, sy2)
            ' The retry uses the other diagonal of the box spanned by the segment,
            ' (sx1,sy2)-(sx2,sy1); okey from this second call is the final result.
            psalidisilineW(pmnx2, pmny2, pmxx2, pmxy2, S1x, S2y, S2x, S1y, okey)
        End If
    End Sub

    ''' <summary>
    ''' Rounds the length through Strogil with 4, then shows it both in the status message area and
    ''' in a message box.
    ''' </summary>
    Public Sub ShowMhkos(ByRef MeasureD As Single)
        'Show Messages.
        Dim sMsg As String
        Dim dMeasure As Double
        dMeasure = MeasureD
        Strogil(dMeasure, 4)
        GetMessage(28, sMsg, avIndex)
        If oProp(avIndex).Language = 30 Then Call wingreek(sMsg)
        ' Str puts a leading space before a non-negative number, which separates it from the
        ' message text.
        sMsg = sMsg & Str(dMeasure)
        oModSxd(avIndex).sxdmsg(sMsg, 0)
        MsgBox(sMsg, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Reports the area of the selection through Embado; it stays 0 when the selection is empty or
    ''' no result comes back.
    ''' </summary>
    Public Sub EmbadoVertex(ByRef shit As Short, ByRef VertexSel As String, ByRef VertRec As Short, ByRef Embado As Single, ByRef sProperties() As String)
        Dim iCount As Short
        Dim aIOperation As Short
        Dim Emb As String
        Dim sMsg As String
        Embado = 0
        If Len(VertexSel) = Nothing Then
            Exit Sub
        End If
        ' Operation 512 asks VertexEnergeia for an area, returned in Emb as a packed single that
        ' cvs decodes.
        aIOperation = 512
        Emb = Nothing
        VertexEnergeia(aIOperation, Emb, VertexSel, VertRec, iCount, sProperties)
        ' An empty result gives a beep and leaves Embado at 0.
        If Len(Emb) = Nothing Then

            Beep()
            Exit Sub
        End If
        Embado = cvs(Emb)
        Emb = Nothing
        If shit = 1 Then
            'Show Messages.
            GetMessage(11, sMsg, avIndex)
            If oProp(avIndex).Language = 30 Then Call wingreek(sMsg)
            sMsg = sMsg & Str(Embado)
            oModSxd(avIndex).sxdmsg(sMsg, 0)
            MsgBox(sMsg, MsgBoxStyle.Information)
            sMsg = Nothing
        End If
    End Sub

    ''' <summary>
    ''' With shit = 1 it measures and shows the path length; any other value writes a dimension
    ''' through the ~DimVert.tmp work file.
    ''' </summary>
    Public Sub MhkosVertexSel(ByRef shit As Short, ByRef VertexSel As String, ByRef VertRec As Short, ByRef Arrdst As Single, ByRef MeasureD As Single, ByRef atr As Short, ByRef sProperties() As String)
        Dim iCount As Short
        Dim aIOperation As Short
        Dim Dim__1 As String
        Dim Arr1dst As Single
        Dim Arr2dst As Single
        Dim mhk As String
        MeasureD = 0
        If Len(VertexSel) = Nothing Then
            Exit Sub
        End If
        If shit = 1 Then
            aIOperation = 513
            Dim__1 = Nothing
            VertexEnergeia(aIOperation, Dim__1, VertexSel, VertRec, atr, sProperties)
            If Len(Dim__1) = Nothing Then
                Beep()
                Exit Sub
            End If
            MeasureD = cvs(Dim__1)
            Dim__1 = Nothing
            ShowMhkos(MeasureD)
            ' MeasureD is reset after display, so the caller gets 0 back and not the length.
            MeasureD = 0
        Else
            aIOperation = 514 'Dim1
            ' Operation 514 uses the work file prepared by MakeDimDedomena, which must be called
            ' first.
            Dim__1 = oDim(avIndex).sWorkDir & "~DimVert.tmp"
            PutToBuff = 0
            MakeDimDedomena(Dim__1, Arr1dst, Arr2dst, Arrdst)
            VertexEnergeia(aIOperation, Dim__1, VertexSel, VertRec, atr, sProperties)
        End If
    End Sub

    ''' <summary>
    ''' Creates one dimension. When VertSel is empty, the segment x1,y1-x2,y2 becomes the selection
    ''' and the output is collected in sBuffer.
    ''' </summary>
    Public Sub PutOneDim(ByRef VertSel As String, ByRef sBuffer As String, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef atr As Short, ByRef OffsetD As Single, ByRef x1dist As Single, ByRef y1dist As Single, ByRef sProperties() As String)
        Dim aIOperation As Short
        Dim Dim__1 As String
        Dim recs As Short
        ' Buffer mode is chosen before VertSel is filled below, so it reflects whether the caller
        ' passed a selection.
        If Len(VertSel) = Nothing Then
            PutToBuff = 1
        Else
            PutToBuff = 0
        End If
        aIOperation = 514
        Dim__1 = oDim(avIndex).sWorkDir & "~DimVert.tmp"
        MakeDimDedomena(Dim__1, x1dist, y1dist, OffsetD)
        'Attention!
        recs = 8
        If Len(VertSel) = Nothing Then
            VertSel = FnMks4(x1, y1, x2, y2)
        End If
        VertexEnergeia(aIOperation, Dim__1, VertSel, recs, atr, sProperties)
        ' Passes the buffered dimension text to the caller.
        sBuffer = dBufferStr
        'Κάνω τη μεταβλητή κενή
        dBufferStr = Nothing
        PutToBuff = 0
    End Sub


    Public Function GiveMeVPoint(ByRef VertexSel As String, ByRef VertRec As Short, ByRef I As Short, ByRef xb1 As Single, ByRef yb1 As Single) As Boolean
        Dim recs As Short
        Dim rs As String
        recs = Len(VertexSel) / VertRec
        If I > recs Then
            rs = Nothing
        Else
            rs = Mid(VertexSel, (I - 1) * VertRec + 1, VertRec)
            xb1 = cvs(Mid(rs, 1, 4))
            yb1 = cvs(Mid(rs, 5, 4))
            rs = Nothing
            GiveMeVPoint = True
            Exit Function
        End If
    End Function

    Public Sub GiveMeVline(ByRef VertexSel As String, ByRef VertRec As Short, ByRef recs As Short, ByRef I As Short, ByRef xb1 As Single, ByRef yb1 As Single, ByRef xb2 As Single, ByRef yb2 As Single)
        Dim rs As String
        Dim pxmaxv As Short
        rs = Mid(VertexSel, (I - 1) * VertRec + 1, VertRec)
        xb1 = cvs(Mid(rs, 1, 4))
        yb1 = cvs(Mid(rs, 5, 4))
        ' The last record wraps to record 1. For example, with recs = 3 and I = 3 the segment ends
        ' at vertex 1.
        If I = recs Then
            pxmaxv = 1
        Else
            pxmaxv = I + 1
        End If
        ' With a single record the segment has zero length, ending where it starts.
        If recs > 1 Then
            rs = Mid(VertexSel, (pxmaxv - 1) * VertRec + 1, VertRec)
            xb2 = cvs(Mid(rs, 1, 4))
            yb2 = cvs(Mid(rs, 5, 4))
        Else
            xb2 = xb1
            yb2 = yb1
        End If
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Chains segment x1,y1-x2,y2 onto the path: a shared endpoint adds the other endpoint, and an
    ''' unconnected segment clears the selection.
    ''' </summary>
    Public Sub AddInVertexSel(ByRef MakeVertOn As Short, ByRef VertexSel As String, ByRef VertRec As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single)
        Dim lenst As Single
        Dim p1x As Single
        Dim p1y As Single
        Dim p2x As Single
        Dim p2y As Single
        Dim ls As String
        Dim VertRec2 As Single
        ' A value of 2 marks a broken chain, and every later segment is ignored until the caller
        ' resets it.
        If MakeVertOn = 2 Then
            Exit Sub
        End If
        If Len(VertexSel) = Nothing Then
            VertexSel = FnMks4(x1, y1, x2, y2)
        Else
            ' Reads the last two records as four packed singles, which holds only for 8-byte
            ' records.
            VertRec2 = 2 * VertRec
            ls = Right(VertexSel, VertRec2)
            lenst = 1
            Rcvs(p1x, ls, lenst)
            Rcvs(p1y, ls, lenst)
            Rcvs(p2x, ls, lenst)
            Rcvs(p2y, ls, lenst)
            ls = Nothing
            ' Exact matches are tried first; And binds tighter than Or, so each side compares one
            ' whole point.
            If p1x = x1 And p1y = y1 Or p2x = x1 And p2y = y1 Then
                VertexSel = VertexSel & FnMks2(x2, y2)
            ElseIf p1x = x2 And p1y = y2 Or p2x = x2 And p2y = y2 Then
                VertexSel = VertexSel & FnMks2(x1, y1)
            ElseIf FnSamePoint(p1x, p1y, x1, y1) = 1 Or FnSamePoint(p2x, p2y, x1, y1) = 1 Then
                VertexSel = VertexSel & FnMks2(x2, y2)
            ElseIf FnSamePoint(p1x, p1y, x2, y2) = 1 Or FnSamePoint(p2x, p2y, x2, y2) = 1 Then
                VertexSel = VertexSel & FnMks2(x1, y1)
            Else
                ' Message 29 is shown and the selection below is discarded.
                MakeVertOn = 2
                oModSxd1(avIndex).ShowMessage(29)
            End If
            If MakeVertOn = 2 Then
                VertexSel = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops a repeated closing vertex, so a closed path keeps each corner once.
    ''' </summary>
    Public Sub CheckClosedVertex(ByRef VertexSel As String, ByRef VertRec As Short)
        Dim lenst As Single
        Dim p1x As Single
        Dim p1y As Single
        Dim p2x As Single
        Dim p2y As Single
        Dim locFirst As String
        Dim last As String
        If Len(VertexSel) = Nothing Then
            Exit Sub
        End If
        locFirst = Left(VertexSel, VertRec)
        last = Right(VertexSel, VertRec)
        ' Byte-identical first and last records count as a closed path.
        If locFirst = last Then
            VertexSel = Mid(VertexSel, 1, Len(VertexSel) - VertRec)
            locFirst = Nothing
            last = Nothing
            Exit Sub
        End If
        lenst = 1
        ' The first record fills p2x and p1x, and the last record fills p2y and p1y. The call
        ' below therefore compares the first point (p2x,p1x) with the last point (p2y,p1y).
        Rcvs(p2x, locFirst, lenst)
        Rcvs(p1x, locFirst, lenst)
        locFirst = Nothing
        lenst = 1
        Rcvs(p2y, last, lenst)
        Rcvs(p1y, last, lenst)
        last = Nothing
        If FnSamePoint(p2x, p1x, p2y, p1y) = 1 Then
            VertexSel = Mid(VertexSel, 1, Len(VertexSel) - VertRec)
        End If
    End Sub

    ''' <summary>
    ''' Draws each segment of the selection, including the closing one, and builds a polyline from
    ''' them, which it then inserts with stack mode 3.
    ''' </summary>
    Public Sub PeditVertexSel(ByRef VertexSel As String, ByRef VertRec As Short, ByRef sProperties() As String)
        Dim recs As Short
        Dim I As Short
        Dim x1dv As Single
        Dim y1dv As Single
        Dim x2dv As Single
        Dim y2dv As Single
        Dim BulgeS As Single
        Dim Arrdst As Single
        Dim StackVar As Short
        Dim pl As String
        Dim StackFlag As Short
        Dim atr As Short
        If Len(VertexSel) = Nothing Then
            Exit Sub
        Else
            recs = Len(VertexSel) / VertRec
            pl = Nothing
            BulgeS = 0
            Arrdst = 0
            ' Runs to recs, so GiveMeVline adds the closing segment from the last vertex back to
            ' the first.
            For I = 1 To recs
                GiveMeVline(VertexSel, VertRec, recs, I, x1dv, y1dv, x2dv, y2dv)
                ' Σχεδίασε τα
                oModSxd(avIndex).SxdLine(x1dv, y1dv, x2dv, y2dv, atr)
                ' Και εισάγεται στο όνομα μια Polyline
                oModSxd2(avIndex).AddInPolyline(pl, x1dv, y1dv, BulgeS, x2dv, y2dv, Arrdst, StackFlag)
                ' If a segment is not accepted, PrgRest.hxos is called and the loop stops, keeping
                ' the segments added so far.
                If StackFlag = Nothing Then
                    ' Δεν υπαρχει στο Stack Εισαγωγης
                    PrgRest.hxos()
                    Exit For
                End If
            Next I
            ' The polyline is created only when at least one segment was added.
            If Len(pl) Then
                StackVar = 3
                oModSxd1(avIndex).NewDrawPolyLine(StackVar, pl, sProperties)
                pl = Nothing
            End If
        End If
    End Sub


End Class

' Holds the state of one drawing surface behind properties. Each change to position, scale, pen,
' colours or device context is passed on to the screen graphics object, to the property store, and
' to the bitmap screen when DrawingBMPOn is set, all chosen by avIndex. Setting Command, a
' non-empty KeyCode or a changed file name drives the drawing engine through Action, which also
' replays multi-copy grids as one undo step. The bounds properties re-read every coordinate from
' the drawing before writing one back. GetRealPenBrush records the DC's original pen, brush and
' background mode before the first change, and ReSetRealPenBrush puts them back. Cls and ColorCls
' clear the surface, trying the bitmap screen first.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Partial Friend Class cCyrazoNav
    ''' <summary>
    ''' Selects which entry of the indexed collaborators (oDim, oProp, oScreenGraph, oBmpScreen and
    ''' others) this instance works on. While m_Index is 0, the first read takes o_index and keeps
    ''' it, so a later change to o_index has no effect once a non-zero index is stored.
    ''' </summary>
    Public Property avIndex() As Integer
        Get
            If m_Index = 0 Then m_Index = o_index
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property

    Public oSVG As cSVG
    Public m_NoApiCircle As Boolean
    Private m_cs As String
    ''' <summary>
    ''' Starts at 0 before any command is set. ExecNullCommand uses that 0 to run one pending Action
    ''' before the first command is stored.
    ''' </summary>
    Private m_Command As Integer
    Private m_hDC As Integer
    Private m_hWnd As Integer
    Private m_Shape1hWnd As Integer
    Private m_ForeColor As Integer
    Private m_Backcolor As Integer
    Private m_ScaleWidth As Integer
    Private m_ScaleHeight As Integer
    Private m_DrawMode As Integer
    Private m_DrawStyle As Integer
    Private m_pWidth As Integer
    Private m_Left As Integer
    Private m_Top As Integer
    Private m_width As Integer
    Private m_height As Integer
    Private m_PrintWidth As Integer
    Private m_PrintHeight As Integer
    Private m_FileName As String
    ' The file FileSaveAs last wrote the drawing to, until the drawing's name next changes.
    Private m_SavedAs As String
    ''' <summary>
    ''' Cached copies of the drawing, Avx and zoom bounds. The property getters and setters refresh
    ''' them from the drawing on every access, so they are only valid right after one of the
    ''' Get...Bounds calls.
    ''' </summary>
    Private m_xMin As Single
    Private m_yMin As Single
    Private m_zMin As Single
    Private m_xMax As Single
    Private m_yMax As Single
    Private m_zMax As Single
    Private m_xMinAvx As Single
    Private m_yMinAvx As Single
    Private m_zMinAvx As Single
    Private m_xMaxAvx As Single
    Private m_yMaxAvx As Single
    Private m_zMaxAvx As Single
    Private m_xMinZoom As Single
    Private m_yMinZoom As Single
    Private m_xMaxZoom As Single
    Private m_yMaxZoom As Single
    Private m_PixelResolution As Single
    ''' <summary>
    ''' Re-entrancy guard for Action. While it is set, nested calls return at once.
    ''' </summary>
    Private fAction As Boolean
    Private m_ContinueUndo As Boolean
    Private m_Enabled As Boolean
    Private m_UndoRecorderOn As Boolean
    Private m_PrintDevice As Integer
    Private m_PrintFactor As Single
    ''' <summary>
    ''' The m_Old* fields hold the DC's original pen, brush and background mode, captured by
    ''' GetRealPenBrush. The value 0 means "not captured yet", so each is recorded only once until
    ''' ReSetRealPenBrush restores it and clears it.
    ''' </summary>
    Private m_LastPen As Integer
    Private m_LastBrush As Integer
    Private m_OldPen As Integer
    Private m_OldBrush As Integer
    Private m_OldBkMode As Integer
    Private hDCPrinter As Integer
    ''' <summary>
    ''' True only while oModSxd runs CyrazoAction inside Action.
    ''' </summary>
    Public fFormOn As Boolean

    Public Property Enabled() As Boolean
        Get
            Enabled = m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property

    Public Property ContinueUndo() As Boolean
        Get
            ContinueUndo = m_ContinueUndo
        End Get
        Set(ByVal Value As Boolean)
            m_ContinueUndo = Value
        End Set
    End Property

    Public Property hwnd() As Integer
        Get
            hwnd = m_hWnd
        End Get
        Set(ByVal Value As Integer)
            m_hWnd = Value
        End Set
    End Property

    Public Property Shape1hWnd() As Integer
        Get
            Shape1hWnd = m_Shape1hWnd
        End Get
        Set(ByVal Value As Integer)
            m_Shape1hWnd = Value
        End Set
    End Property

    Public Property Left() As Integer
        Get
            Left = m_Left
        End Get
        Set(ByVal Value As Integer)
            m_Left = Value
            ' The bitmap screen is updated only in bitmap mode, but the screen graph always gets
            ' the new position.
            If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).Left = Value
            oScreenGraph(avIndex).Left = Value
        End Set
    End Property

    Public Property Top() As Integer
        Get
            Top = m_Top
        End Get
        Set(ByVal Value As Integer)
            m_Top = Value
            If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).Top = Value
            oScreenGraph(avIndex).Top = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Width = m_width
        End Get
        Set(ByVal Value As Integer)
            m_width = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Height = m_height
        End Get
        Set(ByVal Value As Integer)
            m_height = Value
        End Set
    End Property

    Public Property ScaleWidth() As Integer
        Get
            ScaleWidth = m_ScaleWidth
        End Get
        Set(ByVal Value As Integer)
            ' Scale sizes below 12 are raised to 12 before they are stored or passed on. For
            ' example, 5 becomes 12. The property store then rechecks the select cursor and cross
            ' circle sizes against the new scale.
            If Value < 12 Then Value = 12
            m_ScaleWidth = Value
            If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).ScaleWidth = Value
            oScreenGraph(avIndex).ScaleWidth = Value
            oProp(avIndex).ScaleWidth = Value
            oProp(avIndex).CheckSelectCursorSize()
            oProp(avIndex).CheckCrossCircleSize()
        End Set
    End Property

    Public Property ScaleHeight() As Integer
        Get
            ScaleHeight = m_ScaleHeight
        End Get
        Set(ByVal Value As Integer)
            If Value < 12 Then Value = 12
            m_ScaleHeight = Value
            If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).ScaleHeight = Value
            oScreenGraph(avIndex).ScaleHeight = Value
            oProp(avIndex).ScaleHeight = Value
            oProp(avIndex).CheckSelectCursorSize()
            oProp(avIndex).CheckCrossCircleSize()
        End Set
    End Property

    Public Property DrawMode() As Integer
        Get
            ' The getter reads the raster operation straight from the current DC with GetROP2, so
            ' it reports what the DC really uses. The setter stores the value and hands it to the
            ' drawing objects without calling SetROP2 itself.
            m_DrawMode = GetROP2(m_hDC)
            DrawMode = m_DrawMode
        End Get
        Set(ByVal Value As Integer)
            m_DrawMode = Value
            If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).DrawMode = Value
            oScreenGraph(avIndex).DrawMode = Value
        End Set
    End Property

    Public Property hDC() As Integer
        Get
            hDC = m_hDC
        End Get
        Set(ByVal Value As Integer)
            ' Any failure while passing on the new DC is skipped by resuming at the next
            ' statement, so SetPixelRes still runs and the DC is still stored.
            On Error GoTo err_

            m_hDC = Value
            If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).hdc = Value
            oScreenGraph(avIndex).hDC = Value
            ' Pixel resolution depends on the DC's dots per inch, so it is recomputed for every
            ' new DC.
            SetPixelRes(Value)
            Exit Property

err_:
            Resume Next
        End Set
    End Property

    Public Property pWidth() As Integer
        Get
            pWidth = m_pWidth
        End Get
        Set(ByVal Value As Integer)
            ' The DC's original pen, brush and background mode are captured before the first pen
            ' change. The new width is only passed on when it differs from the stored one.
            GetRealPenBrush()
            If m_pWidth <> Value Then
                If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).pWidth = Value
                oScreenGraph(avIndex).pWidth = Value
                m_pWidth = Value
            End If
        End Set
    End Property

    Public Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = System.Drawing.ColorTranslator.FromOle(m_ForeColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            GetRealPenBrush()
            ' Colours are compared as OLE colour integers, so two Color values that map to the
            ' same OLE value count as unchanged and nothing is passed on.
            If m_ForeColor <> System.Drawing.ColorTranslator.ToOle(Value) Then
                If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).ForeColor = Value
                m_ForeColor = System.Drawing.ColorTranslator.ToOle(Value)
                oScreenGraph(avIndex).ForeColor = Value
            End If
        End Set
    End Property

    Public Property DrawStyle() As Integer
        Get
            DrawStyle = m_DrawStyle
        End Get
        Set(ByVal Value As Integer)
            GetRealPenBrush()
            If m_DrawStyle <> Value Then
                If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).DrawStyle = Value
                m_DrawStyle = Value
                oScreenGraph(avIndex).DrawStyle = Value
            End If
        End Set
    End Property

    Public Property BackColor() As System.Drawing.Color
        Get
            BackColor = System.Drawing.ColorTranslator.FromOle(m_Backcolor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Dim cNearest As System.Drawing.Color

            If m_Backcolor <> System.Drawing.ColorTranslator.ToOle(Value) Then
                m_Backcolor = System.Drawing.ColorTranslator.ToOle(Value)
                If oDim(avIndex).DrawingBMPOn Then oBmpScreen(avIndex).BackColor = Value
                oScreenGraph(avIndex).BackColor = Value
                ' The property store receives the closest colour the current DC can show, found
                ' with GetNearestColor, not the exact requested colour.
                cNearest = System.Drawing.ColorTranslator.FromOle(GetNearestColor(m_hDC, System.Drawing.ColorTranslator.ToOle(Value)))
                oProp(avIndex).BackColor = System.Drawing.ColorTranslator.ToOle(cNearest)
            End If
        End Set
    End Property

    Public Property Command() As Cyrazo.CyrazoCommand
        Get
            Command = CType(m_Command, Cyrazo.CyrazoCommand)
        End Get
        Set(ByVal Value As Cyrazo.CyrazoCommand)
            Dim lHandles() As Integer
            Dim sKeyCode() As String
            Dim lHandleOld As Integer
            Dim i As Integer
            Dim sKeyDat As String

            ' A pending Action runs first if no command has been set yet. NoneCommand_c is then
            ' stored without running anything.
            Call ExecNullCommand()
            m_Command = CInt(Value)
            If Value = CyrazoCommand.NoneCommand_c Then Exit Property
            Select Case Value
            ' For Block_c the key codes of all handles are gathered before the action runs. Each
            ' non-empty key code adds Chr(1) & position & "=" & code. For example, codes "A", ""
            ' and "B" give Chr(1)&"1=A"&Chr(1)&"3=B".
            Case CyrazoCommand.Block_c
                lHandleOld = oHandle(avIndex).Handle
                If oModSxd(avIndex).GetAllHandles(lHandles, 1, False) > 0 Then
                    If oHandle(avIndex).oKeys.GetKeyArrByHandlesArr(lHandles, sKeyCode) Then
                        For i = 1 To UboundLngX(lHandles)
                            If sKeyCode(i) <> vbNullString Then sKeyDat = sKeyDat & Chr(1) & VB6.Format(i) & "=" & sKeyCode(i)
                        Next i
                    End If
                End If
            End Select
            Action()
            Select Case Value
            Case CyrazoCommand.Block_c
                ' A changed current handle means the block action created a new item. Only then
                ' are the gathered key codes attached to that new handle.
                If lHandleOld <> oHandle(avIndex).Handle Then
                    If sKeyDat <> vbNullString Then oHandle(avIndex).oKeys.PushData(oHandle(avIndex).Handle, sKeyDat)
                End If
            End Select
        End Set
    End Property

    Public Property KeyCode() As String
        Get
            KeyCode = m_cs
        End Get
        Set(ByVal Value As String)
            m_cs = Value
            ' Setting an empty string only stores it. Any non-empty value immediately runs Action.
            If Len(m_cs) Then Action()
        End Set
    End Property

    Public Property filename() As String
        Get
            filename = m_FileName
        End Get
        Set(ByVal Value As String)
            Dim fExistedBefore As Boolean

            ' Assigning the same name does nothing. The first name given, or a change to an empty
            ' name, is only stored, because loading needs both an earlier name and a non-empty new
            ' one.
            If m_FileName <> Value Then
                If Len(m_FileName) Then fExistedBefore = True
                m_FileName = Value
                ' The file the drawing was just saved as holds it already: Save writes there from now on.
                ' Only the next name given is taken so.
                If Value = m_SavedAs Then m_SavedAs = vbNullString : oDim(avIndex).sCyrazoFile = Value : Exit Property
                m_SavedAs = vbNullString
                ' To load, bitmap mode first starts a new drawing, clears the screen, shows the
                ' wait cursor and sets Loading. Then Load_c runs, AutoLimits_c follows if the
                ' property store asks for it, and the cursor and Loading flag are reset.
                If fExistedBefore Then
                    If Len(Value) Then
                        If oDim(avIndex).DrawingBMPOn Then
                            Command = CyrazoCommand.NewDrawing_c
                            Call ClearScreen()
                            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
                            oDim(avIndex).Loading = True
                        End If
                        Command = CyrazoCommand.Load_c
                        If oProp(avIndex).OnLoadAutoLimitsOn Then Command = CyrazoCommand.AutoLimits_c
                        If oDim(avIndex).DrawingBMPOn Then
                            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                            oDim(avIndex).Loading = False
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Public Property xMin() As Single
        Get
            ' Each bounds getter refreshes all six values from the drawing before returning one.
            ' Each setter refreshes them, changes one and writes all six back, so the other bounds
            ' keep their current values instead of stale cached ones.
            Call GetDrawingBounds()
            xMin = m_xMin
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingBounds()
            m_xMin = Value
            Call SetDrawingBounds()
        End Set
    End Property

    Public Property yMin() As Single
        Get
            Call GetDrawingBounds()
            yMin = m_yMin
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingBounds()
            m_yMin = Value
            Call SetDrawingBounds()
        End Set
    End Property

    Public Property zMin() As Single
        Get
            Call GetDrawingBounds()
            zMin = m_zMin
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingBounds()
            m_zMin = Value
            Call SetDrawingBounds()
        End Set
    End Property

    Public Property xMax() As Single
        Get
            Call GetDrawingBounds()
            xMax = m_xMax
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingBounds()
            m_xMax = Value
            Call SetDrawingBounds()
        End Set
    End Property

    Public Property yMax() As Single
        Get
            Call GetDrawingBounds()
            yMax = m_yMax
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingBounds()
            m_yMax = Value
            Call SetDrawingBounds()
        End Set
    End Property

    Public Property zMax() As Single
        Get
            Call GetDrawingBounds()
            zMax = m_zMax
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingBounds()
            m_zMax = Value
            Call SetDrawingBounds()
        End Set
    End Property

    Public Property xMinAvx() As Single
        Get
            ' Same refresh, change and write-back pattern as the drawing bounds, applied to the
            ' Avx bounds set.
            Call GetDrawingCyrazoBounds()
            xMinAvx = m_xMinAvx
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingCyrazoBounds()
            m_xMinAvx = Value
            Call SetDrawingCyrazoBounds()
        End Set
    End Property

    Public Property yMinAvx() As Single
        Get
            Call GetDrawingCyrazoBounds()
            yMinAvx = m_yMinAvx
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingCyrazoBounds()
            m_yMinAvx = Value
            Call SetDrawingCyrazoBounds()
        End Set
    End Property

    Public Property zMinAvx() As Single
        Get
            Call GetDrawingCyrazoBounds()
            zMinAvx = m_zMinAvx
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingCyrazoBounds()
            m_zMinAvx = Value
            Call SetDrawingCyrazoBounds()
        End Set
    End Property

    Public Property xMaxAvx() As Single
        Get
            Call GetDrawingCyrazoBounds()
            xMaxAvx = m_xMaxAvx
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingCyrazoBounds()
            m_xMaxAvx = Value
            Call SetDrawingCyrazoBounds()
        End Set
    End Property

    Public Property yMaxAvx() As Single
        Get
            Call GetDrawingCyrazoBounds()
            yMaxAvx = m_yMaxAvx
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingCyrazoBounds()
            m_yMaxAvx = Value
            Call SetDrawingCyrazoBounds()
        End Set
    End Property

    Public Property zMaxAvx() As Single
        Get
            Call GetDrawingCyrazoBounds()
            zMaxAvx = m_zMaxAvx
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingCyrazoBounds()
            m_zMaxAvx = Value
            Call SetDrawingCyrazoBounds()
        End Set
    End Property

    Public Property xMinZoom() As Single
        Get
            ' The zoom bounds have only x and y values and follow the same refresh, change and
            ' write-back pattern.
            Call GetDrawingZoomBounds()
            xMinZoom = m_xMinZoom
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingZoomBounds()
            m_xMinZoom = Value
            Call SetDrawingZoomBounds()
        End Set
    End Property

    Public Property yMinZoom() As Single
        Get
            Call GetDrawingZoomBounds()
            yMinZoom = m_yMinZoom
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingZoomBounds()
            m_yMinZoom = Value
            Call SetDrawingZoomBounds()
        End Set
    End Property

    Public Property xMaxZoom() As Single
        Get
            Call GetDrawingZoomBounds()
            xMaxZoom = m_xMaxZoom
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingZoomBounds()
            m_xMaxZoom = Value
            Call SetDrawingZoomBounds()
        End Set
    End Property

    Public Property yMaxZoom() As Single
        Get
            Call GetDrawingZoomBounds()
            yMaxZoom = m_yMaxZoom
        End Get
        Set(ByVal Value As Single)
            Call GetDrawingZoomBounds()
            m_yMaxZoom = Value
            Call SetDrawingZoomBounds()
        End Set
    End Property

    Public Property PixelResolution() As Single
        Get
            PixelResolution = m_PixelResolution
        End Get
        Set(ByVal Value As Single)
            m_PixelResolution = Value
        End Set
    End Property

    Public ReadOnly Property SnapToStepX() As Single
        Get
            Dim sStepY As Single
            ' GetSnap fills both step values by reference. Each property keeps the one it needs,
            ' and SnapToStepStatus returns GetSnap's own result.
            Call oModSxd(avIndex).GetSnap(SnapToStepX, sStepY)
        End Get
    End Property

    Public ReadOnly Property SnapToStepY() As Single
        Get
            Dim sStepX As Single
            Call oModSxd(avIndex).GetSnap(sStepX, SnapToStepY)
        End Get
    End Property

    Public ReadOnly Property SnapToStepStatus() As Boolean
        Get
            Dim sStepX As Single
            Dim sStepY As Single
            SnapToStepStatus = oModSxd(avIndex).GetSnap(sStepX, sStepY)
        End Get
    End Property

    Public Property UndoRecorderOn() As Boolean
        Get
            UndoRecorderOn = m_UndoRecorderOn
        End Get
        Set(ByVal Value As Boolean)
            Dim fWasOn As Boolean
            Dim sDat As String
            Dim iCommand As Short
            Dim sSpec As String
            Dim iVers As Short

            ' The action depends only on the transition. Setting the value it already has does
            ' nothing beyond storing it.
            fWasOn = UndoRecorderOn

            m_UndoRecorderOn = Value
            If Value = True And fWasOn = False Then
                ' Switching on discards any earlier recording, so the recording covers only what
                ' happens from now on.
                oDim(avIndex).UndoRec_Delete()
                Exit Property
            End If
            ' Switching off packs the recording into one undo entry. The entry is a version value,
            ' then the specs from prgSxd4.GetAllSp, then the recorded data. The version is -3 when
            ' ContinueUndo is set and 3 otherwise. An empty recording adds no entry, but the
            ' recorder store is cleared either way.
            If Value = False And fWasOn = True Then
                sDat = oDim(avIndex).UndoRec_Get()
                If Len(sDat) Then
                    iCommand = 1
                    sSpec = prgSxd4.GetAllSp()
                    If ContinueUndo Then
                        iVers = -3
                        sDat = mki(iVers) & sSpec & sDat
                    Else
                        iVers = 3
                        sDat = mki(iVers) & sSpec & sDat
                    End If
                    Call oModSxd1(avIndex).UndoBuffer(iCommand, sDat)
                End If
                oDim(avIndex).UndoRec_Delete()
                Exit Property
            End If
        End Set
    End Property

    Public Property PrintDevice() As Integer
        Get
            PrintDevice = m_PrintDevice
        End Get
        Set(ByVal Value As Integer)
            m_PrintDevice = Value
            oPrinterGraph(avIndex).hDC = Value
            ' A print device of 0 means output goes back to the screen. The grid is shown again,
            ' resolution is taken from the screen DC, and the drawing is redrawn unless the zoom
            ' bitmap is being built. A non-zero device hides the grid and takes its resolution
            ' instead.
            If Value = 0 Then
                oDim(avIndex).NoShowGrid = False
                Call SetPixelRes(m_hDC)
                If oBmpScreen(avIndex).oZoomBitmap.fIsCreatingBitmap = False Then
                    Command = CyrazoCommand.Redraw_c
                End If
            Else
                oDim(avIndex).NoShowGrid = True
                Call SetPixelRes(Value)
            End If
        End Set
    End Property

    Public Property PrintWidth() As Integer
        Get
            PrintWidth = m_PrintWidth
        End Get
        Set(ByVal Value As Integer)
            m_PrintWidth = Value
        End Set
    End Property

    Public Property PrintHeight() As Integer
        Get
            PrintHeight = m_PrintHeight
        End Get
        Set(ByVal Value As Integer)
            m_PrintHeight = Value
        End Set
    End Property

    Public Property PrintFactor() As Single
        Get
            PrintFactor = m_PrintFactor
        End Get
        Set(ByVal Value As Single)
            ' A factor of zero or below is replaced by 1, so the printer graph never gets a
            ' non-positive scale.
            If Value <= 0 Then Value = 1
            m_PrintFactor = Value
            oPrinterGraph(avIndex).PrintFactor = Value
        End Set
    End Property


    Public Sub SetPixelRes(ByRef v As Integer)
        Dim lWmm As Single
        Dim lW As Single
        Dim ld As Single
        Dim lsz As Single
        Dim lD2 As Single
        Dim fH As Boolean

        On Error GoTo err_

        ' With PixelWidth_MM at 0, or outside bitmap mode, PixelResolution keeps its earlier
        ' value.
        If oProp(avIndex).PixelWidth_MM <> 0 Then
            ' Converts the width in millimetres to device pixels using the DC's horizontal dots
            ' per inch (LOGPIXELSX). For example, 0.5 mm at 96 dpi is 0.5 * 96 / 25.4, about 1.89
            ' pixels. If v yields 0, the screen DC's resolution is used instead.
            lWmm = oProp(avIndex).PixelWidth_MM * GetDeviceCaps(v, LOGPIXELSX) / 25.4!
            If lWmm = 0 Then lWmm = oProp(avIndex).PixelWidth_MM * GetDeviceCaps(m_hDC, LOGPIXELSX) / 25.4!
            fH = IshDCMetafile(v)
            ' For the screen DC or a metafile DC, ShowRealPixelWidth scales the pen width by the
            ' larger Avx extent divided by the larger zoom extent. Otherwise it sets the
            ' resolution to 0. For example, zoom extents 50 by 30 and Avx extents 200 by 100 give
            ' 200 / 50 = 4, so 1.89 pixels becomes about 7.56. Any other DC, such as a printer,
            ' gets the unscaled width.
            If oDim(avIndex).DrawingBMPOn Then
                If myHdc() = m_hDC Or fH Then
                    If oProp(avIndex).ShowRealPixelWidth Then
                        lsz = 1
                        Call GetDrawingZoomBounds()
                        lW = System.Math.Abs(m_xMaxZoom - m_xMinZoom)
                        ld = System.Math.Abs(m_yMaxZoom - m_yMinZoom)
                        If lW > ld Then lD2 = lW Else lD2 = ld
                        Call GetDrawingCyrazoBounds()
                        lW = System.Math.Abs(m_xMaxAvx - m_xMinAvx)
                        ld = System.Math.Abs(m_yMaxAvx - m_yMinAvx)
                        If lW > ld Then lW = lW Else lW = ld
                        ' A zero zoom extent would divide by zero, so the scale falls back to 1.
                        If lD2 Then
                            lsz = System.Math.Abs(lW / lD2)
                        Else
                            lsz = 1
                        End If
                        PixelResolution = lWmm * lsz
                    Else
                        PixelResolution = 0
                    End If
                Else
                    PixelResolution = lWmm
                End If
            End If
        End If
        Exit Sub

err_:
        Resume Next
    End Sub

    Private Sub GetRealPenBrush()
        If m_hDC Then
            ' GetCurrentObject types 1 and 2 are the GDI pen and brush object types. Only the
            ' first call after a reset records them, so later calls keep the true originals.
            If m_OldPen = 0 Then m_OldPen = GetCurrentObject(m_hDC, 1)
            If m_OldBrush = 0 Then m_OldBrush = GetCurrentObject(m_hDC, 2)
            ' In a single-line If, the statements after the colon belong to the Then part. So the
            ' background mode is made transparent only at the moment the old mode is first
            ' captured.
            If m_OldBkMode = 0 Then m_OldBkMode = GetBkMode(m_hDC) : SetBkMode(m_hDC, TRANSPARENT)
        End If
    End Sub

    Private Sub ReSetRealPenBrush()
        If m_hDC Then
            If m_OldPen Then
                ' Selecting the saved object back returns the pen or brush selected at that
                ' moment, which is then deleted. The originals are back in the DC, and the fields
                ' return to 0 so the next GetRealPenBrush records again.
                DeleteObject(SelectObject(m_hDC, m_OldPen))
                m_OldPen = 0
            End If
            If m_OldBrush Then
                DeleteObject(SelectObject(m_hDC, m_OldBrush))
                m_OldBrush = 0
            End If
            If m_OldBkMode Then
                SetBkMode(m_hDC, m_OldBkMode)
                m_OldBkMode = 0
            End If
        End If
    End Sub

    Public Sub SetPen(ByRef lDrawStyle As Integer, ByRef lDrawWidth As Integer, ByRef lForeColor As System.Drawing.Color)
        ' Unlike the pWidth, DrawStyle and ForeColor setters, this stores all three values without
        ' checking for a change and passes them only to the screen graph, not to the bitmap
        ' screen.
        Call GetRealPenBrush()
        m_DrawStyle = lDrawStyle
        m_pWidth = lDrawWidth
        m_ForeColor = System.Drawing.ColorTranslator.ToOle(lForeColor)
        Call oScreenGraph(avIndex).SetCurrentPen(lDrawStyle, lDrawWidth, lForeColor)
    End Sub

    Private Sub ExecNullCommand()
        If m_Command = 0 Then Call Action()
    End Sub

    Public Sub Action()
        Dim lCopyItemHandles() As Integer
        Dim HandleNO As Integer
        Dim handleN1 As Integer
        Dim lX As Integer
        Dim lI As Integer

        ' A call made while another Action is running returns at once, so CyrazoAction is not
        ' entered twice.
        If fAction = True Then Exit Sub
        On Error GoTo err_

        fAction = True
        Dim iAction As Short
        ' iAction is given to CyrazoAction, which can set it. A value of -1 afterwards makes
        ' TelosExe run.
        iAction = 1

        fFormOn = True
        oModSxd(avIndex).CyrazoAction(iAction)
        fFormOn = False
        ' The guard is released before TelosExe and the grid copy, so those steps may run Action
        ' again. Errors resume at the next statement, so both flags are also reset when
        ' CyrazoAction fails.
        fAction = False
        If iAction = -1 Then oModLb1(avIndex).TelosExe()
        ' A pending multi-copy is cleared first and then replayed over an X by Y grid. Each cell
        ' copies the selection offset by (column-1)*MultiDx and (row-1)*MultiDy, and the (0,0)
        ' cell is skipped because the originals already sit there. For example, a 2 by 3 grid with
        ' Dx 10 and Dy 5 makes five copies.
        If oDirect(avIndex).MultiOn Then
            oDirect(avIndex).MultiOn = False
            Dim MultiCnty As Single
            Dim MultiCntX As Single
            Dim MultiCntXOff As Single
            Dim MultiCntYOff As Single
            Dim avArrayHandles() As Integer
            Dim fUr As Boolean
            fUr = UndoRecorderOn
            ' Forcing the recorder on and later restoring fUr matters when it was off. Switching
            ' on clears old data, and switching back off stores all copies as one undo entry.
            UndoRecorderOn = True
            HandleNO = oHandle(avIndex).Handle
            For MultiCntX = 1 To oDirect(avIndex).MultiCntX
                For MultiCnty = 1 To oDirect(avIndex).MultiCntY
                    ' CancelMulti is checked before each cell. Once it is set, the remaining cells
                    ' are dropped and control jumps to the handle step, so copies already made
                    ' still get their handles.
                    If Not oProp(avIndex).CancelMulti Then
                        avArrayHandles = CType(oDirect(avIndex).MultiSelectStrH, Integer())
                        MultiCntXOff = (MultiCntX - 1) * oDirect(avIndex).MultiDx
                        MultiCntYOff = (MultiCnty - 1) * oDirect(avIndex).MultiDy
                        If MultiCntXOff <> 0 Or MultiCntYOff <> 0 Then Call CopyItems(avArrayHandles, MultiCntXOff, MultiCntYOff)
                    Else
                        Call oModSxd(avIndex).CancelMultiOn()
                        GoTo ex_
                    End If
                Next MultiCnty
            Next MultiCntX
ex_:
            handleN1 = oHandle(avIndex).Handle
            ' The array lists the handles created by the copies in ascending order, starting at
            ' index 1. For example, HandleNO 10 and handleN1 13 fill indexes 1, 2 and 3 with 11,
            ' 12 and 13.
            If handleN1 > HandleNO Then
                ReDim lCopyItemHandles(handleN1 - HandleNO)
                lX = 0
                For lI = handleN1 - HandleNO To 1 Step -1
                    lX = lX + 1
                    lCopyItemHandles(lI) = handleN1 - lX + 1
                Next lI
                Call oHandle(avIndex).SetNewHandles(lCopyItemHandles, False)
            End If
            UndoRecorderOn = fUr
            oProp(avIndex).CancelMulti = False
        End If
        Exit Sub

err_:
        Resume Next
    End Sub

    Private Function CopyItems(ByRef avMyHandles() As Integer, ByRef xDist As Single, ByRef yDist As Single) As Boolean
        Dim avMove As CyrazoMove_t
        Dim avHandlesOut() As Integer
        Dim linit As Boolean
        Dim avMoveo As Object
        Dim hrec As Integer

        ' An empty handle array makes no copy and returns False. Otherwise the result of the
        ' Copy_c action is returned, and the output handles and move data it gives back are not
        ' used.
        If UboundLngX(avMyHandles) Then
            avMove.xDist = xDist
            avMove.yDist = yDist
            linit = False
            CopyItems = DoCyrazoAction(avMyHandles, _
                avMove, _
                CyrazoCommand.Copy_c, _
                linit, _
                avHandlesOut, _
                avMoveo, hrec)
        End If
    End Function

    Public Sub Cls()
        Dim sPic As String

        ' Animation data is dropped before any early exit, so even a frozen or skipped clear
        ' empties it.
        oMemAnimation(avIndex).DeleteAllData()
        If oDim(avIndex).FreezeDraw Then Exit Sub
        ' Mode 13 is the GDI copy-pen raster operation. Without AutoRedraw, a clear in that mode
        ' is skipped entirely.
        If oProp(avIndex).AutoRedraw = False And DrawMode = 13 Then Exit Sub
        Call oProp(avIndex).PrepareColors()
        Call SetPixelRes(myHdc())
        ' Only a clear of the screen DC does anything here. A clear of any other DC, such as a
        ' printer or metafile, stops after the colour and resolution setup.
        If myHdc() = m_hDC Then
            oDim(avIndex).WriteTohDC = False
            If DrawMode = 13 Then
                oDim(avIndex).fDrawingRepainted = True
            End If
            Call GetRealPenBrush()
            ' A tile picture takes precedence over a background picture. With neither, the bitmap
            ' screen gets an empty name.
            If oProp(avIndex).TilePictureFile <> String.Empty Then
                sPic = oProp(avIndex).TilePictureFile
            ElseIf oProp(avIndex).BackgroundPictureFile <> String.Empty Then
                sPic = oProp(avIndex).BackgroundPictureFile
            End If
            ' The bitmap screen receives the current DC, scale, background and draw mode even
            ' outside bitmap mode, so it is in step if that mode is switched on later.
            oBmpScreen(avIndex).hdc = m_hDC
            oBmpScreen(avIndex).ScaleHeight = ScaleHeight
            oBmpScreen(avIndex).ScaleWidth = ScaleWidth
            oBmpScreen(avIndex).BackColor = BackColor
            oBmpScreen(avIndex).DrawMode = DrawMode
            If oDim(avIndex).DrawingBMPOn Then
                ' When the bitmap screen reports a successful clear, the direct screen clear and
                ' mark-region removal are skipped.
                If oBmpScreen(avIndex).Cls(sPic) Then Exit Sub
            End If
            Call DeleteNowMarkRegion()
            Call ClearScreen()
        End If
    End Sub

    Public Sub ColorCls(ByRef crColor As System.Drawing.Color)
        If oDim(avIndex).FreezeDraw Then Exit Sub
        ' Same skip rule as Cls. Here the repainted flag is set before the DC check, so it is set
        ' even when another DC is active.
        If oProp(avIndex).AutoRedraw = False And DrawMode = 13 Then Exit Sub
        If DrawMode = 13 Then
            oDim(avIndex).fDrawingRepainted = True
        End If
        If myHdc() = m_hDC Then
            oDim(avIndex).WriteTohDC = False
            Call GetRealPenBrush()
            If oDim(avIndex).DrawingBMPOn Then
                ' The bitmap screen is tried first. If it does not handle the clear, the mark
                ' region is removed and the screen graph fills the surface with crColor.
                If oBmpScreen(avIndex).ColorCls(crColor) Then Exit Sub
            End If
            Call DeleteNowMarkRegion()
            oScreenGraph(avIndex).ColorCls(crColor)
        End If
    End Sub

End Class

' Holds the per-drawing state of one Cyrazo instance and runs three recorders that buffer drawing
' records and replay them. The instance is bound through avIndex to the prgGlobals tables. The
' vector-text and document recorders append line, text and shape records to a cMemStream under the
' keys "1", "2", and so on. On finish they write the record count and the stream to a temporary
' file in the work directory. On play they read that file back, redraw every record and test
' shapes against a window. The shape recorder keeps its records in memory beside a z-order table;
' PlayAllShapes sorts that table and draws in the sorted order, with optional SVG links. A
' recording runs Start, then the Push calls, then Finish, and repaint tracking collects handles
' between EraseRePaintedHandles and GetDrawingRepainted, with most of it idle while PauseRepainted
' is set.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class cCyrazoDim
    '---------------------------------------------------------- c_n_dim
    '-----------------------------------------------------------------
    Const D_SelectionRGBColor As Integer = 16711680
    ''' <summary>
    ''' Index into the prgGlobals per-instance tables such as oModSxd, oProp and oDim. Zero means
    ''' the instance is not yet bound, and the avIndex getter then takes prgGlobals.o_index.
    ''' </summary>
    Private m_Index As Integer
    Private m_WriteToSVG As Boolean
    Private m_WriteTohDC As Boolean
    Private m_StopActionsOn As Boolean
    Private m_GetAttr As Boolean
    Private m_StopTimerOn As Boolean
    Private m_StopMouseOn As Boolean
    Private m_MouseIsDraging As Boolean
    Private m_PushRedoStr As String
    Private m_AutoActionOn As Boolean
    Private m_RePaintOn As Boolean
    Private m_fHandlesJob As Boolean
    ''' <summary>
    ''' Stored through DrawVersion, whose setter also switches the MBF_Format flag.
    ''' </summary>
    Private m_DrawVersion As Single
    Private m_sMySets As String
    Private m_fScrollchange As Boolean
    Private m_ZoomChange As Boolean
    Private m_GetHandles As Boolean
    Private m_CntHandles As Boolean
    Private m_NewHandles As Boolean
    Private m_UserHandles As Boolean
    Private m_fZmAllChange As Boolean
    Private m_ResetOn As Boolean
    Private m_GetProperty As Boolean
    Private m_SetProperty As Boolean
    Private m_fExitAction As Boolean
    Private m_GetAvxHandles As Integer
    Private m_GetAvxHandlesType As Short
    Private m_TextStyle As Short
    Private m_KindSelected As Short
    Private m_fError As Boolean
    Private m_Properties_On As Boolean
    Private m_sDirOpt As String
    Private m_sWorkDir As String
    Private m_sDataDir As String
    Private m_sLibDir As String
    Private m_sComDir As String
    Private m_ExtractOff As Boolean
    Private m_sCyrazoFile As String
    Private m_MouseType As Single
    Private m_MousePress As Single
    Private m_LastSelectHandle As Integer
    Private m_TransformStay As Boolean
    Private m_GetSelectBorder As Boolean
    Private m_GetClipHandles As Boolean
    Private m_RedrawHandles As Boolean
    Private m_DrawingChange As Boolean
    Private m_ShowClr As Short
    Private m_MyColorAndStyle As Boolean
    Private m_ItemType As CyrazoItemType
    Private m_RedrawAllItems As Boolean
    Private m_IsChanged As Boolean
    Private m_UndoRec As String
    Private m_SelectIsVisible As Boolean
    Private m_MsgXY As String
    Private m_FastLinesOn As Boolean
    Private m_FastInMemory As Boolean
    Private m_FreezeDraw As Boolean
    Private m_SkipDraw As Boolean
    Private m_DrawingBMPOn As Boolean
    ''' <summary>
    ''' Flag read and cleared by GetDrawingRepainted. Its setter drops writes while repaint tracking
    ''' is paused or paint events are off.
    ''' </summary>
    Private m_fDrawingRepainted As Boolean
    ''' <summary>
    ''' Number of handles stored in m_PaintedHandles, which uses slots 1 to this count; m_PaintedMax
    ''' is the allocated upper bound, and the array grows in steps of 10000 once the count passes
    ''' it.
    ''' </summary>
    Private m_PaintedCnt As Integer
    Private m_PaintedMax As Integer
    Public m_DrawHandle As Integer
    ''' <summary>
    ''' Handle most recently added by AddRepaintHandle, kept so that a handle repeated back to back
    ''' is stored only once.
    ''' </summary>
    Private m_LastPaintedHandle As Integer
    Private m_RepaintedHandle As Integer
    Private m_PaintedHandles() As Integer
    ''' <summary>
    ''' While set, the repaint setters, EraseRePaintedHandles, AddRepaintHandle and
    ''' GetDrawingRepainted do nothing, and PushShape does not mark ShapeWasSelected.
    ''' </summary>
    Private m_PauseRepainted As Boolean
    '------------------------------------------------- start stop
    Private m_ShapeRecorderOn As Boolean
    Private m_ControlRecorderOn As Boolean
    Private m_ShapeWasSelected As Boolean
    Private m_RegionTransformOn As Boolean
    ''' <summary>
    ''' One record per pushed shape, keyed by its push number as a decimal string; lShapeCount below
    ''' is that push counter.
    ''' </summary>
    Private ShapeStream As cMemStream
    Private lShapeCount As Integer
    ''' <summary>
    ''' Two rows per shape: row 1 is the push number, which is also the stream key, and row 2 is the
    ''' shape's zOrder. PlayAllShapes sorts this table and then reads the shapes in that order.
    ''' </summary>
    Private lShapeZorder(,) As Integer
    ''' <summary>
    ''' For each shape, the property string array passed to PushShape, indexed by push number;
    ''' PlayAllShapes scans it for SVG links and hands it to mFillPolygon.
    ''' </summary>
    Private sShapeProperies() As Object ' String
    ''' <summary>
    ''' Allocated upper bound of lShapeZorder and sShapeProperies; StartShapeRecorder sets it to
    ''' 1000 and PushShape raises it by 1000 at a time.
    ''' </summary>
    Private lShapeMax As Integer
    Private m_CheckHandle As Integer
    Private m_PutHandles As Boolean
    '------------------------------------------------- start stop
    Private m_DocumentRecorderOn As Boolean
    ''' <summary>
    ''' Document records are keyed "1" to lDocumentCount; the count is written to the file ahead of
    ''' the stream so playback knows how many keys to try.
    ''' </summary>
    Private DocumentStream As cMemStream
    Private lDocumentCount As Integer
    '------------------------------------------------- start stop
    Private m_VectorTextRecorderOn As Boolean
    ''' <summary>
    ''' Same scheme as the document recorder, with its own stream, counter and file prefix.
    ''' </summary>
    Private VectorTextStream As cMemStream
    Private lVectorTextCount As Integer
    Private m_AvMouseX As Short
    Private m_AvMouseY As Short
    Private m_xMinSel As Single
    Private m_yMinSel As Single
    Private m_zMinSel As Single
    Private m_xMaxSel As Single
    Private m_yMaxSel As Single
    Private m_zMaxSel As Single
    Private m_xMinSelB As Single
    Private m_yMinSelB As Single
    Private m_xMaxSelB As Single
    Private m_yMaxSelB As Single
    Private m_RegionHasBorders As Boolean
    Private m_CyrazoSynt As Single
    Private m_PauseClick As Boolean
    Private m_PauseMouseMove As Boolean
    Private m_Loading As Boolean
    Private m_SelectPoints As Boolean
    Private m_PointsToSelect As Integer ' 1=pnt 2=box  3=xy4=ang of line
    Private m_SelectPointsId As String
    Private m_SelectPointsBoxOn As Boolean
    Private m_SelectPointsFree As Boolean
    Private m_GridIsDrawingNow As Boolean
    Private m_PanOn As Boolean
    Private m_ZoomDynamicOn As Boolean
    Private m_PanX As Single
    Private m_PanY As Single
    Private m_DragCenterX As Single
    Private m_DragCenterY As Single
    Private m_CrossHairOn As Boolean
    Private m_NoCursorOn As Boolean
    Private m_IsPrinting As Boolean
    Private m_PrintingNowPage As Integer
    Private m_PrintingMaxPage As Integer
    ''' <summary>
    ''' One-shot latch set by PrintingNowPage and cleared by the first PrintingPageChanged call that
    ''' sees it.
    ''' </summary>
    Private fPrintingPageChanged As Boolean
    Private m_PauseZoomEvents As Boolean
    Private m_IsFillPolygon As Boolean
    Private m_SelectFilter As Integer
    Private m_FileIsTemporary As Boolean
    Private m_NoShowGrid As Boolean
    Private m_sPlotFile As String
    Private m_UndoPause As Boolean
    Private m_OldVectors As Boolean
    Private m_PauseRaiseEvents As Boolean
    Private m_CurrentColor As Short
    Private m_SelectionColorOn As Boolean
    Private m_fNoPaintEvents As Boolean
    '---------------------------------------------------------------------------

    Public PicControlIndex As Integer
    Public MagnifyOn As Boolean
    Public BitmapPix
    Public BitmapWidth As Integer
    Public BitmapHeight As Integer
    Public BitmapHandle As Integer
    Public WMFExport As Boolean

    Private m_CopyCYRAZO As Integer
    Private m_CopyCYRAZOClipboard
    Private m_CopyCYRAZOClipboardExtra
    Private m_CopyBx As Single
    Private m_CopyBy As Single
    Public fNotNormalizeZoom As Boolean
    Public fNotAddInStack As Boolean
    Private m_SelectionRGBColor As Integer
    Private m_ZoomFromPicture As Boolean

    Public lCurrentFixedSizeText As Integer

    Public fZoomInOut As Boolean
    Public DocumentChanged As Boolean
    Public m_AttributesWereChanged As Boolean
    Public GetKeysInBlocks As Boolean
    Public CyrazoItemTypeInBlocks() As CyrazoItemType
    Public sKeysInBlocks() As String
    Public sParentBlockKeys() As String

    Private m_fDemoMode As Boolean
    Property fDemoMode() As Boolean
        Get
            fDemoMode = m_fDemoMode
        End Get
        Set(ByVal Value As Boolean)
            m_fDemoMode = Value
        End Set
    End Property

    '-----------------------------------------------------------------
    Property CopyBx() As Single
        Get
            CopyBx = m_CopyBx
        End Get
        Set(ByVal Value As Single)
            m_CopyBx = Value
        End Set
    End Property
    Property CopyBy() As Single
        Get
            CopyBy = m_CopyBy
        End Get
        Set(ByVal Value As Single)
            m_CopyBy = Value
        End Set
    End Property

    Property CopyCYRAZO() As Integer
        Get
            CopyCYRAZO = m_CopyCYRAZO
        End Get
        Set(ByVal Value As Integer)
            m_CopyCYRAZO = Value
        End Set
    End Property

    ''' <summary>
    ''' Untyped property: it stores whatever object is assigned and returns it unchanged.
    ''' </summary>
    Property CopyCYRAZOClipboard()
        Get
            CopyCYRAZOClipboard = m_CopyCYRAZOClipboard
        End Get

        Set(ByVal Value)
            m_CopyCYRAZOClipboard = Value
        End Set
    End Property

    Property CopyCYRAZOClipboardExtra()
        Get
            CopyCYRAZOClipboardExtra = m_CopyCYRAZOClipboardExtra
        End Get

        Set(ByVal Value)
            m_CopyCYRAZOClipboardExtra = Value
        End Set
    End Property

    Property SelectionRGBColor() As Integer
        Get
            SelectionRGBColor = m_SelectionRGBColor
        End Get
        Set(ByVal Value As Integer)
            m_SelectionRGBColor = Value
        End Set
    End Property

    Property fNoPaintEvents() As Boolean
        Get
            fNoPaintEvents = m_fNoPaintEvents
        End Get
        Set(ByVal Value As Boolean)
            m_fNoPaintEvents = Value
        End Set
    End Property

    Property ExtractOff() As Boolean
        Get
            ExtractOff = m_ExtractOff
        End Get
        Set(ByVal Value As Boolean)
            m_ExtractOff = Value
        End Set
    End Property

    Property SelectionColorOn() As Boolean
        Get
            SelectionColorOn = m_SelectionColorOn
        End Get
        Set(ByVal Value As Boolean)
            m_SelectionColorOn = Value
        End Set
    End Property

    Property PauseRaiseEvents() As Boolean
        Get
            PauseRaiseEvents = m_PauseRaiseEvents
        End Get
        Set(ByVal Value As Boolean)
            m_PauseRaiseEvents = Value
        End Set
    End Property

    Property UndoPause() As Boolean
        Get
            UndoPause = m_UndoPause
        End Get
        Set(ByVal Value As Boolean)
            m_UndoPause = Value
        End Set
    End Property

    Property OldVectors() As Boolean
        Get
            OldVectors = m_OldVectors
        End Get
        Set(ByVal Value As Boolean)
            m_OldVectors = Value
        End Set
    End Property

    Property SelectPointsId() As String
        Get
            SelectPointsId = m_SelectPointsId
        End Get
        Set(ByVal Value As String)
            m_SelectPointsId = Value
        End Set
    End Property

    Property sPlotFile() As String
        Get
            sPlotFile = m_sPlotFile
        End Get
        Set(ByVal Value As String)
            m_sPlotFile = Value
        End Set
    End Property

    Property NoShowGrid() As Boolean
        Get
            NoShowGrid = m_NoShowGrid
        End Get
        Set(ByVal Value As Boolean)
            m_NoShowGrid = Value
        End Set
    End Property

    Property xMinSelB() As Single
        Get
            xMinSelB = m_xMinSelB
        End Get
        Set(ByVal Value As Single)
            m_xMinSelB = Value
        End Set
    End Property

    Property yMinSelB() As Single
        Get
            yMinSelB = m_yMinSelB
        End Get
        Set(ByVal Value As Single)
            m_yMinSelB = Value
        End Set
    End Property

    Property xMaxSelB() As Single
        Get
            xMaxSelB = m_xMaxSelB
        End Get
        Set(ByVal Value As Single)
            m_xMaxSelB = Value
        End Set
    End Property

    Property yMaxSelB() As Single
        Get
            yMaxSelB = m_yMaxSelB
        End Get
        Set(ByVal Value As Single)
            m_yMaxSelB = Value
        End Set
    End Property

    Property RegionHasBorders() As Boolean
        Get
            RegionHasBorders = m_RegionHasBorders
        End Get
        Set(ByVal Value As Boolean)
            m_RegionHasBorders = Value
        End Set
    End Property

    Property FileIsTemporary() As Boolean
        Get
            FileIsTemporary = m_FileIsTemporary
        End Get
        Set(ByVal Value As Boolean)
            m_FileIsTemporary = Value
        End Set
    End Property

    Property PutHandles() As Boolean
        Get
            PutHandles = m_PutHandles
        End Get
        Set(ByVal Value As Boolean)
            m_PutHandles = Value
        End Set
    End Property

    Property SelectFilter() As Integer
        Get
            SelectFilter = m_SelectFilter
        End Get
        Set(ByVal Value As Integer)
            m_SelectFilter = Value
        End Set
    End Property

    Property IsFillPolygon() As Boolean
        Get
            IsFillPolygon = m_IsFillPolygon
        End Get
        Set(ByVal Value As Boolean)
            m_IsFillPolygon = Value
        End Set
    End Property

    Property NoCursorOn() As Boolean
        Get
            NoCursorOn = m_NoCursorOn
        End Get
        Set(ByVal Value As Boolean)
            m_NoCursorOn = Value
        End Set
    End Property

    Property IsPrinting() As Boolean
        Get
            IsPrinting = m_IsPrinting
        End Get
        Set(ByVal Value As Boolean)
            m_IsPrinting = Value
        End Set
    End Property
    Property PauseZoomEvents() As Boolean
        Get
            PauseZoomEvents = m_PauseZoomEvents
        End Get
        Set(ByVal Value As Boolean)
            m_PauseZoomEvents = Value
        End Set
    End Property
    Property PointsToSelect() As Integer
        Get
            PointsToSelect = m_PointsToSelect
        End Get
        Set(ByVal Value As Integer)
            m_PointsToSelect = Value
        End Set
    End Property

    Property PrintingNowPage() As Integer
        Get
            PrintingNowPage = m_PrintingNowPage
        End Get
        Set(ByVal Value As Integer)
            m_PrintingNowPage = Value
            ' Any nonzero page sets the latch and zero clears it; setting page 3, for example,
            ' makes the next PrintingPageChanged call return True once.
            If Value <> 0 Then
                fPrintingPageChanged = True
            Else
                fPrintingPageChanged = False
            End If
        End Set
    End Property

    Property PrintingMaxPage() As Integer
        Get
            PrintingMaxPage = m_PrintingMaxPage
        End Get
        Set(ByVal Value As Integer)
            m_PrintingMaxPage = Value
        End Set
    End Property
    Property MyColorAndStyle() As Boolean
        Get
            MyColorAndStyle = m_MyColorAndStyle
        End Get
        Set(ByVal Value As Boolean)
            m_MyColorAndStyle = Value
        End Set
    End Property
    Property CrossHairOn() As Boolean
        Get
            CrossHairOn = m_CrossHairOn
        End Get
        Set(ByVal Value As Boolean)
            m_CrossHairOn = Value
        End Set
    End Property
    Property DragCenterY() As Single
        Get
            DragCenterY = m_DragCenterY
        End Get
        Set(ByVal Value As Single)
            m_DragCenterY = Value
        End Set
    End Property

    Property DragCenterX() As Single
        Get
            DragCenterX = m_DragCenterX
        End Get
        Set(ByVal Value As Single)
            m_DragCenterX = Value
        End Set
    End Property

    Property PanX() As Single
        Get
            PanX = m_PanX
        End Get
        Set(ByVal Value As Single)
            m_PanX = Value
        End Set
    End Property

    Property PanY() As Single
        Get
            PanY = m_PanY
        End Get
        Set(ByVal Value As Single)
            m_PanY = Value
        End Set
    End Property

    Property ZoomDynamicOn() As Boolean
        Get
            ZoomDynamicOn = m_ZoomDynamicOn
        End Get
        Set(ByVal Value As Boolean)
            m_ZoomDynamicOn = Value
        End Set
    End Property

    Property PanOn() As Boolean
        Get
            PanOn = m_PanOn
        End Get
        Set(ByVal Value As Boolean)
            m_PanOn = Value
        End Set
    End Property

    Property GridIsDrawingNow() As Boolean
        Get
            GridIsDrawingNow = m_GridIsDrawingNow
        End Get
        Set(ByVal Value As Boolean)
            m_GridIsDrawingNow = Value
        End Set
    End Property

    Property SelectPointsFree() As Boolean
        Get
            SelectPointsFree = m_SelectPointsFree
        End Get
        Set(ByVal Value As Boolean)
            m_SelectPointsFree = Value
        End Set
    End Property

    Property SelectPointsBoxOn() As Boolean
        Get
            SelectPointsBoxOn = m_SelectPointsBoxOn
        End Get
        Set(ByVal Value As Boolean)
            m_SelectPointsBoxOn = Value
        End Set
    End Property

    Property SelectPoints() As Boolean
        Get
            SelectPoints = m_SelectPoints
        End Get
        Set(ByVal Value As Boolean)
            m_SelectPoints = Value
        End Set
    End Property
    Property Loading() As Boolean
        Get
            Loading = m_Loading
        End Get
        Set(ByVal Value As Boolean)
            m_Loading = Value
        End Set
    End Property
    Property PauseClick() As Boolean
        Get
            PauseClick = m_PauseClick
        End Get
        Set(ByVal Value As Boolean)
            m_PauseClick = Value
        End Set
    End Property
    Property PauseMouseMove() As Boolean
        Get
            PauseMouseMove = m_PauseMouseMove
        End Get
        Set(ByVal Value As Boolean)
            m_PauseMouseMove = Value
        End Set
    End Property

    Property avIndex() As Integer
        Get
            ' Lazy binding: an instance never given an index takes whatever prgGlobals.o_index
            ' holds at the first read, and keeps that value on later reads.
            If m_Index = 0 Then
                m_Index = prgGlobals.o_index
            End If
            avIndex = m_Index
        End Get

        Set(ByVal Value As Integer)
            '-----------------------------------------------
            m_Index = Value
        End Set
    End Property
    '---------------------------------
    Property CyrazoSynt() As Single
        Get
            CyrazoSynt = m_CyrazoSynt
        End Get
        Set(ByVal Value As Single)
            m_CyrazoSynt = Value
        End Set
    End Property
    Property xMinSel() As Single
        Get
            xMinSel = m_xMinSel
        End Get
        Set(ByVal Value As Single)
            m_xMinSel = Value
        End Set
    End Property

    Property yMinSel() As Single
        Get
            yMinSel = m_yMinSel
        End Get
        Set(ByVal Value As Single)
            m_yMinSel = Value
        End Set
    End Property

    Property zMinSel() As Single
        Get
            zMinSel = m_zMinSel
        End Get
        Set(ByVal Value As Single)
            m_zMinSel = Value
        End Set
    End Property

    Property xMaxSel() As Single
        Get
            xMaxSel = m_xMaxSel
        End Get
        Set(ByVal Value As Single)
            m_xMaxSel = Value
        End Set
    End Property

    Property yMaxSel() As Single
        Get
            yMaxSel = m_yMaxSel
        End Get
        Set(ByVal Value As Single)
            m_yMaxSel = Value
        End Set
    End Property

    Property zMaxSel() As Single
        Get
            zMaxSel = m_zMaxSel
        End Get
        Set(ByVal Value As Single)
            m_zMaxSel = Value
        End Set
    End Property

    Property CheckHandle() As Integer
        Get
            CheckHandle = m_CheckHandle
        End Get
        Set(ByVal Value As Integer)
            m_CheckHandle = Value
        End Set
    End Property

    Property DrawingBMPOn() As Boolean
        Get
            DrawingBMPOn = m_DrawingBMPOn
        End Get
        Set(ByVal Value As Boolean)
            m_DrawingBMPOn = Value
        End Set
    End Property

    Property ShapeWasSelected() As Boolean
        Get
            ShapeWasSelected = m_ShapeWasSelected
        End Get
        Set(ByVal Value As Boolean)
            m_ShapeWasSelected = Value
        End Set
    End Property

    Property RegionTransformOn() As Boolean
        Get
            RegionTransformOn = m_RegionTransformOn
        End Get
        Set(ByVal Value As Boolean)
            m_RegionTransformOn = Value
        End Set
    End Property

    Property PauseRepainted() As Boolean
        Get
            PauseRepainted = m_PauseRepainted
        End Get
        Set(ByVal Value As Boolean)
            '---------------------------------------------------------------
            m_PauseRepainted = Value
        End Set
    End Property

    Property fDrawingRepainted() As Boolean
        Get
            '-----------------------------------------------------------------------
            fDrawingRepainted = m_fDrawingRepainted
        End Get
        Set(ByVal Value As Boolean)
            '-----------------------------------------------------------------------
            If PauseRepainted Or fNoPaintEvents Then
            Else
                ' A write made while PauseRepainted or fNoPaintEvents is set is lost, not
                ' deferred, so a True set during those periods never reaches GetDrawingRepainted.
                m_fDrawingRepainted = Value
            End If
        End Set
    End Property

    Property RepaintedHandle() As Integer
        Get
            '-----------------------------------------------------------------------
            RepaintedHandle = m_RepaintedHandle
        End Get
        Set(ByVal Value As Integer)
            '-----------------------------------------------------------------------
            If Not PauseRepainted Then
                ' Same pause rule as fDrawingRepainted, except that fNoPaintEvents does not block
                ' this value.
                m_RepaintedHandle = Value
            End If
        End Set
    End Property

    Property FreezeDraw() As Boolean
        Get
            FreezeDraw = m_FreezeDraw
        End Get
        Set(ByVal Value As Boolean)
            m_FreezeDraw = Value
        End Set
    End Property
    Property SkipDraw() As Boolean
        Get
            SkipDraw = m_SkipDraw
        End Get
        Set(ByVal Value As Boolean)
            m_SkipDraw = Value
        End Set
    End Property

    Property AvMouseX() As Short
        '---------------------------------------------------------------------------
        Get
            AvMouseX = m_AvMouseX
        End Get

        Set(ByVal Value As Short)
            '-----------------------------------------------------------------------
            m_AvMouseX = Value
        End Set
    End Property
    Property AvMouseY() As Short
        Get
            '---------------------------------------------------------------------------
            AvMouseY = m_AvMouseY
        End Get

        Set(ByVal Value As Short)
            '-----------------------------------------------------------------------
            m_AvMouseY = Value
        End Set
    End Property
    Property FastInMemory() As Boolean
        Get
            FastInMemory = m_FastInMemory
        End Get
        Set(ByVal Value As Boolean)
            m_FastInMemory = Value
        End Set
    End Property
    Property FastLinesOn() As Boolean
        Get
            FastLinesOn = m_FastLinesOn
        End Get
        Set(ByVal Value As Boolean)
            m_FastLinesOn = Value
        End Set
    End Property

    Property SelectIsVisible() As Boolean
        Get
            SelectIsVisible = m_SelectIsVisible
        End Get
        Set(ByVal Value As Boolean)
            m_SelectIsVisible = Value
        End Set
    End Property

    Property DrawingChange() As Boolean
        Get
            DrawingChange = m_DrawingChange
        End Get
        Set(ByVal Value As Boolean)
            m_DrawingChange = Value
        End Set
    End Property

    Property ItemType() As CyrazoItemType
        '----------------------------------------------------------------
        Get
            ItemType = m_ItemType
        End Get

        Set(ByVal Value As CyrazoItemType)
            '----------------------------------------------------------------
            m_ItemType = Value
        End Set
    End Property

    Property KindSelected() As Short
        Get
            KindSelected = m_KindSelected
        End Get
        Set(ByVal Value As Short)
            m_KindSelected = Value
        End Set
    End Property

    Property ShowClr() As Short
        Get
            ShowClr = m_ShowClr
        End Get
        Set(ByVal Value As Short)
            m_ShowClr = Value
        End Set
    End Property

    Property CurrentColor() As Short
        Get
            CurrentColor = m_CurrentColor
        End Get
        Set(ByVal Value As Short)
            m_CurrentColor = Value
        End Set
    End Property

    Property RedrawHandles() As Boolean
        Get
            RedrawHandles = m_RedrawHandles
        End Get
        Set(ByVal Value As Boolean)
            m_RedrawHandles = Value
        End Set
    End Property

    Property GetClipHandles() As Boolean
        Get
            GetClipHandles = m_GetClipHandles
        End Get
        Set(ByVal Value As Boolean)
            m_GetClipHandles = Value
        End Set
    End Property

    Property GetSelectBorder() As Boolean
        Get
            GetSelectBorder = m_GetSelectBorder
        End Get
        Set(ByVal Value As Boolean)
            m_GetSelectBorder = Value
        End Set
    End Property

    Property TransformStay() As Boolean
        Get
            TransformStay = m_TransformStay
        End Get
        Set(ByVal Value As Boolean)
            m_TransformStay = Value
        End Set
    End Property

    Property LastSelectHandle() As Integer
        Get
            LastSelectHandle = m_LastSelectHandle
        End Get
        Set(ByVal Value As Integer)
            m_LastSelectHandle = Value
        End Set
    End Property

    Property MousePress() As Single
        Get
            MousePress = m_MousePress
        End Get
        Set(ByVal Value As Single)
            m_MousePress = Value
        End Set
    End Property

    Property MouseType() As Single
        Get
            MouseType = m_MouseType
        End Get
        Set(ByVal Value As Single)
            m_MouseType = Value
        End Set
    End Property

    Property MsgXY() As String
        Get
            MsgXY = m_MsgXY
        End Get
        Set(ByVal Value As String)
            m_MsgXY = Value
        End Set
    End Property

    Property sCyrazoFile() As String
        Get
            sCyrazoFile = m_sCyrazoFile
        End Get
        Set(ByVal Value As String)
            m_sCyrazoFile = Value
        End Set
    End Property

    Property PushRedoStr() As String
        Get
            '-------------------------------------------------------
            PushRedoStr = m_PushRedoStr
        End Get

        Set(ByVal Value As String)
            '-------------------------------------------------------
            m_PushRedoStr = Value
        End Set
    End Property
    Property Properties_On() As Boolean
        '--------------------------------------------------------- Extension/Search
        Get
            Properties_On = m_Properties_On
        End Get

        Set(ByVal Value As Boolean)
            '---------------------------------------------------------
            m_Properties_On = Value
        End Set
    End Property
    Property sDirOpt() As String
        '----------------------------------------------- Set/Get
        Get
            ' Normalized on every read. Unlike the other directory setters, this setter stores the
            ' value as given, so only reads of this path are normalized.
            sDirOpt = LibFileIO.NormalizePath(m_sDirOpt)
        End Get

        Set(ByVal Value As String)
            '-----------------------------------------------
            m_sDirOpt = Value
            ' Setting the property is what creates the folder, from the raw value.
            Call LibFileIO.MakeDirectory(Value)
        End Set
    End Property

    Property sDataDir() As String
        '-----------------------------------------
        Get
            ' All directory getters run the stored text through NormalizePath again on each read.
            sDataDir = LibFileIO.NormalizePath(m_sDataDir)
        End Get

        Set(ByVal Value As String)
            ' Stores the normalized form, while MakeDirectory receives Value exactly as passed.
            m_sDataDir = LibFileIO.NormalizePath(Value)
            Call LibFileIO.MakeDirectory(Value)
        End Set
    End Property

    Property sLibDir() As String
        '----------------------------------------- Set/Get
        Get
            sLibDir = LibFileIO.NormalizePath(m_sLibDir)
        End Get

        Set(ByVal Value As String)
            m_sLibDir = LibFileIO.NormalizePath(Value)
            Call LibFileIO.MakeDirectory(Value)
        End Set
    End Property

    Property sWorkDir() As String
        Get
            sWorkDir = LibFileIO.NormalizePath(m_sWorkDir)
        End Get
        Set(ByVal Value As String)
            ' Folder for the ~VTX- and ~RTX- temporary files and the AVF subfolder; those names
            ' are appended straight onto this path.
            m_sWorkDir = LibFileIO.NormalizePath(Value)
            Call LibFileIO.MakeDirectory(Value)
        End Set
    End Property

    Property sComDir() As String
        '------------------------------------------ Set/Get
        Get
            sComDir = LibFileIO.NormalizePath(m_sComDir)
        End Get

        Set(ByVal Value As String)
            m_sComDir = LibFileIO.NormalizePath(Value)
            Call LibFileIO.MakeDirectory(Value)
        End Set
    End Property
    Property TextStyle() As Short
        Get
            TextStyle = m_TextStyle
        End Get
        Set(ByVal Value As Short)
            m_TextStyle = Value
        End Set
    End Property

    Property GetAvxHandlesType() As Short
        '----------------------------------------------------------------
        Get
            GetAvxHandlesType = m_GetAvxHandlesType
        End Get
        Set(ByVal Value As Short)
            '------------------------------------------------------------------
            m_GetAvxHandlesType = Value
        End Set
    End Property

    Property GetAvxHandles() As Integer
        '----------------------------------------------------------------
        Get
            GetAvxHandles = m_GetAvxHandles
        End Get

        Set(ByVal Value As Integer)
            '------------------------------------------------------------------
            m_GetAvxHandles = Value
        End Set
    End Property

    '------------------------------------
    Public Property sMySets() As String

        Get
            sMySets = m_sMySets
        End Get

        Set(ByVal Value As String)

            m_sMySets = Value

        End Set

    End Property

    Property ZoomFromPicture() As Boolean
        Get
            ZoomFromPicture = m_ZoomFromPicture
        End Get
        Set(ByVal Value As Boolean)
            m_ZoomFromPicture = Value
        End Set
    End Property

    Public Property ZoomChange() As Boolean

        Get
            ZoomChange = m_ZoomChange
        End Get

        Set(ByVal Value As Boolean)
            '-------------------------------------
            m_ZoomChange = Value
        End Set
    End Property

    Public Property fScrollchange() As Boolean

        Get
            fScrollchange = m_fScrollchange
        End Get

        Set(ByVal Value As Boolean)
            '------------------------------------
            m_fScrollchange = Value
        End Set
    End Property

    Public Property fError() As Boolean
        Get
            fError = m_fError
        End Get
        Set(ByVal Value As Boolean)
            m_fError = Value
        End Set
    End Property

    Public Property GetHandles() As Boolean
        Get

            GetHandles = m_GetHandles
        End Get

        Set(ByVal Value As Boolean)
            '------------------------------------
            m_GetHandles = Value
        End Set
    End Property

    Public Property CntHandles() As Boolean

        Get
            CntHandles = m_CntHandles
        End Get

        Set(ByVal Value As Boolean)
            '------------------------------------
            m_CntHandles = Value
        End Set
    End Property
    Public Property GetAttr() As Boolean

        Get
            GetAttr = m_GetAttr
        End Get

        Set(ByVal Value As Boolean)
            '-------------------------------------
            m_GetAttr = Value
        End Set
    End Property

    Public Property NewHandles() As Boolean

        Get
            NewHandles = m_NewHandles
        End Get

        Set(ByVal Value As Boolean)
            '---------------------------------------
            m_NewHandles = Value
        End Set
    End Property

    Property UserHandles() As Boolean
        'get/set
        '--------------------------------------------------------
        Get
            UserHandles = m_UserHandles
        End Get
        Set(ByVal Value As Boolean)
            '------------------------------------------------------
            m_UserHandles = Value
        End Set

    End Property

    Public Property fZmAllChange() As Boolean

        Get
            '---------------------------------------
            fZmAllChange = m_fZmAllChange
        End Get
        Set(ByVal Value As Boolean)
            '-------------------------------------
            m_fZmAllChange = Value
        End Set
    End Property

    Property ResetOn() As Boolean
        Get
            ResetOn = m_ResetOn
        End Get
        Set(ByVal Value As Boolean)
            m_ResetOn = Value
        End Set
    End Property

    Public Property GetProperty() As Boolean
        Get
            GetProperty = m_GetProperty
        End Get

        Set(ByVal Value As Boolean)
            m_GetProperty = Value
        End Set
    End Property

    Public Property SetProperty() As Boolean
        Get
            SetProperty = m_SetProperty
        End Get

        Set(ByVal Value As Boolean)
            m_SetProperty = Value
        End Set
    End Property

    Public Property fExitAction() As Boolean
        '---------------------------------------------------------------------------
        Get
            fExitAction = m_fExitAction
        End Get

        Set(ByVal Value As Boolean)
            '-------------------------------------------------------------------------
            m_fExitAction = Value
        End Set

    End Property

    Public Property AutoAction() As Boolean
        Get

            AutoAction = m_AutoActionOn
        End Get
        Set(ByVal Value As Boolean)

            m_AutoActionOn = Value
        End Set
    End Property

    Public Property StopTimerOn() As Boolean
        Get
            StopTimerOn = m_StopTimerOn
        End Get

        Set(ByVal Value As Boolean)

            m_StopTimerOn = Value

        End Set
    End Property

    Public Property WriteTohDC() As Boolean
        Get
            WriteTohDC = m_WriteTohDC
        End Get

        Set(ByVal Value As Boolean)

            m_WriteTohDC = Value
        End Set
    End Property

    Public Property WriteToSVG() As Boolean
        Get
            '---------------------------------------------------------------------------
            WriteToSVG = m_WriteToSVG
        End Get

        Set(ByVal Value As Boolean)
            '-------------------------------------------------------------------------
            m_WriteToSVG = Value
        End Set
    End Property
    Public Property StopActionsOn() As Boolean

        Get
            StopActionsOn = m_StopActionsOn
        End Get

        Set(ByVal Value As Boolean)

            m_StopActionsOn = Value

        End Set

    End Property

    Public Property StopMouseOn() As Boolean
        Get
            StopMouseOn = m_StopMouseOn
        End Get

        Set(ByVal Value As Boolean)

            m_StopMouseOn = Value

        End Set

    End Property

    Public Property MouseIsDraging() As Boolean

        Get
            MouseIsDraging = m_MouseIsDraging
        End Get

        Set(ByVal Value As Boolean)
            m_MouseIsDraging = Value
        End Set

    End Property

    Public Property fHandlesJob() As Boolean

        Get
            fHandlesJob = m_fHandlesJob

        End Get

        Set(ByVal Value As Boolean)

            m_fHandlesJob = Value

        End Set

    End Property

    ' Paper Container Action data

    '------------------------------------------------
    Public Property RePaintOn() As Boolean
        Get
            RePaintOn = m_RePaintOn
        End Get

        Set(ByVal Value As Boolean)

            m_RePaintOn = Value

        End Set

    End Property

    Public Property DrawVersion() As Single
        Get
            '------------------------------------------------------------------
            DrawVersion = m_DrawVersion
        End Get

        Set(ByVal Value As Single)
            '-------------------------------------------------------------------
            m_DrawVersion = Value
            ' MBF_Format is not declared in this class, so this setter changes a flag read outside
            ' this instance. Only a version of exactly 1 turns it on, and any other value turns it
            ' off. The constructor writes m_DrawVersion directly and so leaves MBF_Format alone.
            If Value = 1 Then
                '------------------------------------------------- !1 VER to MBF
                MBF_Format = True
            Else
                MBF_Format = False
            End If
        End Set
    End Property


    '------------------------------------------------
    Public Property RedrawAllItems() As Boolean
        Get
            RedrawAllItems = m_RedrawAllItems
        End Get

        Set(ByVal Value As Boolean)
            '---------------------------------------
            m_RedrawAllItems = Value
        End Set
    End Property

    '-----------------------------------------
    Public Property IsChanged() As Boolean
        '------------------------------------------------------------
        Get
            IsChanged = m_IsChanged
        End Get

        Set(ByVal Value As Boolean)
            '---------------------------------------
            m_IsChanged = Value
            ' Only a change to True, with an index bound and a live oModSxd entry, discards the
            ' cached zoom files and the page border; setting False just stores the flag. Both
            ' operands of the And are evaluated, and the second only compares Value.
            If avIndex <> 0 Then
                If prgGlobals.oModSxd(avIndex) IsNot Nothing And Value = True Then
                    prgGlobals.oModSxd(avIndex).EraseAllZoomFiles()
                    prgGlobals.oModSxd(avIndex).ErasePageBorder()
                End If
            End If
        End Set
    End Property


    Public Property DocumentRecorderOn() As Boolean
        '------------------------------------------------------------
        Get
            DocumentRecorderOn = m_DocumentRecorderOn
        End Get

        Set(ByVal Value As Boolean)
            '---------------------------------------
            m_DocumentRecorderOn = Value
        End Set
    End Property

    Public Property VectorTextRecorderOn() As Boolean
        '------------------------------------------------------------
        Get
            '-------------------------------------------
            VectorTextRecorderOn = m_VectorTextRecorderOn
        End Get

        Set(ByVal Value As Boolean)
            '--------------------------------------------------------
            m_VectorTextRecorderOn = Value
        End Set
    End Property

    Public Property ShapeRecorderOn() As Boolean
        Get
            '-------------------------------------------
            ShapeRecorderOn = m_ShapeRecorderOn
        End Get

        Set(ByVal Value As Boolean)
            '--------------------------------------------------------
            m_ShapeRecorderOn = Value
        End Set
    End Property
    Public Property ControlRecorderOn() As Boolean
        Get
            '-------------------------------------------
            ControlRecorderOn = m_ControlRecorderOn
        End Get

        Set(ByVal Value As Boolean)
            '--------------------------------------------------------
            m_ControlRecorderOn = Value
        End Set
    End Property

    Public Function sAVFDir() As String
        ' The result is a path inside the work directory only if the normalized work directory
        ' already ends with a separator.
        sAVFDir = sWorkDir & "AVF\"
    End Function

    Public Function PrintingPageChanged() As Boolean
        ' Read-once: returns True a single time after a nonzero page is set, then clears the
        ' latch. Otherwise it returns the default False.
        If fPrintingPageChanged Then
            PrintingPageChanged = True
            fPrintingPageChanged = False
        End If
    End Function

    'New vers2: SxdText
    Public Sub KillVectorTextFile(ByRef mowi As Short, ByRef ap As Short)
        ' Deletes the one file that belongs to this (mowi, ap) pair, then erases all zoom files of
        ' this instance.
        Dim zx As String
        zx = VectorTextFile(mowi, ap)
        Call LibFileIO.DeleteFile(zx)
        Call prgGlobals.oModSxd(avIndex).EraseAllZoomFiles()

    End Sub


    Public Sub KillAllVectorTextFiles()
        ' Errors from Kill are suppressed, so a file that cannot be deleted does not stop the loop
        ' over the rest.
        On Error Resume Next
        If prgGlobals.oDim(avIndex).sWorkDir Is Nothing Then Exit Sub
        Dim kap() As String
        ' Matches every vector-text temp file in the work directory, whichever pair wrote it.
        ' Unlike KillVectorTextFile, this does not erase the zoom files.
        kap = System.IO.Directory.GetFiles(prgGlobals.oDim(avIndex).sWorkDir, "~VTX-*.tmp")
        If kap.Length > 0 Then
            Dim k As String
            For Each k In kap
                VB.Kill(k)
            Next k
        End If
    End Sub

    Public Sub StartVectorTextRecorder(ByRef mowi As Short, ByRef ap As Short)
        ' With vector-text presentation off nothing starts and no stream is created; the Push
        ' calls need the stream made here.
        If Not (prgGlobals.oProp(avIndex).VectorTextPresentationOn) Then
            Exit Sub
        End If
        ' Deleting the old file first matters because FinishVectorTextRecorder opens it in Binary
        ' mode, which writes over an existing file without shortening it.
        Call KillVectorTextFile(mowi, ap)
        VectorTextRecorderOn = True
        lVectorTextCount = 0
        VectorTextStream = New cMemStream
        VectorTextStream.NumericIndex = 1

    End Sub

    Public Function VectorTextFile(ByRef mowi As Short, ByRef ap As Short) As String
        ' The name is ~VTX- followed by both values in hexadecimal, so mowi 10 with ap 255 gives
        ' ~VTX-A~FF.tmp. Each (mowi, ap) pair therefore owns exactly one file.
        VectorTextFile = prgGlobals.oDim(avIndex).sWorkDir & "~VTX-" & Hex(mowi) & "~" & Hex(ap) & ".tmp"
    End Function

    Public Function ExistVectorText(ByRef mowi As Short, ByRef ap As Short) As Boolean
        Dim zx As String
        zx = VectorTextFile(mowi, ap)
        ExistVectorText = LibFileIO.IsFile(zx)
    End Function

    ''' <summary>
    ''' Returns False without drawing when presentation is off or no file exists; otherwise it
    ''' returns the result of PlayVectorTextMem.
    ''' </summary>
    Public Function PlayVectorText(ByRef mowi As Short, ByRef ap As Short, ByRef Minx1 As Single, ByRef Maxx1 As Single, ByRef Miny1 As Single, ByRef Maxy1 As Single, ByRef fToDel As Boolean, ByRef fIsSel As Boolean) As Boolean
        Dim lx As String
        Dim ffx As Short

        Dim lon As Integer
        If Not (prgGlobals.oProp(avIndex).VectorTextPresentationOn) Then
            Exit Function
        End If
        If Not ExistVectorText(mowi, ap) Then
            Exit Function
        End If
        lx = VectorTextFile(mowi, ap)
        ffx = CShort(FreeFile())
        FileOpen(ffx, lx, OpenMode.Binary)
        VectorTextStream = New cMemStream
        ' File layout as written by FinishVectorTextRecorder: the Integer record count first, then
        ' the stream data, read back in the same order.
        FileGetObject(ffx, lVectorTextCount)
        VectorTextStream.LoadData(ffx)

        Call LibFileIO.FileClose(ffx)
        ' The loaded stream replaces any recording in progress, so the recorder is switched off
        ' here and both stream and count are released after playback.
        VectorTextRecorderOn = False
        PlayVectorText = PlayVectorTextMem(Minx1, Maxx1, Miny1, Maxy1, fToDel, fIsSel)
        lVectorTextCount = 0
        VectorTextStream = Nothing
    End Function

    Public Sub FinishVectorTextRecorder(ByRef mowi As Short, ByRef ap As Short)

        Dim lx As String
        Dim ffx As Short
        ' Same flag test as StartVectorTextRecorder, so no write is tried when Start created no
        ' stream. Changing the flag between the two calls breaks that pairing.
        If Not (prgGlobals.oProp(avIndex).VectorTextPresentationOn) Then
            Exit Sub
        End If
        lx = VectorTextFile(mowi, ap)
        ffx = CShort(FreeFile())
        FileOpen(ffx, lx, OpenMode.Binary)
        ' Count first, then stream, matching the read order in PlayVectorText.
        FilePutObject(ffx, lVectorTextCount)
        VectorTextStream.SaveData(ffx)
        Call LibFileIO.FileClose(ffx)

        VectorTextRecorderOn = False
        lVectorTextCount = 0
        VectorTextStream = Nothing
    End Sub

    'ForPlayVectorText
    '------------------------------------------------------------------------
    Public Function PlayVectorTextMem(ByRef Minx1 As Single, ByRef Maxx1 As Single, ByRef Miny1 As Single, ByRef Maxy1 As Single, ByRef fToDel As Boolean, ByRef fIsSel As Boolean) As Boolean

        Dim lon As Integer
        Dim lx As String
        Dim x As Single
        Dim y As Single
        Dim drCx() As Single ' dummy not used
        Dim drCy() As Single ' dummy not used
        Dim sx(,) As Single   ' dummy not used
        Dim kx As Integer
        Dim FilesNumber As Integer
        Dim nHandle As Integer
        Dim ClrAttr As Short
        Dim cnt As Integer
        Dim drT As CyrazoFill_t
        Dim drX() As Single
        Dim drY() As Single
        Dim drBulg() As Single
        Dim drPax As Short
        Dim drAtr As Integer
        Dim drClr As Short
        Dim atr As Short
        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim ap As Short
        Dim newcode As Short
        Dim aType As CyrazoShapeType
        Dim rPax As Short
        Dim lClr As Short
        Dim docClr As Short
        Dim drBrdClr As Short
        Dim ZoomNumber As Integer
        Dim pos As Integer
        Dim linedock() As String
        Dim cptZeroValue As Integer
        Dim hasCst As Boolean

        ' Nothing recorded, or a file holding a zero count, returns the default False.
        If lVectorTextCount = 0 Then
            Exit Function
        End If
        ' Fetches the current colours once before walking the records: docClr serves delete mode
        ' and drBrdClr serves selection mode.
        Call prgGlobals.oModSxd(avIndex).GetCurrentGraphClretc(rPax, drBrdClr, lClr, ClrAttr, newcode, docClr)
        For cnt = 1 To lVectorTextCount
            ' Keys are the decimal record numbers 1 to the count, as assigned by the Push
            ' functions. Any key PopData cannot supply is skipped, which covers numbered slots
            ' that never received a record.
            If VectorTextStream.PopData(VB6.Format(cnt), lx) Then
                ' The first two characters give the record type, 0 for a line, 1 for text and 2
                ' for a shape, and are stripped before the payload is decoded.
                ap = LibMath.cvi(Mid(lx, 1, 2))
                lx = Mid(lx, 3, Len(lx) - 2)
                Select Case ap

                    Case 0   'Line
                        '--------------
                        Dim clr As Short

                        ' A line payload holds four 4-character singles at offsets 1, 5, 9 and 13,
                        ' then three 2-character integers at 17, 19 and 21, 22 characters in all.
                        x1 = LibMath.cvs(Mid(lx, 1, 4))
                        y1 = LibMath.cvs(Mid(lx, 5, 4))
                        x2 = LibMath.cvs(Mid(lx, 9, 4))
                        y2 = LibMath.cvs(Mid(lx, 13, 4))

                        drPax = LibMath.cvi(Mid(lx, 17, 2))
                        clr = LibMath.cvi(Mid(lx, 19, 2))
                        atr = LibMath.cvi(Mid(lx, 21, 2))

                        ' Delete mode wins over selection: with both flags set the line is drawn
                        ' in docClr; with neither set it keeps its stored colour.
                        If fToDel Then
                            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, docClr, clr, atr)
                        ElseIf fIsSel Then
                            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, drBrdClr, clr, atr)
                        Else
                            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, drPax, clr, atr)
                        End If

                    Case 1 ' Text
                        ' The whole text payload, with the window bounds and both flags, goes to
                        ' ShowFastTextStr.
                        prgGlobals.oModSxd2(avIndex).ShowFastTextStr(lx, Minx1, Maxx1, Miny1, Maxy1, fIsSel, fToDel)
                    Case 2 ' Shape
                        Dim ap1 As Boolean = False
                        ' Returns the vertex count and fills the fill record, the vertex arrays,
                        ' the colours and the box x1 to y2 that BoxClip tests next. A count of
                        ' zero or less means no drawable shape, and the record is skipped.
                        cptZeroValue = prgSxd4.GetShapeDataFromStr(lx, drT, drX, drY, drBulg, drPax, drClr, drAtr, atr, x1, y1, x2, y2, aType, ap1, nHandle)
                        If cptZeroValue > 0 Then

                            ' For delete or selection, both the border colour and the fill
                            ' foreground are replaced, so the whole shape shows in one colour.
                            ' Document playback leaves the stored colours as they are.
                            If fToDel Then
                                drPax = docClr
                                drT.iInForeColor = docClr
                            ElseIf fIsSel Then
                                drPax = drBrdClr
                                drT.iInForeColor = drBrdClr
                            End If

                            ' A shape whose box misses the window is skipped, unless erase mode is
                            ' on, in which case every decoded shape is drawn.
                            If prgSxd4.BoxClip(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, avIndex) Or prgGlobals.oModSxd(avIndex).GetEraseOn <> 0 Then
                                prgGlobals.oCyrazo(avIndex).mFillPolygon(drX, drY, cptZeroValue, drT, aType, drPax, drAtr, atr, fIsSel, fToDel, Nothing, linedock)
                            End If

                        End If

                    Case Else

                End Select
            End If
        Next
        ' True whenever the count was nonzero, even if no record actually drew.
        Return True
    End Function

    ''' <summary>
    ''' Appends a line record: type 0, the four coordinates, then atr, DrawPax and DrawStyle as
    ''' integers. It needs the stream created by StartVectorTextRecorder.
    ''' </summary>
    Public Function PushVectorTextLines(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short) As Boolean
        '-------------------------------------------------------------
        Dim sL As String
        sL = LibMath.Mki(0S) ' 0: Line
        sL = sL & LibMath.FnMks4(sx1, sy1, sx2, sy2)
        sL = sL & LibMath.Mki(atr)

        sL = sL & LibMath.Mki(DrawPax)
        sL = sL & LibMath.Mki(DrawStyle)

        ' The incremented counter becomes the new key, so playback walks the keys 1 to the count.
        lVectorTextCount = lVectorTextCount + 1
        PushVectorTextLines = VectorTextStream.PushNewData(VB6.Format(lVectorTextCount), sL)
    End Function
    Public Function PushVectorTextText(ByRef sTextRec As String) As Boolean
        Dim sL As String

        ' Empty text stores nothing, leaves the count unchanged and returns the default False.
        If Len(sTextRec) Then
            sL = LibMath.Mki(1S) & sTextRec
            lVectorTextCount = lVectorTextCount + 1
            PushVectorTextText = VectorTextStream.PushNewData(VB6.Format(lVectorTextCount), sL)
        End If
    End Function

    Public Function PushVectorTextShape(ByRef VectorTextX() As Single, ByRef VectorTextY() As Single, ByRef nCount As Integer, ByRef VectorTextT As CyrazoFill_t, ByRef VectorTextType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef fIsSel As Boolean) As Boolean
        Dim sL As String
        Dim xw, yw, xh, yh As Single
        ' VB array bounds are inclusive, so this holds nCount + 1 zeros.
        Dim VectorTextBulg(nCount) As Single ' No longer used

        ' The count rises before ShapeDataString is checked, so an empty result leaves a numbered
        ' slot with no record. Playback skips that slot because PopData finds no data for its key.
        lVectorTextCount = lVectorTextCount + 1
        sL = prgSxd4.ShapeDataString(VectorTextT, VectorTextX, VectorTextY, VectorTextBulg, VectorTextType)

        If Len(sL) Then
            sL = LibMath.Mki(2S) & sL
            ' The bounding box of the vertices is appended after the shape data; the BoxClip test
            ' during playback relies on it.
            prgGlobals.oMath(avIndex).VerticesBorder(VectorTextX, VectorTextY, xw, yw, xh, yh)
            sL = sL & LibMath.FnMks4(xw, yw, xh, yh)
            sL = sL & LibMath.Mki(shBrdClr)
            sL = sL & LibMath.Mkl(lBrdWidth)
            sL = sL & LibMath.Mki(shBrdStyle)
            ' The final character records the selection state: 1 for selected, 0 for not.
            If fIsSel Then
                sL = sL & LibMath.Chr(1)
            Else
                sL = sL & LibMath.Chr(0)
            End If
            PushVectorTextShape = VectorTextStream.PushNewData(VB6.Format(lVectorTextCount), sL)
        Else
            PushVectorTextShape = False
        End If
        sL = vbNullString
    End Function

    'New vers2
    '----------------------------------------------------------- Document
    '------------------------------------------------------------------------
    Public Sub KillDocumentFile(ByRef mowi As Short, ByRef ap As Short)
        Dim zx As String
        ' The zoom bitmap is deleted only when a document file exists for the pair; the file and
        ' all zoom files are then removed in either case.
        If ExistDocument(mowi, ap) Then
            Call prgGlobals.oBmpScreen(avIndex).DeleteZoomBitmap()
        End If
        zx = DocumentFile(mowi, ap)
        Call LibFileIO.DeleteFile(zx)
        Call prgGlobals.oModSxd(avIndex).EraseAllZoomFiles()
    End Sub


    Public Sub KillAllDocumentFiles()
        On Error Resume Next
        ' Stops when the path is Nothing, empty or not an existing folder. The zoom bitmap is
        ' discarded once if any ~RTX- file is found, and then every match is deleted, whichever
        ' pair wrote it.
        If prgGlobals.oDim(avIndex).sWorkDir Is Nothing Then Exit Sub
        If prgGlobals.oDim(avIndex).sWorkDir <> vbNullString Then
            If LibFileIO.isDirectory(prgGlobals.oDim(avIndex).sWorkDir) Then
                Dim kap() As String
                kap = System.IO.Directory.GetFiles(prgGlobals.oDim(avIndex).sWorkDir, "~RTX-*.tmp")
                If kap.Length > 0 Then
                    Call prgGlobals.oBmpScreen(avIndex).DeleteZoomBitmap()
                End If
                Dim k As String
                For Each k In kap
                    VB.Kill(k)
                Next k
            End If
        End If
    End Sub


    '------------------------------------------------------------------------
    Public Sub StartDocumentRecorder(ByRef mowi As Short, ByRef ap As Short)
        ' Removes the old file first, for the same Binary-overwrite reason as the vector-text
        ' recorder. Unlike that recorder, this start is not gated by any property.
        Call KillDocumentFile(mowi, ap)
        DocumentRecorderOn = True
        lDocumentCount = 0
        DocumentStream = New cMemStream
        DocumentStream.NumericIndex = 1

    End Sub

    Public Function DocumentFile(ByRef mowi As Short, ByRef ap As Short) As String
        ' Same naming rule as VectorTextFile with the ~RTX- prefix: mowi 1 with ap 16 gives
        ' ~RTX-1~10.tmp.
        DocumentFile = prgGlobals.oDim(avIndex).sWorkDir & "~RTX-" & Hex(mowi) & "~" & Hex(ap) & ".tmp"
    End Function

    '----------------------------------------------------------------

    Public Function ExistDocument(ByRef mowi As Short, ByRef ap As Short) As Boolean
        Dim zx As String
        zx = DocumentFile(mowi, ap)
        ExistDocument = LibFileIO.IsFile(zx)
    End Function

    Public Function PlayDocument(ByRef mowi As Short, ByRef ap As Short, ByRef Minx1 As Single, ByRef Maxx1 As Single, ByRef Miny1 As Single, ByRef Maxy1 As Single, ByRef fToDel As Boolean, ByRef fIsSel As Boolean) As Boolean
        Dim lx As String
        Dim ffx As Short
        Dim lon As Integer

        ' With SkipDraw set, document playback does nothing and returns False; the file stays on
        ' disk.
        If Me.SkipDraw = True Then
            Exit Function
        End If
        If Not ExistDocument(mowi, ap) Then
            Exit Function
        End If
        lx = DocumentFile(mowi, ap)
        ffx = CShort(FreeFile())
        FileOpen(ffx, lx, OpenMode.Binary)
        DocumentStream = New cMemStream
        ' Reads the Integer count and then the stream, mirroring the write order in
        ' FinishDocumentRecorder.
        FileGetObject(ffx, lDocumentCount)
        DocumentStream.LoadData(ffx)
        Call LibFileIO.FileClose(ffx)
        ' Playback replaces any recording in progress; the stream and count are released once it
        ' returns.
        DocumentRecorderOn = False
        PlayDocument = PlayDocumentMem(Minx1, Maxx1, Miny1, Maxy1, fToDel, fIsSel)

        lDocumentCount = 0
        DocumentStream = Nothing
    End Function

    Public Sub FinishDocumentRecorder(ByRef mowi As Short, ByRef ap As Short)
        Dim lx As String
        Dim ffx As Short

        ' Writes whatever DocumentStream holds, so StartDocumentRecorder must have run first to
        ' create it.
        lx = DocumentFile(mowi, ap)
        ffx = CShort(FreeFile())
        FileOpen(ffx, lx, OpenMode.Binary)
        FilePutObject(ffx, lDocumentCount)
        DocumentStream.SaveData(ffx)
        Call LibFileIO.FileClose(ffx)
        DocumentRecorderOn = False
        lDocumentCount = 0
        DocumentStream = Nothing
    End Sub

    Public Function PlayDocumentMem(ByRef Minx1 As Single, ByRef Maxx1 As Single, ByRef Miny1 As Single, ByRef Maxy1 As Single, ByRef fToDel As Boolean, ByRef fIsSel As Boolean) As Boolean
        Dim lon As Integer
        Dim lx As String
        Dim x As Single, y As Single, kx As Integer
        Dim DrawX As Single, DrawY As Single
        Dim sx(,) As Single, FilesNumber As Integer, nHandle As Integer, ClrAttr As Short
        Dim cnt As Integer
        Dim drT As CyrazoFill_t, drX() As Single, drY() As Single, drBulg() As Single, drPax As Short, drAtr As Integer, drClr As Short, x1 As Single, x2 As Single, y1 As Single, y2 As Single
        Dim ap As Short, newcode As Short, aType As CyrazoShapeType, rPax As Short, lClr As Short, docClr As Short, drBrdClr As Short, ZoomNumber As Integer, pos As Integer
        Dim atr As Short
        Dim linedock() As String
        Dim cptZeroValue As Integer

        If lDocumentCount = 0 Then
            Exit Function
        End If
        ' Colour handling for lines matches PlayVectorTextMem: docClr in delete mode, drBrdClr in
        ' selection mode, otherwise the stored colour.
        Call prgGlobals.oModSxd(avIndex).GetCurrentGraphClretc(rPax, drBrdClr, lClr, ClrAttr, newcode, docClr)
        For cnt = 1 To lDocumentCount
            If DocumentStream.PopData(VB6.Format(cnt), lx) Then
                ap = LibMath.cvi(Mid(lx, 1, 2))
                lx = Mid(lx, 3, Len(lx) - 2)
                Select Case ap

                    Case 0   'Line
                        '--------------
                        Dim clr As Short

                        x1 = LibMath.cvs(Mid(lx, 1, 4))
                        y1 = LibMath.cvs(Mid(lx, 5, 4))
                        x2 = LibMath.cvs(Mid(lx, 9, 4))
                        y2 = LibMath.cvs(Mid(lx, 13, 4))

                        drPax = LibMath.cvi(Mid(lx, 17, 2))
                        clr = LibMath.cvi(Mid(lx, 19, 2))
                        atr = LibMath.cvi(Mid(lx, 21, 2))

                        If fToDel Then
                            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, docClr, clr, atr)
                        ElseIf fIsSel Then
                            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, drBrdClr, clr, atr)
                        Else
                            prgGlobals.oModSxd(avIndex).SxdLineEx(x1, y1, x2, y2, drPax, clr, atr)
                        End If

                    Case 1 ' Text
                        prgGlobals.oModSxd2(avIndex).ShowFastTextStr(lx, Minx1, Maxx1, Miny1, Maxy1, fIsSel, fToDel)
                    Case 2 ' Shape
                        Dim ap1 As Boolean = False
                        ' Shapes keep their decoded colours here; the delete and selection flags
                        ' are only passed on to mFillPolygon.
                        cptZeroValue = prgSxd4.GetShapeDataFromStr(lx, drT, drX, drY, drBulg, drPax, drClr, drAtr, atr, x1, y1, x2, y2, aType, ap1, nHandle)
                        If cptZeroValue > 0 Then

                            ' Shapes outside the window are skipped unless erase mode is on.
                            If prgSxd4.BoxClip(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, avIndex) Or prgGlobals.oModSxd(avIndex).GetEraseOn <> 0 Then
                                prgGlobals.oCyrazo(avIndex).mFillPolygon(drX, drY, cptZeroValue, drT, aType, drPax, drAtr, atr, fIsSel, fToDel, Nothing, linedock)
                            End If

                        End If

                    Case Else

                End Select
            End If
        Next
        ' True whenever the count was nonzero, even if nothing was drawn.
        Return True
    End Function

    '---- AVX
    Public Function PushDocumentLines(ByRef sx1 As Single, ByRef sy1 As Single, ByRef sx2 As Single, ByRef sy2 As Single, ByRef atr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short) As Boolean
        '-------------------------------------------------------------
        Dim sL As String
        ' Same 24-character line layout as PushVectorTextLines, so PlayDocumentMem decodes it at
        ' the same offsets.
        sL = LibMath.Mki(0S) ' 0: Line
        sL = sL & LibMath.FnMks4(sx1, sy1, sx2, sy2)
        sL = sL & LibMath.Mki(atr)

        sL = sL & LibMath.Mki(DrawPax)
        sL = sL & LibMath.Mki(DrawStyle)


        lDocumentCount = lDocumentCount + 1
        PushDocumentLines = DocumentStream.PushNewData(VB6.Format(lDocumentCount), sL)
    End Function
    Public Function PushDocumentText(ByRef sTextRec As String) As Boolean
        Dim sL As String
        ' Empty text stores nothing and returns False.
        If Len(sTextRec) Then
            sL = LibMath.Mki(1S) & sTextRec
            lDocumentCount = lDocumentCount + 1
            PushDocumentText = DocumentStream.PushNewData(VB6.Format(lDocumentCount), sL)
        End If
    End Function

    Public Function PushDocumentShape(ByRef DocumentX() As Single, ByRef DocumentY() As Single, ByRef nCount As Integer, ByRef DocumentT As CyrazoFill_t, ByRef DocumentType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef fIsSel As Boolean) As Boolean
        Dim sL As String
        Dim xw As Single, yw As Single, xh As Single, yh As Single
        Dim DocumentBulg(nCount) As Single

        ' Document Shape must be polyline/polygon
        ' 2: Shape to handle polygon miltivertex

        lDocumentCount = lDocumentCount + 1
        ' The counter has already been advanced, so an empty shape string leaves a key with no
        ' record, which playback skips.
        sL = prgSxd4.ShapeDataString(DocumentT, DocumentX, DocumentY, DocumentBulg, DocumentType)

        If Len(sL) Then
            sL = LibMath.Mki(2S) & sL
            ' Appends the vertex bounding box for the BoxClip test during playback, then the
            ' border colour, width, style and the selection character.
            prgGlobals.oMath(avIndex).VerticesBorder(DocumentX, DocumentY, xw, yw, xh, yh)
            sL = sL & LibMath.FnMks4(xw, yw, xh, yh)
            sL = sL & LibMath.Mki(shBrdClr)
            sL = sL & LibMath.Mkl(lBrdWidth)
            sL = sL & LibMath.Mki(shBrdStyle)
            If fIsSel Then
                sL = sL & LibMath.Chr(1)
            Else
                sL = sL & LibMath.Chr(0)
            End If
            PushDocumentShape = DocumentStream.PushNewData(VB6.Format(lDocumentCount), sL)
        Else
            PushDocumentShape = False
        End If
        sL = vbNullString

    End Function
    Public Sub KillShapeRecorder()
        ' Acts only when shapes were pushed. With a zero count, the arrays, capacity and stream
        ' set up by StartShapeRecorder stay in place, and ShapeRecorderOn is never changed here.
        If lShapeCount Then
            lShapeCount = 0
            lShapeMax = 0
            Erase lShapeZorder
            Erase sShapeProperies
            If ShapeStream IsNot Nothing Then
                ShapeStream = Nothing
            End If
        End If
    End Sub

    '------------------------------------------------------------------------
    Public Sub StartShapeRecorder()
        ShapeWasSelected = False
        ' Recording switches on only if the instance's ShapeZorderOn property is set. The arrays
        ' and stream are created either way, so PushShape always has somewhere to write.
        ShapeRecorderOn = prgGlobals.oProp(avIndex).ShapeZorderOn

        lShapeCount = 0
        ' Initial capacity 1000: rows 0 to 2 and columns 0 to 1000 are allocated, and slots from 1
        ' upward are used.
        lShapeMax = 1000

        ReDim lShapeZorder(2, lShapeMax)
        ReDim sShapeProperies(lShapeMax)
        ShapeStream = New cMemStream
        ShapeStream.NumericIndex = 1


    End Sub
    '----------------------------------------------------------------
    Public Sub FinishShapeRecorder()
        ShapeRecorderOn = False
        ' Plays before the arrays are released, because PlayAllShapes reads them; ShapeRecorderOn
        ' has already been cleared at this point.
        PlayAllShapes()
        lShapeCount = 0
        lShapeMax = 0
        Erase lShapeZorder
        Erase sShapeProperies
        ShapeStream = Nothing
    End Sub


    Public Function PlayAllShapes() As Boolean
        Dim c1 As Integer
        Dim nCount As Integer, lx As String, x As Single, y As Single
        Dim i As Integer, k As Integer, cyrazoHandle As Integer, cyrazoPrevHandle As Integer, cyrazoHandleType As Integer
        Dim z As Integer, lcaption As Single, kaxys(1) As Integer
        Dim i2 As Integer, sProp() As String, sKey As String

        Dim ShapeX() As Single, ShapeY() As Single, ShapeBulg() As Single
        Dim ShapeT As CyrazoFill_t, ShapeType As CyrazoShapeType
        Dim ClrPax As Short, ClrCrz As Short, ClrInk As Short, lxfont As Integer
        Dim z1 As Single, z2 As Single, lxr As Single, ltr As Single, lx1 As Single, ly1 As Single, u As Single, v As Single, rx As Integer, ry As Integer
        Dim nHandle As Integer
        Dim fLinksOn As Boolean
        Dim vect As Boolean
        Dim sL As String

        ' Nothing was pushed, so the function returns False and draws nothing.
        If lShapeCount = 0 Then
            Exit Function
        End If
        ' Clip

        On Error Resume Next

        ' Errors are suppressed from here on, so a failing record does not stop the rest. Both
        ' arrays are trimmed to the used count; three pushes, for example, shrink lShapeZorder to
        ' (2, 3).
        ReDim Preserve lShapeZorder(2, lShapeCount)
        ReDim Preserve sShapeProperies(lShapeCount)
        ' Any stored animation data is discarded before the redraw when the animation store
        ' reports items.
        If prgGlobals.oMemAnimation(avIndex).MaxItems Then
            prgGlobals.oMemAnimation(avIndex).DeleteAllData()
        End If
        ' A single shape needs no sort; otherwise the (push number, zOrder) columns 1 to
        ' lShapeCount are reordered by vbQuickSortLong2.
        If lShapeCount > 1 Then
            c1 = 1
            k = lShapeCount
            LibMath.vbQuickSortLong2(lShapeZorder, c1, k)
        End If
        For c1 = 1 To lShapeCount
            ' Row 1 still carries the push number after sorting, so it serves both as the stream
            ' key and as the index into sShapeProperies.
            cyrazoHandle = lShapeZorder(1, c1)
            If ShapeStream.PopData(VB6.Format(cyrazoHandle), sL) Then

                nCount = prgSxd4.GetShapeDataFromStr(sL, ShapeT, ShapeX, ShapeY, ShapeBulg, ClrPax, ClrInk, lxfont, ClrCrz, lx1, ly1, lxr, ltr, ShapeType, vect, nHandle)
                If nCount > 0 Then
                    ' In SVG mode, only the property strings accepted by modSVG.HasLink are
                    ' gathered into sProp, in their original order. For example, three properties
                    ' of which two pass give a two-element sProp, which then opens the link group.
                    If prgGlobals.oDim(avIndex).WriteToSVG Then
                        sProp = Nothing

                        '---------------------------------------------- Links
                        sKey = prgGlobals.oHandle(avIndex).oKeys.GetHandleKey(nHandle)
                        For i = 1 To LibGen.UboundStrX(sShapeProperies(cyrazoHandle))
                            lx = sShapeProperies(cyrazoHandle)(i)
                            If modSVG.HasLink(lx) Then

                                If sProp.Length = 0 Then
                                    ReDim sProp(0)
                                Else
                                    ReDim Preserve sProp(sProp.Length)
                                End If

                                sProp(sProp.Length - 1) = lx

                            End If

                        Next i

                        '---------------------------------------------- End links
                        fLinksOn = modSVG.pBeginSVGLinks(sProp, avIndex)
                    End If

                    ' Draws with the decoded colours, the handle key and the shape's properties.
                    ' The decoded vect flag sits where the other players pass fIsSel, and delete
                    ' mode is always False.
                    prgGlobals.oCyrazo(avIndex).mFillPolygon(ShapeX, ShapeY, nCount, ShapeT, ShapeType, ClrPax, lxfont, ClrCrz, vect, False, sKey, sShapeProperies(cyrazoHandle))

                    If prgGlobals.oDim(avIndex).WriteToSVG Then
                        ' SVG output converts ClrPax to its palette device colour, and any link
                        ' group opened above is closed after the shape.
                        k = prgGlobals.oProp(avIndex).GetPalColorHdc(ClrPax)
                        Call prgGlobals.oCyrazo(avIndex).oSVG.AddCyrazoShape(sKey, ShapeX, ShapeY, ShapeT, k, lxfont, ClrCrz, avIndex)
                        If fLinksOn Then
                            modSVG.pEndSVGLinks(avIndex)
                            fLinksOn = False
                        End If
                    End If

                End If
            End If

        Next c1

        If lShapeCount > 0 Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Unlike the document and vector-text pushers, this record has no type prefix and ends with
    ''' the shape handle as a long.
    ''' </summary>
    Public Function PushShape(ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef nCount As Integer, ByRef ShapeT As CyrazoFill_t, ByRef ShapeType As CyrazoShapeType, ByRef shBrdClr As Short, ByRef lBrdWidth As Integer, ByRef shBrdStyle As Short, ByRef fIsSel As Boolean, ByRef cyrazoHandle As Integer, ByVal sProp() As String) As Boolean
        Dim sL As String
        Dim xw As Single, yw As Single, xh As Single, yh As Single
        Dim ShapeBulg(nCount) As Single

        '------------- NO Document Shape must be polyline/polygon

        If Not (PauseRepainted) Then
            ' Marks that a shape was recorded, except while repaint tracking is paused.
            ShapeWasSelected = True
        End If


        lShapeCount = lShapeCount + 1
        ' Capacity rises by 1000 when the 1001st, 2001st and later shapes arrive, and existing
        ' columns are preserved.
        If lShapeCount > lShapeMax Then
            lShapeMax = lShapeMax + 1000
            ReDim Preserve lShapeZorder(2, lShapeMax)
            ReDim Preserve sShapeProperies(lShapeMax)
        End If
        ' Push number and z-order are stored side by side; the push number later serves as the
        ' stream key and as the index into sShapeProperies.
        lShapeZorder(1, lShapeCount) = lShapeCount
        lShapeZorder(2, lShapeCount) = ShapeT.zOrder
        sShapeProperies(lShapeCount) = sProp
        sL = prgSxd4.ShapeDataString(ShapeT, ShapeX, ShapeY, ShapeBulg, ShapeType)

        If Len(sL) Then

            sL = sL & LibMath.FnMks4(xw, yw, xh, yh)
            sL = sL & LibMath.Mki(shBrdClr)
            sL = sL & LibMath.Mki(shBrdClr)
            sL = sL & LibMath.Mkl(lBrdWidth)
            sL = sL & LibMath.Mki(shBrdStyle)
            If fIsSel Then
                sL = sL & LibMath.Chr(1)
            Else
                sL = sL & LibMath.Chr(0)
            End If
            sL = sL & LibMath.Mkl(cyrazoHandle)

            ' The key is the push number, matching row 1 of lShapeZorder for PlayAllShapes.
            PushShape = ShapeStream.PushNewData(VB6.Format(lShapeCount), sL)
        Else
            PushShape = False
        End If
        sL = vbNullString

    End Function

    Public Sub EraseRePaintedHandles()
        ' Clears the handle list and all counters, except while paused.
        If Not (PauseRepainted) Then
            Erase m_PaintedHandles
            m_PaintedMax = 0
            m_PaintedCnt = 0
            m_LastPaintedHandle = 0
            m_RepaintedHandle = 0
        End If
    End Sub

    Public Sub AddRepaintHandle(ByRef repHandle As Integer)

        Dim cpt As Integer


        If Not (PauseRepainted) Then

            ' Nothing is tracked while drawing into the zoom bitmap or printing.
            If prgGlobals.oBmpScreen(avIndex).oZoomBitmap.m_ZoomBitmap OrElse (prgGlobals.oDim(avIndex).IsPrinting Or prgGlobals.oCyrazo(avIndex).PrintDevice <> 0) Then
                Exit Sub
            End If

            ' Handle 0 is never stored. A handle equal to the last one added is also dropped, so
            ' the sequence 5, 5, 7, 5 stores 5, 7, 5.
            If repHandle = 0 Then
                Exit Sub
            End If

            If m_LastPaintedHandle = repHandle Then
                Exit Sub
            End If
            m_PaintedCnt = m_PaintedCnt + 1
            If m_PaintedCnt > m_PaintedMax Then
                ' When the count passes the bound, the bound rises by 10000. A result of exactly
                ' 10000 means the helper reported 0, and the array is then allocated without
                ' Preserve. The first handle, for example, gets slots 0 to 10000 and sets the
                ' bound to 10000.
                cpt = LibGen.UboundLngX(m_PaintedHandles)
                cpt = cpt + 10000
                If cpt = 10000 Then
                    ReDim m_PaintedHandles(cpt)
                Else
                    ReDim Preserve m_PaintedHandles(cpt)
                End If
                m_PaintedMax = cpt
            End If
            m_LastPaintedHandle = repHandle
            m_PaintedHandles(m_PaintedCnt) = repHandle
        End If

    End Sub


    Public Function GetDrawingRepainted(ByRef pHandles() As Integer) As Boolean

        ' While paused, the function returns False and leaves pHandles and all tracking state
        ' untouched.
        If Not (PauseRepainted) Then
            Dim gd As Boolean
            gd = fDrawingRepainted
            ' If the drawing was repainted, the array is trimmed to the used count and a copy is
            ' returned. Slot 0 is unused and slots 1 to the count hold the handles, so with no
            ' handles the caller gets a one-element array.
            If gd Then
                If m_PaintedCnt = 0 Then
                    ReDim m_PaintedHandles(0)
                Else
                    ReDim Preserve m_PaintedHandles(m_PaintedCnt)
                End If
                pHandles = CType(VB6.CopyArray(m_PaintedHandles), Integer())
            End If
            ' The list is cleared and the flag reset whether or not the flag was set. The reset
            ' goes through the setter, so with fNoPaintEvents on the flag keeps its old value.
            Call EraseRePaintedHandles()
            GetDrawingRepainted = gd
            fDrawingRepainted = False
        End If

    End Function

    Public Function GetCountry() As Short
        Dim act As Short
        ' Maps the language code to a country number from 1 to 5, and any unknown code falls back
        ' to 2 as for English: 39 gives 3, 44 gives 2.
        Select Case prgGlobals.oProp(avIndex).Language
            Case 30 ' Greek
                act = 1
            Case 1 ' English
                act = 2
            Case 39 ' Italian
                act = 3
            Case 33 ' French
                act = 4
            Case 49 ' Spanish
                act = 5

            Case Else
                act = 2
        End Select
        GetCountry = act
    End Function
    '-------------------------------------------------------------------------
    Public Function GetDrawingChange() As Boolean
        '------------------------------------------ Clear
        GetDrawingChange = DrawingChange
        ' Read-and-clear; a pending change also sets the Cyrazo command to Cancel_c.
        DrawingChange = False
        If GetDrawingChange Then
            prgGlobals.oCyrazo(avIndex).Command = CyrazoCommand.Cancel_c
        End If
    End Function
    Public Function GetDrawHandleClr(ByRef DrawClr As Short) As Short
        ' A ShowClr of -1 lets the caller's colour through, and any other value overrides it. The
        ' constructor sets 0, so 0 is returned until ShowClr is set to -1.
        If ShowClr = -1 Then
            GetDrawHandleClr = DrawClr
        Else
            GetDrawHandleClr = ShowClr
        End If
    End Function
    Public Function OsnapOrIntersecOn() As Boolean
        Dim CyrazoSta As CyrazoStatus_t
        prgGlobals.oModSxd(avIndex).GetCyrazoStatus(CyrazoSta)
        ' True if either intersection or object snap is active in the current status; otherwise
        ' the default False.
        If CyrazoSta.intersecon <> 0 Or CyrazoSta.OsnapOn <> 0 Then
            OsnapOrIntersecOn = True
        End If
    End Function
    Public Sub CancelSelectPoints()
        ' Resets through the global oDim entry for avIndex rather than through this instance
        ' directly.
        prgGlobals.oDim(avIndex).SelectPoints = False
        prgGlobals.oDim(avIndex).PointsToSelect = 0
        prgGlobals.oDim(avIndex).SelectPointsId = vbNullString
    End Sub
    Public Function SelectForHideOn() As Boolean
        '-------------------------------------------
        Dim CyrazoSta As CyrazoStatus_t
        prgGlobals.oModSxd(avIndex).GetCyrazoStatus(CyrazoSta)
        ' The first matching branch wins, and no match returns False. For example, SelectStay
        ' False with selecton 0 returns False even when zoom, intersection, line and snap are all
        ' off, because that branch is tested before the third.
        If CyrazoSta.SelectVertices = 1 And CyrazoSta.lineon = 2 Then
            ' Vertices BreakLines Hide
            SelectForHideOn = True
        ElseIf prgGlobals.oProp(avIndex).SelectStay = False And CyrazoSta.selecton = 0 Then
            SelectForHideOn = False
        ElseIf (CyrazoSta.selecton = 2 Or CyrazoSta.selecton = 0) And (CyrazoSta.zoomon = 0) And (CyrazoSta.intersecon = 0) And (CyrazoSta.lineon = 0) And (CyrazoSta.OsnapOn = 0) Then
            SelectForHideOn = True
        End If
    End Function

    '------------------------------------------------------------------
    Public Sub UndoRec_Delete()

        m_UndoRec = vbNullString

    End Sub

    Public Sub UndoRec_Add()

        ' Passes the saved undo text and the last record string from oModSxd to MakeExplodeStr.
        ' The text stays in this instance until UndoRec_Delete empties it.
        prgGlobals.oModSxd1(avIndex).MakeExplodeStr(m_UndoRec, prgGlobals.oModSxd(avIndex).GetLastRecStr())

    End Sub

    Public Function UndoRec_Get() As String

        UndoRec_Get = m_UndoRec

    End Function

    ''' <summary>
    ''' Binds the instance to the current prgGlobals.o_index and sets defaults: fast lines,
    ''' in-memory fast drawing and bitmap drawing on, item type Any_i, and the selection colour from
    ''' the constant.
    ''' </summary>
    Sub New()
        '-----------------------------------------------------------------------
        avIndex = prgGlobals.o_index
        m_StopTimerOn = False
        m_StopMouseOn = False
        m_PushRedoStr = vbNullString
        m_AutoActionOn = False
        m_RePaintOn = False
        m_fHandlesJob = False
        m_DrawVersion = 0
        m_sMySets = vbNullString
        m_fScrollchange = False
        m_GetHandles = False
        m_CntHandles = False
        m_NewHandles = False
        m_UserHandles = False
        m_fZmAllChange = False
        m_ResetOn = False
        m_GetProperty = False
        m_GetAttr = False
        m_SetProperty = False
        m_fExitAction = False
        m_GetAvxHandles = 0
        m_GetAvxHandlesType = 0
        m_fError = False
        m_Properties_On = False
        m_sDirOpt = vbNullString
        m_sWorkDir = vbNullString
        m_sDataDir = vbNullString
        m_sLibDir = vbNullString
        m_sComDir = vbNullString
        m_sCyrazoFile = vbNullString
        m_MouseType = 0
        m_MousePress = 0
        m_LastSelectHandle = 0
        m_TransformStay = False
        m_GetSelectBorder = False
        m_GetClipHandles = False
        m_RedrawHandles = False
        m_DrawingChange = False
        m_ShowClr = 0
        m_ItemType = CyrazoItemType.Any_i
        m_IsChanged = False
        m_UndoRec = vbNullString
        m_FastLinesOn = True
        m_FastInMemory = True
        m_DrawingBMPOn = True
        m_UndoPause = False
        m_SelectionColorOn = False
        m_SelectionRGBColor = D_SelectionRGBColor
        ' Assigned through the property, so the application folder is normalized and passed to
        ' MakeDirectory; the other directories stay empty until they are set.
        sLibDir = My.Application.Info.DirectoryPath
    End Sub

End Class

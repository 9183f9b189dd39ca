' Public entry points on the Cyrazo user control for coordinate entry, importing and exporting
' files, text and curve geometry, copying outlines, regenerating the view and embedded controls.
' Most methods call SetIndex first, then return a default unless fStart (and usually Enabled) is
' True, and hand the real work to helper objects such as oDirectC, oCyrazoC, oHandleC,
' oBmpScreenC, oAvControlsC and oDimC. The add and copy methods wrap their work in BeforeAdd and
' AfterAdd. They work out the new item handles from how far oHandleC.Handle grew, and return them
' in a 1-based array. Embedded controls are found by parent handle and index, and some calls build
' a missing one from a shape. The controls zoom bitmap is cleared before a change and regenerated
' after it. The file ends with demo-mode, serial-number and program-identity helpers, and
' EventArgs classes whose public fields carry handler results such as fCancel.
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports Cyrazo.avMath
Imports Cyrazo.DB
Imports System.Reflection
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

#Region "PUBLIC method"
#Region "Control Methods"

    ''' <summary>
    ''' Returns True only when the control is started, enabled, GetCyrazoStatus succeeds, and at
    ''' least one of its two Short outputs is nonzero. Only then are x, y and z written to oDirectC
    ''' and its SetCoordinate flag raised. In every other case oDirectC is left alone and the result
    ''' stays False. The ByRef arguments are read but never changed here.
    ''' </summary>
    Public Function SetCoordinate(ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
        Dim lWDummy As Short 'units
        Dim lHDummy As Short

        ' As in the other public entry points here, SetIndex runs before any state is read or any
        ' guard is tested.
        SetIndex()

        'initialize
        SetCoordinate = False

        If fStart = True Then
            If Enabled = True Then

                'if InSketch or InBlock mode okay
                If GetCyrazoStatus(0, 0, 0, 0, 0, 0, 0, lWDummy, 0, 0, 0, 0, 0, 0, 0, lHDummy) = True Then
                    ' The two Short values come from the 8th and 16th output arguments of
                    ' GetCyrazoStatus. If both are zero, nothing is written even though the status
                    ' call itself succeeded.
                    If lWDummy <> 0 Or lHDummy <> 0 Then
                        '*
                        '* Set X, Y, Z
                        '*

                        oDirectC.Direct_X = x
                        oDirectC.Direct_Y = y
                        oDirectC.Direct_Z = z
                        ' The flag is raised only after all three coordinates are stored on
                        ' oDirectC.
                        oDirectC.SetCoordinate = True
                        SetCoordinate = True
                    End If
                End If
            End If
        End If 'fstart

    End Function

#End Region

#Region "File Methods"
    ''' <summary>
    ''' Short form that forwards zOrder 0, no user properties and layer -1 to the full overload, and
    ''' returns its result unchanged.
    ''' </summary>
    Public Function Add_AVI( _
    ByRef sAVIFile As String, _
    ByVal xMin As Single, _
    ByVal yMin As Single, _
    ByVal xMax As Single, _
    ByVal yMax As Single) As Integer


        Dim iDummyLayer As Integer = 0
        Dim vItemProperties As Object = Nothing
        Dim iDummyLayer1 As Short = -1

        Add_AVI = Add_AVI(sAVIFile, xMin, yMin, xMax, yMax, iDummyLayer, vItemProperties, iDummyLayer1)

    End Function

    ''' <summary>
    ''' Returns whatever Add_Picture returns for the new picture shape. It returns 0 when the
    ''' control is not started, is disabled, or IsFile rejects the path. The file is placed in a
    ''' one-entry file list and added with the final argument 8. zOrder and iLayer are passed ByRef
    ''' straight through to Add_Picture.
    ''' </summary>
    Public Function Add_AVI( _
    ByRef sAVIFile As String, _
    ByVal xMin As Single, _
    ByVal yMin As Single, _
    ByVal xMax As Single, _
    ByVal yMax As Single, _
    ByRef zOrder As Integer, _
    ByRef vItemProperties As Object, _
    ByRef iLayer As Short) As Integer

        Dim sDummyFiles() As String
        Dim vItemUserPropertiesArray() As String

        SetIndex()

        'initialize
        Add_AVI = 0

        If fStart = True Then
            If Enabled = True Then

                ' No picture is added and zoom files are not erased when the path fails IsFile.
                If IsFile(sAVIFile) = True Then

                    '*
                    '* If Item Properties Are Supplied
                    '*
                    If IsNothing(vItemProperties) = False Then
                        ' Only a String array passes this test, because VarType of a String() is
                        ' vbArray + vbString (8192 + 8 = 8200). An Object array or a Single array
                        ' fails it, so its properties are dropped silently and the unset array is
                        ' handed on to Add_Picture.
                        If VarType(vItemProperties) = vbArray + vbString Then
                            vItemUserPropertiesArray = vItemProperties
                        End If
                    End If

                    ' Cached zoom files are erased here, before the picture is added rather than
                    ' after it.
                    EraseZoomFiles()

                    '*
                    '* AVI file is put in slot 1
                    '*
                    ReDim sDummyFiles(1)
                    ' ReDim sDummyFiles(1) gives the indexes 0 and 1, and only index 1 is filled.
                    ' This matches the 1-based slot convention used across this file, as with
                    ' alHandles(1) and avItemTypeArray(1).
                    sDummyFiles(1) = sAVIFile

                    '*
                    '* Add AVI file as a shape
                    '*
                    Add_AVI = Add_Picture(sDummyFiles, xMin, yMin, xMax, yMax, zOrder, vItemUserPropertiesArray, iLayer, 8)

                End If


            End If
        End If

    End Function
#End Region

#Region "FONT methods"
    ''' <summary>
    ''' Returns the count from GetTextVectorsAPI, which fills x1, y1, x2 and y2, or 0 on any early
    ''' exit. Unlike most methods here it checks fStart but not Enabled.
    ''' </summary>
    Public Function GetTextVectors(ByRef sText As String, ByRef sFontName As String, ByRef TextScale As Single, _
        ByRef fBold As Boolean, ByRef fItalic As Boolean, _
        ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single) As Integer
        Dim vText As Single

        SetIndex()

        GetTextVectors = 0

        If fStart = True Then
            ' Len returns 0 for a Nothing string in Visual Basic, so null text exits here too, as
            ' does a scale of zero or below.
            If Len(sText) = 0 Or TextScale <= 0 Then
                Exit Function
            Else
                vText = GetCyrazoProperty(CyrazoProp.TextInitHeight_p)
                ' The height passed on is the scale times the TextInitHeight property times 0.6.
                ' For example, TextScale 2 with an initial height of 10 gives 2 × 10 × 0.6 = 12.
                Dim disin As Single = TextScale * vText * 0.6
                ' TextScale is already known to be positive here, so this exit only fires when the
                ' TextInitHeight property is zero or negative.
                If disin <= 0 Then Exit Function
                Dim fbol As Boolean
                Dim fital As Boolean
                ' fBold and fItalic are passed as the caller gave them. fbol and fital are fresh
                ' locals that start as False and are passed as separate arguments.
                GetTextVectors = GetTextVectorsAPI(sText, sFontName, disin, fBold, fItalic, _
                                                        fbol, fital, x1, y1, x2, y2, avIndex)
            End If

        End If

    End Function
#End Region

#Region "Copy Methods"
    ''' <summary>
    ''' Convenience overload that drops the handles of the created items.
    ''' </summary>
    Public Function CopyInside(ByRef avMyHandles() As Integer, ByRef Offset As Single) As Boolean
        Dim vRetHandles As Object = Nothing
        CopyInside = CopyInside(avMyHandles, Offset, vRetHandles)
    End Function
    ''' <summary>
    ''' Creates the polygon through CreateInOutLinePolygon with mode 1 (CopyOutside uses mode 2).
    ''' The result is that call's return value, forced to True whenever the handle counter grew.
    ''' vRetHandles receives the new handles only in that case.
    ''' </summary>
    Public Function CopyInside(ByRef avMyHandles() As Integer, ByRef Offset As Single, ByRef vRetHandles As Object) As Boolean
        Dim x As Integer
        Dim vTmp As Integer
        Dim vTmp1() As Integer

        SetIndex()

        'initialize
        CopyInside = False

        If fStart = True Then
            If Enabled = True Then

                ' BeforeAdd and AfterAdd bracket the creation on every path that gets past the
                ' guards, whether or not anything is created.
                BeforeAdd()

                ' Snapshot of the handle counter. Any rise after the call is read as items this
                ' call created.
                vTmp = oHandleC.Handle

                CopyInside = oCyrazoC.CreateInOutLinePolygon(avMyHandles, 1, Offset)

                x = oHandleC.Handle
                ' Worked example: vTmp 10 and x 13 give vTmp1 bounds 0..3. The loop runs y = 3, 2,
                ' 1 with ii = 1, 2, 3, storing vTmp1(3)=13, vTmp1(2)=12 and vTmp1(1)=11. Index 0
                ' stays 0, so the new handles sit in ascending order from index 1. This assumes
                ' the new handles are consecutive up to the counter.
                If x > vTmp Then
                    ReDim vTmp1(x - vTmp)
                    Dim ii As Integer
                    ii = 0
                    For y As Integer = x - vTmp To 1 Step -1
                        ii += 1
                        vTmp1(y) = x - ii + 1
                    Next
                    ' Overrides a False from CreateInOutLinePolygon whenever new handles were
                    ' allocated.
                    CopyInside = True
                    ' vRetHandles is assigned only here. When nothing was created, whatever the
                    ' caller passed in, such as Nothing, is left as it was.
                    vRetHandles = VB6.CopyArray(vTmp1)
                End If

                AfterAdd()


            End If
        End If

    End Function

    ''' <summary>
    ''' Convenience overload that drops the handles of the created items.
    ''' </summary>
    Public Function CopyOutside(ByRef avMyHandles() As Integer, ByRef Offset As Single) As Boolean
        Dim dummy As Object = Nothing
        CopyOutside = CopyOutside(avMyHandles, Offset, dummy)
    End Function

    ''' <summary>
    ''' Mirrors CopyInside but passes mode 2 to CreateInOutLinePolygon. The return rules, the handle
    ''' snapshot and the 1-based handle array are the same.
    ''' </summary>
    Public Function CopyOutside(ByRef avMyHandles() As Integer, ByRef Offset As Single, ByRef vRetHandles As Object) As Boolean
        Dim x As Integer
        Dim vTmp As Integer
        Dim vTmp1() As Integer

        SetIndex()

        'initialize
        CopyOutside = False

        If fStart = True Then
            If Enabled = True Then

                BeforeAdd()

                vTmp = oHandleC.Handle

                CopyOutside = oCyrazoC.CreateInOutLinePolygon(avMyHandles, 2, Offset)

                x = oHandleC.Handle
                ' Same derivation as in CopyInside: a counter rise from 20 to 22 yields
                ' vTmp1(1)=21 and vTmp1(2)=22.
                If x > vTmp Then
                    ReDim vTmp1(x - vTmp)
                    Dim ii As Integer
                    ii = 0
                    For y As Integer = x - vTmp To 1 Step -1
                        ii += 1
                        vTmp1(y) = x - ii + 1
                    Next
                    CopyOutside = True
                    vRetHandles = VB6.CopyArray(vTmp1)

                End If
                AfterAdd()
            End If
        End If

    End Function
#End Region

    ''' <summary>
    ''' Returns the number of segments, with start points in x1, y1, z1 and end points in x2, y2,
    ''' z2. It returns 0 when the handle is 0, GetProperties fails, the item is not a curve, or
    ''' GetCurveXYZ yields nothing.
    ''' </summary>
    Public Function GetCurveLines( _
        ByRef hCurve As Integer, _
        ByRef x1() As Single, _
        ByRef y1() As Single, _
        ByRef z1() As Single, _
        ByRef x2() As Single, _
        ByRef y2() As Single, _
        ByRef z2() As Single) As Integer

        Dim Curve() As Single
        Dim lCnt As Integer

        SetIndex()

        GetCurveLines = 0

        If fStart = True Then
            If Enabled = True Then
                ' A handle of 0 is treated as no item and returns 0 without a lookup.
                If hCurve <> 0 Then
                    Dim alHandles(1) As Integer
                    Dim avItemTypeArray() As CyrazoItemType = Nothing
                    Dim vItemPropertiesArray() As Object = Nothing
                    Dim vItemUserPropertiesArray() As Object = Nothing


                    ' One handle is queried, placed in slot 1 of an array with bounds 0..1.
                    alHandles(1) = hCurve



                    ' GetProperties fills the type, property and user-property arrays in the same
                    ' 1-based slots as the handle array.
                    If GetProperties(alHandles, avItemTypeArray, vItemPropertiesArray, vItemUserPropertiesArray) = True Then
                        ' Only slot 1 is checked, since exactly one handle was requested.
                        If avItemTypeArray(1) = CyrazoItemType.Curve_i Then

                            '*
                            '* GetProperties returns the exact Size of the array
                            '*
                            Curve = vItemUserPropertiesArray(1)

                            ' The curve's user-property data is turned into a string by
                            ' CreateCurveStr, and GetCurveXYZ expands it into the six output
                            ' arrays.
                            lCnt = GetCurveXYZ( _
                                                CreateCurveStr(Curve), _
                                                x1, y1, z1, x2, y2, z2, avIndex)

                            ' On success, index 0 of every output array is set to 0, so callers
                            ' read segments from index 1 up to lCnt.
                            If lCnt > 0 Then
                                x1(0) = 0
                                y1(0) = 0
                                z1(0) = 0
                                x2(0) = 0
                                y2(0) = 0
                                z2(0) = 0
                                GetCurveLines = lCnt
                            End If

                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Uses oDimC.BitmapHandle as a request flag. It is set to the item's handle and the item is
    ''' redrawn. If the redraw leaves the flag at 0, the width, height and pixels held on oDimC are
    ''' handed back and True is returned. Otherwise the result is False and the outputs are
    ''' untouched.
    ''' </summary>
    Public Function GetShapePicturePixels _
        (ByRef avHandle As Integer, ByRef lWidth As Integer, _
         ByRef lHeight As Integer, ByRef RGBPixels(,) As Integer) _
         As Boolean

        Dim alHandles(1) As Integer

        SetIndex()
        GetShapePicturePixels = False
        If fStart = True Then
            If Enabled = True Then
                If avHandle <> 0 Then

                    ' The request flag must be set before RedrawItems, because the redraw is what
                    ' can clear it.
                    oDimC.BitmapHandle = avHandle
                    alHandles(1) = avHandle

                    If RedrawItems(alHandles) = True Then

                        ' A flag still nonzero after the redraw means no bitmap was captured for
                        ' this handle.
                        If oDimC.BitmapHandle = 0 Then
                            lWidth = oDimC.BitmapWidth
                            lHeight = oDimC.BitmapHeight
                            ReDim RGBPixels(lWidth, lHeight)
                            RGBPixels = oDimC.BitmapPix
                            GetShapePicturePixels = True
                        End If
                    End If

                    ' The flag is reset after every attempt, whatever the outcome.
                    oDimC.BitmapHandle = 0

                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' This method does not check fStart or Enabled. It only reads the current zoom bounds and
    ''' converts them.
    ''' </summary>
    Public Function CurrentZoomPercentage() As Single
        Dim x1, y1, x2, y2 As Single

        SetIndex()
        oModSxdC.GetZoomBounds(x1, y1, x2, y2)
        ' GetZoomBounds returns values in the order x1, y1, x2, y2, but ZoomPercent takes them as
        ' x1, x2, y1, y2.
        CurrentZoomPercentage = oBmpScreenC.ZoomPercent(x1, x2, y1, y2)

    End Function

    ''' <summary>
    ''' Full refresh. It clears the controls zoom bitmap and the zoom files, then redraws the back
    ''' bitmap or runs the Redraw command, and finally clears the attributes-changed flag on oDimC.
    ''' </summary>
    Public Sub Regen()

        SetIndex()

        If fStart = True Then


            ' The controls zoom bitmap is cleared before any redraw, so the redraw starts without
            ' the old control image.
            oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()

            'clear out bitmap files
            EraseZoomFiles()

            ' Back-bitmap drawing regenerates through oBmpScreenC; otherwise the Redraw command is
            ' sent instead.
            If oPropC.BackBitmapDrawingOn = True Then
                oBmpScreenC.Regen()
            Else
                ExecCommand(CyrazoCommand.Redraw_c)
            End If
            ' Reset only after the regeneration has been started, and only when fStart is True.
            oDimC.m_AttributesWereChanged = False

        End If

    End Sub

    ''' <summary>
    ''' Like Regen, but scoped to the controls zoom bitmap, and it clears
    ''' oAvControlsC.m_RefreshControls instead of the attributes flag.
    ''' </summary>
    Public Sub RegenControlsZoomBitmap()
        Dim bOk As Boolean

        SetIndex()

        If fStart = True Then


            oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()

            'clear out bitmap files
            EraseZoomFiles()

            ' bOk stays False unless back-bitmap drawing is on and the regeneration reports
            ' success.
            If oPropC.BackBitmapDrawingOn = True Then
                bOk = oBmpScreenC.RegenControlsZoomBitmap()
            End If

            ' The Redraw command is the fallback for both cases: back-bitmap drawing off, or the
            ' controls regeneration failing.
            If bOk = False Then
                ExecCommand(CyrazoCommand.Redraw_c)
            End If
            ' Cleared on every started path, whether the controls bitmap was regenerated or the
            ' full Redraw ran.
            oAvControlsC.m_RefreshControls = False
        End If

    End Sub
#Region "CyrazoControlStart"
    ''' <summary>
    ''' Refreshes one embedded control through oAvControlsC and returns its result. It returns False
    ''' at once when not started or while a control event is in progress, and does not check
    ''' Enabled.
    ''' </summary>
    Public Function CyrazoControlRefresh(ByRef ParentHandle As Integer, ByRef Index As Integer) As Boolean
        SetIndex()
        CyrazoControlRefresh = False
        If fStart = False Then
            Exit Function
        End If

        ' While bControlEventOn is True the refresh is skipped entirely, and the bitmap is neither
        ' cleared nor regenerated.
        If bControlEventOn = True Then Exit Function

        oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()

        CyrazoControlRefresh = oAvControlsC.CyrazoControlRefresh(ParentHandle, Index)

        ' Regeneration runs after the refresh whatever that refresh returned.
        RegenControlsZoomBitmap()
    End Function

    ''' <summary>
    ''' Refreshes every embedded control and returns oAvControlsC's result. The control that had
    ''' focus is hidden first and focused again afterwards.
    ''' </summary>
    Public Function CyrazoControlRefreshAll() As Boolean
        Dim vHandle As Integer
        Dim vIndex As Integer

        SetIndex()
        CyrazoControlRefreshAll = False

        If fStart = False Then
            Exit Function
        End If

        ' The skip applies only during a control event whose current control is a TextBox or
        ' ComboBox. For other control types the full refresh still runs during an event.
        If bControlEventOn = True And (oAvControlsC.CurrentCyrazoControlType = CyrazoControlType.TextBox Or _
            oAvControlsC.CurrentCyrazoControlType = CyrazoControlType.ComboBox) Then
            Exit Function
        End If

        oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()

        ' The current control's parent handle and index are read before it is hidden. A parent
        ' handle of 0 means no control is showing, so none is hidden or restored.
        vHandle = oAvControlsC.CurrentCyrazoControlParentHandle
        vIndex = oAvControlsC.CurrentCyrazoControlIndex
        If vHandle <> 0 Then HideCyrazoControl()


        CyrazoControlRefreshAll = oAvControlsC.CyrazoControlRefreshAll()

        If vHandle <> 0 Then
            ' Focus goes back to the same parent and index through CyrazoControlSetFocus, which
            ' shows the control again.
            CyrazoControlSetFocus(vHandle, vIndex)
        End If

        RegenControlsZoomBitmap()
    End Function

    ''' <summary>
    ''' Returns the count from oAvControlsC, which fills ShapeX and ShapeY, or 0 when not started or
    ''' when no control exists or can be built for this parent and index.
    ''' </summary>
    Public Function CyrazoControlGetShape( _
           ByRef ParentHandle As Integer, _
           ByRef Index As Integer, _
                   ByRef ShapeX() As Single, _
                   ByRef ShapeY() As Single) As Integer

        SetIndex()
        CyrazoControlGetShape = 0

        If fStart = False Then
            Exit Function
        End If

        ' ExistCyrazoControl may build the control from the parent shape before the shape is read.
        If ExistCyrazoControl(ParentHandle, Index) = True Then
            CyrazoControlGetShape = oAvControlsC.CyrazoControlGetShape(ParentHandle, Index, ShapeX, ShapeY)
        End If
    End Function

    ''' <summary>
    ''' Returns True when oAvControlsC already holds a control for this parent handle and index.
    ''' Otherwise it tries to build one from the parent item, which must be a Shape_i whose vertices
    ''' decode, whose fill type is 9, and which has more than 2 vertices. Any failed condition
    ''' leaves the default False.
    ''' </summary>
    Private Function ExistCyrazoControl(ByRef ParentHandle As Integer, ByRef Index As Integer) As Boolean
        Dim lCntr As Integer

        '' Check if the control is on the screen.

        Dim vItemProperties() As Object
        Dim vItemUserProperties() As Object
        Dim avItemTypeArray() As CyrazoItemType

        ' A nonzero counter means the control is already registered, so no attribute or property
        ' lookup is done.
        lCntr = oAvControlsC.ControlCntByHandle(ParentHandle, Index)
        If lCntr <> 0 Then
            ExistCyrazoControl = True
            Exit Function
        End If

        '*
        '* Otherwise add the control
        '*
        Dim alHandles(1) As Integer
        ' The parent shape is looked up in slot 1, as with the other single-handle queries in this
        ' file.
        alHandles(1) = ParentHandle

        'make sure attribute memory is loaded
        Dim alItemTypes() As CyrazoItemType
        Dim alLayers() As Short
        Dim alSelectStatus() As Short
        Dim alPlotStatus() As Short
        Dim alHardAttach() As Short
        Dim alLineWeight() As Single
        Dim alColor() As Single


        '*
        '* Get Layer
        '*
        GetAttributes(alHandles, alItemTypes, alLayers, alSelectStatus, alPlotStatus, alHardAttach, alLineWeight, alColor)

        ' The layer, select status and plot status that GetAttributes put in slot 1 are passed on
        ' to AddCyrazoControl below.
        If GetProperties(alHandles, avItemTypeArray, vItemProperties, vItemUserProperties) = True Then
            If avItemTypeArray(1) = CyrazoItemType.Shape_i Then

                '*
                '* GetProperties returns the exact Size of the array
                '*
                Dim av As New avMath.cCyrazoMath

                Dim bIsClosed As Boolean = False
                ' The shape's vertex data is the first user-property entry. GetCyrazoShapeVertices
                ' splits it into X, Y and V arrays.
                Dim ShapeVertices() As Single = vItemUserProperties(1)
                Dim ShapeX() As Single
                Dim ShapeY() As Single
                Dim ShapeV() As Single
                ' The ShapeV output is not used after this call.
                If av.GetCyrazoShapeVertices(ShapeVertices, ShapeX, ShapeY, ShapeV, True) = True Then
                    Dim fType As Byte
                    Dim lDummy As Integer
                    Dim iForeColor As Short
                    Dim iBackColor As Short
                    Dim sPattern As String
                    Dim zOrder As Integer
                    Dim lFlags As Integer
                    GetShapeFill(ParentHandle, fType, lDummy, iForeColor, iBackColor, sPattern, zOrder, lFlags)

                    ' Only fill type 9 is turned into a control. Any other fill type returns False
                    ' without adding anything.
                    If fType = 9 Then
                        Dim Fill As CyrazoFill_t
                        Dim ShapeType As CyrazoShapeType
                        Dim lCx As Integer
                        Dim sv, sy, ss, sh As Single

                        ' Fill.lHatchIndex carries the control index into AddCyrazoControl.
                        Fill.lFlags = ParentHandle
                        Fill.lHatchIndex = Index

                        '*
                        '* Remove last 2 points as they represent the AVI bitmap dimensions
                        '*
                        lCx = UboundSngX(ShapeX)
                        ' The last two vertices are taken off and passed separately. For example,
                        ' with an upper bound of 5, vertex 4 gives ss and sv, vertex 5 gives sh
                        ' and sy, both arrays shrink to bound 3, and lCx becomes 3. With an upper
                        ' bound of 2 or less nothing is added.
                        If lCx > 2 Then
                            ss = ShapeX(UboundSngX(ShapeX) - 1)
                            sv = ShapeY(UboundSngX(ShapeX) - 1)
                            sh = ShapeX(UboundSngX(ShapeX))
                            sy = ShapeY(UboundSngX(ShapeX))
                            lCx = lCx - 2
                            ReDim Preserve ShapeX(UboundSngX(ShapeX) - 2)
                            ReDim Preserve ShapeY(UboundSngX(ShapeY) - 2)
                            Fill.iType = fType
                            Fill.iInForeColor = iForeColor
                            Fill.iInBackColor = iBackColor
                            Fill.sPattern = sPattern
                            Fill.zOrder = zOrder
                            Fill.lFlags = lFlags
                            ShapeType = CyrazoShapeType.Any_s

                            ' The recorder flag is forced on only for the add, then set back to
                            ' its earlier value.
                            Dim vC As Boolean = oDimC.ControlRecorderOn
                            oDimC.ControlRecorderOn = True
                            ' The four values taken from the removed vertices go in as the last
                            ' arguments, in the order sh, sy, ss, sv. bIsClosed is always False
                            ' here.
                            oAvControlsC.AddCyrazoControl(ShapeX, ShapeY, lCx, _
                                                        Fill, ShapeType, alLayers(1), CInt(alSelectStatus(1)), alPlotStatus(1), bIsClosed, sh, sy, ss, sv)
                            oDimC.ControlRecorderOn = vC

                            ExistCyrazoControl = True
                        End If

                    End If
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Shows and focuses an existing control and returns True, or returns False when not started or
    ''' when CanFocus refuses. Unlike GetData and SetData, it never builds a missing control.
    ''' </summary>
    Public Function CyrazoControlSetFocus(ByRef ParentHandle As Integer, ByRef Index As Integer) As Boolean
        Dim lType As CyrazoControlType
        Dim lx1 As String
        Dim lx2 As String
        Dim lCntr As Integer
        Dim vStatus As CyrazoControlStatus

        SetIndex()
        CyrazoControlSetFocus = False

        If fStart = False Then
            Exit Function
        End If

        ' The counter from ControlCntByHandle selects the entry whose type and two strings
        ' GetControl returns for ShowCyrazoControl.
        If oAvControlsC.CanFocus(ParentHandle, Index) = True Then
            lCntr = oAvControlsC.ControlCntByHandle(ParentHandle, Index)
            '*
            '*  Put the Control on the Screen
            '*
            oAvControlsC.GetControl(lCntr, lType, ParentHandle, Index, lx1, lx2, vStatus)
            ShowCyrazoControl(lCntr, lType, ParentHandle, Index, lx1, lx2)
            CyrazoControlSetFocus = True
        End If
    End Function

    ''' <summary>
    ''' Returns the control's data string. It returns Nothing, the default String result, when not
    ''' started or when no control exists or can be built.
    ''' </summary>
    Public Function CyrazoControlGetData(ByRef ParentHandle As Integer, ByRef Index As Integer) As String
        SetIndex()

        If fStart = False Then
            Exit Function
        End If

        '*
        '* Check if Control is Already There
        '*
        If ExistCyrazoControl(ParentHandle, Index) = True Then
            ' Reads through oAvControlsC only after the control is known to exist or has just been
            ' built.
            CyrazoControlGetData = oAvControlsC.CyrazoControlGetData(ParentHandle, Index)
        End If

    End Function

    ''' <summary>
    ''' Returns oAvControlsC's result, or False when not started or when no control exists or can be
    ''' built.
    ''' </summary>
    Public Function CyrazoControlSetData(ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sData As String) As Boolean
        SetIndex()
        CyrazoControlSetData = False

        If fStart = False Then
            Exit Function
        End If

        '*
        '* Check if Control is Already There
        '*
        If ExistCyrazoControl(ParentHandle, Index) = True Then
            ' Clearing before the change and regenerating after it makes the new data show in the
            ' controls zoom bitmap.
            oBmpScreenC.oZoomBitmap.ClearControlsZoomBitmap()
            CyrazoControlSetData = oAvControlsC.CyrazoControlSetData(ParentHandle, Index, sData)
            RegenControlsZoomBitmap()
        End If

    End Function

    ''' <summary>
    ''' The arrays are passed ByRef, so the arrays the callee sizes and fills reach the caller.
    ''' </summary>
    Public Function CyrazoControlGetAllControls(ByRef ParentHandle() As Integer, ByRef Index() As Integer, _
                              ByRef sName() As String, ByRef sTag() As String, _
                              ByRef sData() As String) As Integer
        ' Returns the count that oAvControlsC reports, or 0 when not started. It only lists
        ' controls oAvControlsC already holds and builds none.
        SetIndex()
        CyrazoControlGetAllControls = 0

        If fStart = False Then
            Exit Function
        End If

        CyrazoControlGetAllControls = _
           oAvControlsC.CyrazoControlGetAllControls(ParentHandle, _
                              Index, _
                              sName, sTag, sData)

    End Function


#End Region


#Region "DXF/DWG"
    ''' <summary>
    ''' The form whose key events are currently hooked. It is kept so those handlers can be removed
    ''' from the same form later.
    ''' </summary>
    Private m_KeyParentForm As Form

    ''' <summary>
    ''' The old form's handlers are removed before the new parent is examined, so moving the control
    ''' between forms never leaves two subscriptions. Hooks are added only when the direct parent is
    ''' a Form. A control placed inside a panel or other container hooks no form key events.
    ''' </summary>
    Private Sub cCyrazo_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' handle key events of the parent form
        If m_KeyParentForm IsNot Nothing Then
            RemoveHandler m_KeyParentForm.KeyPress, AddressOf cCyrazo_KeyPress
            RemoveHandler m_KeyParentForm.KeyDown, AddressOf cCyrazo_KeyDown
            RemoveHandler m_KeyParentForm.KeyUp, AddressOf cCyrazo_KeyUp
            m_KeyParentForm = Nothing
        End If
        ' TypeOf is False for Nothing, so removing the control from its parent just unhooks it.
        If TypeOf Me.Parent Is Form Then
            m_KeyParentForm = CType(Me.Parent, Form)
            AddHandler CType(Me.Parent, Form).KeyPress, AddressOf cCyrazo_KeyPress
            AddHandler CType(Me.Parent, Form).KeyDown, AddressOf cCyrazo_KeyDown
            AddHandler CType(Me.Parent, Form).KeyUp, AddressOf cCyrazo_KeyUp
        End If
    End Sub

    ''' <summary>
    ''' Short form that imports everything: no user properties, no text, block or dimension
    ''' filtering flags set, and the handles discarded.
    ''' </summary>
    Public Function Add_DXF(ByRef sDxfFile As String, ByRef sDxfLayers As String, ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
        Dim vRetHandles As Object = Nothing
        Dim bDummyNoText As Boolean = False
        Dim bDummyNoBlock As Boolean = False
        Dim bDummyNoDimension As Boolean = False
        Dim vItemProperties As Object = Nothing
        Add_DXF = Add_DXF(sDxfFile, sDxfLayers, x, y, z, vItemProperties, bDummyNoText, bDummyNoBlock, bDummyNoDimension, vRetHandles)
    End Function

    ''' <summary>
    ''' Returns oCyrazoC.Add_DXF's result and, on success, the created handles in vRetHandles. Not
    ''' started, disabled or a path rejected by IsFile returns False and skips BeforeAdd, AfterAdd
    ''' and the cursor change.
    ''' </summary>
    Public Function Add_DXF(ByRef sDxfFile As String, ByRef sDxfLayers As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef vItemProperties As Object, ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, ByRef fNoDimension As Boolean, ByRef vRetHandles As Object) As Boolean
        Dim alDummyHandles() As Integer = Nothing
        Dim vItemUserPropertiesArray() As String = Nothing

        SetIndex()
        'initialize
        Add_DXF = False

        If fStart = True Then
            If Enabled = True Then
                If IsFile(sDxfFile) = True Then
                    ' The new-user-items event is paused for the whole import and resumed before
                    ' AfterAdd.
                    fPauseNewUserItemsEvent = True

                    '*
                    '* If Item Properties Are Supplied
                    '*
                    If IsNothing(vItemProperties) = False Then
                        ' As in Add_AVI, user properties are accepted only as a String array;
                        ' anything else is ignored.
                        If VarType(vItemProperties) = vbArray + vbString Then
                            vItemUserPropertiesArray = vItemProperties
                        End If
                    End If

                    BeforeAdd()
                    ' The previous cursor is saved so it can be put back once the import returns.
                    Dim vCursor As Cursor = Cursor.Current
                    Cursor.Current = Cursors.WaitCursor
                    Add_DXF = oCyrazoC.Add_DXF(sDxfFile, sDxfLayers, x, y, z, vItemUserPropertiesArray, fNoText, fNoBlock, fNoDimension, 0, alDummyHandles)
                    Cursor.Current = vCursor

                    If Add_DXF = True Then
                        ' vRetHandles is replaced only on success; on failure the caller's value
                        ' is left as it was.
                        vRetHandles = VB6.CopyArray(alDummyHandles)
                    End If

                    fPauseNewUserItemsEvent = False
                    AfterAdd()
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Exports the whole drawing (fSelected False) with base point 0, 0, 0 in the ACAD_10 format.
    ''' </summary>
    Public Function PrintToDXF(ByRef sDxfFile As String) As Boolean
        PrintToDXF = PrintToDXF(sDxfFile, False, 0, 0, 0, CyrazoACADVersion.ACAD_10)
    End Function

    ''' <summary>
    ''' Returns oCyrazoC.PrintToDXF's result, or False when not started or disabled. Zoom files are
    ''' erased before the export.
    ''' </summary>
    Public Function PrintToDXF(ByRef sDxfFile As String, ByRef fSelected As Boolean, ByRef xBase As Single, ByRef yBase As Single, ByRef zBase As Single, ByRef Version As CyrazoACADVersion) As Boolean
        Dim vVersion As Short

        SetIndex()
        'initialize
        PrintToDXF = False

        If fStart = True Then
            If Enabled = True Then

                EraseZoomFiles()

                ' The requested format is installed on oPropC only for this export. The previous
                ' value is saved first and put back afterwards.
                vVersion = oPropC.ACADVersion
                oPropC.ACADVersion = Version

                PrintToDXF = oCyrazoC.PrintToDXF(sDxfFile, fSelected, xBase, yBase, zBase, 0)

                oPropC.ACADVersion = vVersion

            End If
        End If

    End Function
#End Region

#Region "PLT/VCTR"
    'plotfile version
    Public Function Add_PLT(ByRef sPLTFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single) As Boolean
        ' Defaults are scale 1, angle 0, no user properties and layer -1, which the full overload
        ' replaces with oPropC.LayerPen.
        Dim sScale As Single = 1
        Dim sAngle As Single = 0
        Dim vItemProperties As Object = Nothing
        Dim iLayer As Short = -1
        Dim vRetHandles As Object = Nothing
        Add_PLT = Add_PLT(sPLTFile, x, y, z, sScale, sAngle, vItemProperties, iLayer, vRetHandles)

    End Function

    ''' <summary>
    ''' Imports the plot file through a new cPLT and returns True only when the import succeeds and
    ''' the handle counter grew. A successful import that creates no items returns False and sets no
    ''' handles. On success the new handles go to vRetHandles and those items are redrawn once at
    ''' the end.
    ''' </summary>
    Public Function Add_PLT(ByRef sPLTFile As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, _
    ByRef sScale As Single, ByRef sAngle As Single, ByRef vItemProperties As Object, ByRef iLayer As Short, _
    ByRef vRetHandles As Object) As Boolean

        Dim lReturn As Integer
        Dim lCtr As Integer
        Dim vTmp As Integer
        Dim vTmp1() As Integer
        Dim vItemUserPropertiesArray() As String = Nothing

        SetIndex()
        'initialize
        Add_PLT = False

        If fStart = True Then
            If Enabled = True Then
                ' A path rejected by IsFile returns False before any state is touched.
                If IsFile(sPLTFile) Then

                    ' Counter snapshot used to work out the imported handles, as in CopyInside.
                    vTmp = oHandleC.Handle

                    '*
                    '* If Item Properties Are Supplied
                    '*
                    If IsNothing(vItemProperties) = False Then
                        If VarType(vItemProperties) = vbArray + vbString Then
                            vItemUserPropertiesArray = vItemProperties
                        End If
                    End If

                    'use defaults
                    If iLayer = -1 Then iLayer = oPropC.LayerPen

                    ' During the import, AutoRedraw is off, hDC writes are off and undo is paused.
                    ' hDC writing and undo come back right after the import, and
                    ' PushToUndoLastObjects then records the objects. AutoRedraw is restored
                    ' later, just before AfterAdd.
                    Dim fAutoRedraw As Boolean = oPropC.AutoRedraw
                    oPropC.AutoRedraw = False
                    oDimC.WriteTohDC = False
                    oDimC.UndoPause = True

                    fPauseNewUserItemsEvent = True

                    BeforeAdd()
                    Dim vCursor As Cursor = Cursor.Current
                    Cursor.Current = Cursors.WaitCursor
                    Dim vClp As New cPLT


                    ' iLayer is ByRef, so a caller passing -1 gets back the pen layer the import
                    ' actually used.
                    Add_PLT = vClp.ImportPLTFile(sPLTFile, avIndex, iLayer, vItemUserPropertiesArray, _
                               x, y, z, sScale, sAngle, 1, 0, 0, 0, 0)

                    ' These restores run whether or not the import succeeded.
                    oDimC.WriteTohDC = True
                    oDimC.UndoPause = False
                    oModSxdC.PushToUndoLastObjects()
                    Cursor.Current = vCursor

                    If Add_PLT = True Then
                        lReturn = oHandleC.Handle
                        'spec out return array
                        If lReturn > vTmp Then
                            ReDim vTmp1(lReturn - vTmp)
                            Dim ii As Integer
                            ii = 0
                            For lCtr = lReturn - vTmp To 1 Step -1
                                ii = ii + 1
                                vTmp1(lCtr) = lReturn - ii + 1
                            Next
                            Add_PLT = True
                            vRetHandles = VB6.CopyArray(vTmp1)
                        Else
                            Add_PLT = False

                        End If
                    End If

                    ' AutoRedraw and the items event are restored before AfterAdd, and the redraw
                    ' below happens only after both.
                    oPropC.AutoRedraw = fAutoRedraw
                    fPauseNewUserItemsEvent = False
                    AfterAdd()
                    ' vTmp1 is set only on the success path, which is the only case where it is
                    ' redrawn.
                    If Add_PLT = True Then
                        RedrawItems(vTmp1)
                    End If
                End If
            End If
        End If

    End Function

#End Region
#End Region

#Region "Private method"
#Region "Demo"
    ''' <summary>
    ''' Draws the D_DemoMSG text only in demo mode and never while the zoom bitmap is being created.
    ''' The text is drawn twice with the same position and size; the two calls differ only in one
    ''' argument, 256 then 0. The draw mode (set to 13) and FixedSizeText (set off) are changed only
    ''' for these calls and then put back.
    ''' </summary>
    Private Sub DemoMessage()
        Dim vx1, vy1, vx1Saved, vy1Saved, vDummy, vTmp, vTmpText As Integer
        Dim lDemoSize As Integer
        Dim sFontName As String = ""

        ' The base size is scaled by MagnifyQualityScale. For example, a scale of 2 gives CInt(20
        ' × 2) = 40.
        lDemoSize = 20

        If Not oBmpScreenC Is Nothing Then
            If Not oPropC Is Nothing Then
                sFontName = oPropC.FontName
            End If

            ' Falls back to Arial when oPropC is missing or its FontName is empty.
            If Len(sFontName) = 0 Then sFontName = "Arial"

            ' Both oBmpScreenC and oPropC are used below, but only oBmpScreenC was checked for
            ' Nothing above.
            If fDemoMode = True AndAlso Not (oBmpScreenC.oZoomBitmap.fIsCreatingBitmap = True) Then

                'save current draw mode
                vTmp = oBmpScreenC.DrawMode
                oBmpScreenC.DrawMode = 13

                vTmpText = oPropC.FixedSizeText
                oPropC.FixedSizeText = False

                oBmpScreenC.mText(D_DemoMSG, sFontName, 0, 0, CInt(lDemoSize * oPropC.MagnifyQualityScale), _
                 0, 0, 100, False, False, False, 0, 256, 0, False, _
                vx1, vy1, vx1Saved, vy1Saved, vDummy)

                oBmpScreenC.mText(D_DemoMSG, sFontName, 0, 0, CInt(lDemoSize * oPropC.MagnifyQualityScale), _
                  0, 0, 100, False, False, False, 0, 0, 0, False, _
                vx1, vy1, vx1Saved, vy1Saved, vDummy)

                oPropC.FixedSizeText = vTmpText

                'set draw mode back
                oBmpScreenC.DrawMode = vTmp

            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shows the about dialog only in demo mode and when fCYRAZO_CAD is False. The dialog is
    ''' modal and is disposed after it closes.
    ''' </summary>
    Friend Sub MsgBoxAbout()
        If fDemoMode = True AndAlso fCYRAZO_CAD = False Then
            Dim aboutdlg As New frmAbout
            aboutdlg.ShowDialog()
            aboutdlg.Dispose()
        End If
    End Sub

#Region "License and help"

    ''' <summary>
    ''' Returns BooleanToInteger of the demo test. It is not demo only when the serial number is
    ''' non-empty and differs from D_DemoMSG. An empty serial, or one equal to D_DemoMSG, means
    ''' demo.
    ''' </summary>
    Private Function GetDemoMode() As Short
        Dim bTest As Boolean
        bTest = True
        ' The serial is read from UserSerialNumber only while the cached m_UserSerialNumber is
        ' empty.
        If Len(m_UserSerialNumber) = 0 Then m_UserSerialNumber = UserSerialNumber
        If m_UserSerialNumber <> D_DemoMSG And Len(m_UserSerialNumber) <> 0 Then
            bTest = False
        End If
        GetDemoMode = BooleanToInteger(bTest)
    End Function
    ''' <summary>
    ''' Convenience overload that drops the serial number and user name.
    ''' </summary>
    Private Function GetCyrazoSN() As Boolean
        Dim sSN As String = ""
        Dim sUserName As String = ""
        GetCyrazoSN = GetCyrazoSN(sSN, sUserName)
    End Function
    ''' <summary>
    ''' Returns True with a real serial in sSN when the stored serial passes IsValidSN and a user
    ''' name was read. Otherwise it returns D_DemoMSG in sSN. Results are cached in sUSerialNumber
    ''' and sUName, and later calls return them at once only when both are non-empty.
    ''' </summary>
    Private Function GetCyrazoSN(ByRef sSN As String, ByRef sUserName As String) As Boolean
        Dim oLic As cCyrazoKey
        Dim fEnabled As Boolean
        Dim lX As Integer
        Dim lY As Integer
        Dim vSerialNumber As String = ""
        Dim sFullPath As String
        GetCyrazoSN = True

        ' Cache hit: both cached values are non-empty, so they are returned with True and the key
        ' store is not read again.
        If Len(sUSerialNumber) <> 0 And Len(sUName) <> 0 Then
            sSN = sUSerialNumber
            sUserName = sUName
            Exit Function
        End If

        ' The key store is read against the full path of the executing assembly.
        sFullPath = Assembly.GetExecutingAssembly.Location
        oLic = New cCyrazoKey
        Dim lSerialNo1 As Integer
        Dim lSerialNo2 As Integer

        '*
        '* Test for CYRAZO Classic
        '*
        If oLic.GetCyrazoSN(sFullPath, vSerialNumber, sUserName, lSerialNo1, lSerialNo2) = True Then
            ' The serial must pass IsValidSN before the numeric checks run. It is checked against
            ' the Classic numbers (offset 456) and against the Education numbers (offset 464).
            If IsValidSN(vSerialNumber) = True Then
                ' Mid is 1-based, so this takes 19 characters starting at the 6th character of the
                ' serial.
                If GetSNNumbers(Mid(vSerialNumber, 6, 19), lX, lY) = True Then
                    If lSerialNo1 = lX + 456 And lSerialNo2 = lY - 456 Then
                        If oLic.fCYRAZOCheckSum(sFullPath, BooleanToInteger(True)) Then
                            fEnabled = False
                        End If
                    End If
                End If

                If GetSNNumbersCYRAZOEducation(Mid(vSerialNumber, 6, 19), lX, lY) = True Then
                    If lSerialNo1 = lX + 464 And lSerialNo2 = lY - 464 Then
                        If oLic.fCYRAZOCheckSum(sFullPath, BooleanToInteger(True)) Then
                            fEnabled = False
                        End If
                    End If
                End If
            End If
        End If
        ' Whichever branch runs, the outcome then depends on IsValidSN. An invalid or empty serial
        ' sets the result to False, clears sUserName and leads to D_DemoMSG below.
        If fEnabled = False Then
            '*
            '* Check if Registry Setting is Missing
            '*
            If IsValidSN(vSerialNumber) = False Then
                ' Setting fEnabled to True here is what sends sSN to D_DemoMSG below.
                fEnabled = True
                GetCyrazoSN = False
                sUserName = Nothing
            End If
        Else
            GetCyrazoSN = False
            sUserName = Nothing
        End If
        '*
        '* If Serial Number Disabled; return the Demo Msg as well
        '*
        If fEnabled = True Or Len(sUserName) = 0 Then
            ' A valid serial read with an empty user name still yields D_DemoMSG, while the return
            ' value stays True.
            sSN = D_DemoMSG
        Else
            sSN = vSerialNumber
        End If

        ' Cached for the next call, including a demo result. A demo result with an empty name does
        ' not satisfy the cache test, so the key store is read again next time.
        sUSerialNumber = sSN
        sUName = sUserName
        oLic = Nothing
    End Function
#End Region

#End Region

    ''' <summary>
    '''   Initializes program information for SN/UK
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitProgramID()
        ' Sets the program-identity globals used by the serial-number and key code. Only g_U is
        ' computed; the others are fixed values.
        g_RegAppName = "RegCYRAZO.exe"
        g_SN_Seed_No = 6
        g_AssemblyName = "CYRAZO-Software.Cyrazo.dll"
        ' g_U is the SHA512String hash of whatever GetPCInfoKey returns, so it follows that key.
        g_U = SHA512String(GetPCInfoKey())
        g_ProductName = "CYRAZO Vector .NET v.1"
        g_Manufacturer = "CYRAZO-Software"
        g_Secret = "YOUR_SECRET_HERE"
    End Sub

    ''' <summary>
    ''' The ProgId attribute gives this EventArgs type a COM name. Its public fields can be changed
    ''' by a handler, for example fCancel.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("AutoOSnapTypeEventArgs_NET.AutoOSnapTypeEventArgs")> Public NotInheritable Class AutoOSnapTypeEventArgs
        Inherits EventArgs
        Public OSnapType As CyrazoOSnapType
        Public x As Single
        Public y As Single
        Public fCancel As Boolean
        ''' <summary>
        ''' ByRef parameters are only read into the fields. Later changes to the fields do not flow
        ''' back into the variables passed to the constructor.
        ''' </summary>
        Public Sub New(ByRef OSnapType As CyrazoOSnapType, ByRef x As Single, ByRef y As Single, ByRef fCancel As Boolean)
            Me.OSnapType = OSnapType
            Me.x = x
            Me.y = y
            Me.fCancel = fCancel

        End Sub
    End Class

    ''' <summary>
    ''' Event data with a selected handle, two pairs of coordinates and NewX, NewY and fNoResult
    ''' fields that a handler can set.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("UserOsnapEventArgs_NET.UserOsnapEventArgs")> Public NotInheritable Class UserOsnapEventArgs
        Inherits EventArgs
        Public SelectedHandle As Integer
        Public selx1m As Single
        Public sely1m As Single
        Public selx2m As Single
        Public sely2m As Single
        Public NewX As Single
        Public NewY As Single
        ''' <summary>
        ''' Stored like the other fields; the raiser can read back whatever the handler leaves here.
        ''' </summary>
        Public fNoResult As Boolean
        Public Sub New(ByRef SelectedHandle As Integer, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef fNoResult As Boolean)
            Me.SelectedHandle = SelectedHandle
            Me.selx1m = selx1m
            Me.sely1m = sely1m
            Me.selx2m = selx2m
            Me.sely2m = sely2m
            Me.NewX = NewX
            Me.NewY = NewY
            Me.fNoResult = fNoResult

        End Sub
    End Class

    ''' <summary>
    ''' Carries the affected handles and a 3x3 transform, plus fCancel for the handler to set.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("BeforeTransformEventArgs_NET.BeforeTransformEventArgs")> Public NotInheritable Class BeforeTransformEventArgs
        Inherits EventArgs
        Public lHandles() As Integer
        Public TransArray3x3(,) As Single
        Public fCancel As Boolean

        ''' <summary>
        ''' Array fields hold the same array objects as the arguments, since arrays are reference
        ''' types. Element changes a handler makes are therefore seen by whoever holds those arrays.
        ''' </summary>
        Public Sub New(ByRef lHandles() As Integer, ByRef TransArray3x3(,) As Single, ByRef fCancel As Boolean)
            Me.lHandles = lHandles
            Me.TransArray3x3 = TransArray3x3
            Me.fCancel = fCancel

        End Sub

    End Class

    ''' <summary>
    ''' Carries the affected handles, two mirror points (mirX1, mirY1 and mirX2, mirY2) and fCancel.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("BeforeMirrorEventArgs_NET.BeforeMirrorEventArgs")> Public NotInheritable Class BeforeMirrorEventArgs
        Inherits EventArgs
        Public lHandles() As Integer
        Public mirX1 As Single
        Public mirY1 As Single
        Public mirX2 As Single
        Public mirY2 As Single
        Public fCancel As Boolean

        ''' <summary>
        ''' lHandles shares the caller's array; the scalar values are copied into the fields.
        ''' </summary>
        Public Sub New(ByRef lHandles() As Integer, ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef fCancel As Boolean)

            Me.lHandles = lHandles
            Me.mirX1 = mirX1
            Me.mirY1 = mirY1
            Me.mirX2 = mirX2
            Me.mirY2 = mirY2
            Me.fCancel = fCancel

        End Sub
    End Class

    ''' <summary>
    ''' Carries the affected handles, ScaleX and ScaleY, the sx and sY values and fCancel, all
    ''' settable by the handler.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("BeforeScaleEventArgs_NET.BeforeScaleEventArgs")> Public NotInheritable Class BeforeScaleEventArgs
        Inherits EventArgs
        Public lHandles() As Integer
        Public ScaleX As Single
        Public ScaleY As Single
        Public sx As Single
        Public sY As Single
        Public fCancel As Boolean

        ''' <summary>
        ''' Same sharing rule: lHandles refers to the caller's array, and the other parameters are
        ''' copied.
        ''' </summary>
        Public Sub New(ByRef lHandles() As Integer, ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef sx As Single, ByRef sY As Single, ByRef fCancel As Boolean)
            Me.lHandles = lHandles
            Me.ScaleX = ScaleX
            Me.ScaleY = ScaleY
            Me.sx = sx
            Me.sY = sY
            Me.fCancel = fCancel

        End Sub
    End Class

    ''' <summary>
    ''' Carries the affected handles, RotAngle, rx and ry, and fCancel for the handler to set.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("BeforeRotateEventArgs_NET.BeforeRotateEventArgs")> Public NotInheritable Class BeforeRotateEventArgs
        Inherits EventArgs
        Public lHandles() As Integer
        Public RotAngle As Single
        Public rx As Single
        Public ry As Single
        Public fCancel As Boolean

        ''' <summary>
        ''' lHandles refers to the caller's array; RotAngle, rx, ry and fCancel are copied into
        ''' fields.
        ''' </summary>
        Public Sub New(ByRef lHandles() As Integer, ByRef RotAngle As Single, ByRef rx As Single, ByRef ry As Single, ByRef fCancel As Boolean)
            Me.lHandles = lHandles
            Me.RotAngle = RotAngle
            Me.rx = rx
            Me.ry = ry
            Me.fCancel = fCancel
        End Sub
    End Class

End Class

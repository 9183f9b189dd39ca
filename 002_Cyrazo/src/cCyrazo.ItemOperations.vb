' Hosts the scrollbars and the public item API of the cCyrazo UserControl. The vertical scroll
' handler turns a thumb position into a new zoom window. SetScrollPositions goes the other way,
' sizing and placing both thumbs from the zoom window inside the drawing bounds, then calls
' ResizeScrollbars to dock them. The fNoScrollNow flag and the RefrVScroll/RefrHScroll pair are
' shared between these routines to suppress scroll feedback and to choose which thumb is left
' alone. Most public item methods follow one pattern: call SetIndex, return the default value when
' not started or disabled, end magnify and erase zoom files, delegate to oCyrazoC, then refresh
' the pointer and events through SetEventsNear.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
#Region "Imports"
Imports Cyrazo.LibDim
Imports Cyrazo.LibStr
Imports Cyrazo.LibMath
Imports Cyrazo.avSupportC
Imports Cyrazo.LibFileIO
Imports Cyrazo.LibPrinter
Imports Cyrazo.LibEnviron
Imports Cyrazo.avGlobalC
Imports Cyrazo.avMath.cCyrazoMath
Imports Cyrazo.LibMenu2
Imports Cyrazo.LibGen
Imports Cyrazo.LibCom
Imports Cyrazo.LibApi
Imports Cyrazo.LibCom32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Cyrazo.avPrivateC
#End Region
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

#Region "HScroll, VScroll"
    ''' <summary>
    ''' Pans the zoom window vertically while keeping its height. It reads the drawing bounds and
    ''' the current zoom bounds, places the zoom window at the fraction e.NewValue / D_ScrollMax of
    ''' the drawing height, clamps it inside the drawing, and applies it with SetNewZoomBounds.
    ''' </summary>
    Private Sub VScroll_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScroll.Scroll
        Dim ay0 As Single
        Dim ay1 As Single
        Dim ax0 As Single
        Dim ax1 As Single
        Dim ayN As Single
        Dim axN As Single
        Dim azN As Single
        Dim ayZoomMin As Single
        Dim ayZoomMax As Single
        Dim axZoomMin As Single
        Dim axZoomMax As Single
        Dim dy As Single
        Dim dZoomY As Single
        'Scroll zoom vertically

        On Error GoTo Err_VScroll_Scroll

        SetIndex()

        ' VScroll_Scroll also raises this flag itself, so any scroll event that arrives while
        ' SetNewZoomBounds is running below is ignored as well.
        If fNoScrollNow = True Then Exit Sub 'this fixes the jitter when we set VScroll.Value in SetScrollPositions

        If CheckTouchDrag() = True Then Exit Sub

        ' Leaving RefrVScroll True and RefrHScroll False is what SetScrollPositions reads as "the
        ' vertical bar moved". On its next run it then rewrites only the vertical thumb value and
        ' leaves the horizontal one where it is.
        fNoScrollNow = True
        RefrVScroll = True
        RefrHScroll = False

        oModSxdC.GetCyrazoBounds(ax0, ax1, ay0, ay1, ayN, axN)

        ' dy is the full drawing height; the scroll fraction is taken of this, not of the zoom
        ' height.
        dy = ay1 - ay0

        oModSxdC.GetZoomBounds(axZoomMin, axZoomMax, ayZoomMin, ayZoomMax) 'returns ok values

        ' The zoom height is kept so that scrolling only moves the window. It never changes the
        ' zoom level.
        dZoomY = ayZoomMax - ayZoomMin

        If oPropC.OriginTopLeft = False Then

            ' With the origin at the bottom, value 0 puts the zoom top on the drawing top, and
            ' larger values move it down. Example: ay0=0, ay1=100, zoom height 20, NewValue half
            ' of D_ScrollMax gives ayZoomMax=100-50=50 and ayZoomMin=30.
            ayZoomMax = ay1 - dy * CSng(e.NewValue / D_ScrollMax)

            ayZoomMin = ayZoomMax - dZoomY

        Else

            ' With the origin at the top-left, the value is measured from ay0 instead. The same
            ' half-way value gives ayZoomMin=50 and ayZoomMax=70.
            ayZoomMin = ay0 + dy * CSng(e.NewValue / D_ScrollMax)
            ayZoomMax = ayZoomMin + dZoomY

        End If

        '** Zoom window can't be bigger than the points (all Cyrazo)
        If axZoomMin < ax0 Then axZoomMin = ax0
        ' Each edge is clamped on its own, so near an end the window can come out shorter than
        ' dZoomY. Example: a computed 85..105 in a 0..100 drawing becomes 85..100.
        If ayZoomMin < ay0 Then ayZoomMin = ay0
        If axZoomMax > ax1 Then axZoomMax = ax1
        If ayZoomMax > ay1 Then ayZoomMax = ay1

        'ZoomWin (NewText) when we add element in Stack to Undo
        oDimC.fNotAddInStack = True
        ' fNotAddInStack is True only for the duration of this call, so the undo stack logic can
        ' tell a scroll-driven zoom change from other zoom changes.
        oModSxdC.SetNewZoomBounds(axZoomMin, axZoomMax, ayZoomMin, ayZoomMax)
        oDimC.fNotAddInStack = False

        ' NowVScroll keeps the last applied thumb position; SetScrollPositions updates it in the
        ' same way.
        NowVScroll = e.NewValue
        fNoScrollNow = False

        Exit Sub
' Every runtime error resumes at the next statement. The routine therefore still reaches the line
' that lowers fNoScrollNow again.
Err_VScroll_Scroll:

        Resume Next
    End Sub
    ''' <summary>
    ''' Docks VScroll on the right edge and HScroll on the bottom edge, and records their strips in
    ''' ScrollsRect. When both bars are visible, each is shortened by the other's thickness plus one
    ''' pixel so that they do not overlap in the corner.
    ''' </summary>
    Private Sub ResizeScrollbars()

        ' A zero-sized control (for example, while minimized) is skipped so no bar gets a negative
        ' or zero length.
        If Me.Width = 0 Or Me.Height = 0 Then Exit Sub

        If Me.VScroll.Visible = True Then
            Me.ScrollsRect.Width = Me.VScroll.Width
            Me.ScrollsRect.Left = Me.Width - Me.ScrollsRect.Width
            Me.VScroll.Top = 0
            Me.VScroll.Left = Me.ClientRectangle.Width - Me.VScroll.Width
            If Me.HScroll.Visible = True Then
                Me.VScroll.Height = Me.Height - Me.HScroll.Height - 1
            Else
                Me.VScroll.Height = Me.Height
            End If
        End If

        If Me.HScroll.Visible = True Then
            Me.ScrollsRect.Height = Me.HScroll.Height
            Me.ScrollsRect.Top = Me.Height - Me.ScrollsRect.Height
            Me.HScroll.Left = 0
            Me.HScroll.Top = Me.ClientRectangle.Height - Me.HScroll.Height
            If Me.VScroll.Visible = True Then
                Me.HScroll.Width = Me.Width - Me.VScroll.Width - 1
            Else
                Me.HScroll.Width = Me.Width
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the zoom window into the scroll range 0..D_ScrollMax, counted in drawing steps. The
    ''' thumb size (LargeChange) is the zoom extent in steps, and the thumb position is the zoom
    ''' offset in steps, each multiplied by scroll units per step. When the zoom covers the whole
    ''' drawing, or a full reset is wanted, the full-range case is used instead.
    ''' </summary>
    Private Sub SetScrollPositions()
        Dim fHChange As Boolean
        Dim fVChange As Boolean
        Dim ayZoomMin As Single
        Dim ayZoomMax As Single
        Dim axZoomMin As Single
        Dim axZoomMax As Single
        Dim axMin As Single
        Dim axMax As Single
        Dim ayMin As Single
        Dim ayMax As Single
        Dim aySteps As Single
        Dim axSteps As Single
        Dim azSteps As Single
        Dim aysnap As Single
        Dim xActZoomBounds As Single
        Dim yActZoomBounds As Single
        Dim xActBounds As Single
        Dim yActBounds As Single
        Dim xZoomOffset As Single
        Dim yZoomOffset As Single
        Dim VScrollMin As Integer
        Dim VScrollMax As Integer
        Dim VScrollLargeChange As Integer
        Dim VScrollSmallChange As Integer
        Dim VScrollPos As Integer
        Dim HScrollMin As Integer
        Dim HScrollMax As Integer
        Dim HScrollLargeChange As Integer
        Dim HScrollSmallChange As Integer
        Dim HScrollPos As Integer
        Dim xFactor As Single
        Dim yFactor As Single
        Dim fDrawing As Boolean

        On Error GoTo Err_SetScrollPositions

        ' With AutoRedraw off or zoom events paused, the scrollbars keep their previous range and
        ' position.
        If oPropC.AutoRedraw = 0 Then Exit Sub
        If oDimC.PauseZoomEvents = True Then Exit Sub
        'Set either of scroolbars positions

        SetIndex()

        ' Before start, every bound stays 0 and fStart=False sends both bars into the full-range
        ' branch below.
        If fStart = True Then 'if start...

            'Get all the NEW values
            oModSxdC.GetScrollData(axMin, ayMin, axMax, ayMax, axZoomMin, ayZoomMin, axZoomMax, ayZoomMax, axSteps, aySteps, azSteps, aysnap)

            SwapSingle(axMin, ayMin, axMax, ayMax)
            SwapSingle(axZoomMin, ayZoomMin, axZoomMax, ayZoomMax)

            ' Math.Abs keeps the extents positive whatever order the bounds come back in.
            xActBounds = Math.Abs(axMax - axMin)
            yActBounds = Math.Abs(ayMax - ayMin)

            xZoomOffset = Math.Abs(axZoomMin - axMin)
            ' The x offset is measured from the drawing's left edge, but the y offset is measured
            ' from its top edge (ayMax) down to the zoom top.
            yZoomOffset = Math.Abs(ayMax - ayZoomMax)

            ' fDrawing is set only when FnzeroD returns 1 for both offsets. It then forces both
            ' bars into the full-range branch and makes both thumb values get rewritten.
            If FnzeroD(xZoomOffset) = 1 And FnzeroD(yZoomOffset) = 1 Then
                fDrawing = True

            Else
                fDrawing = False

            End If

            xActZoomBounds = Math.Abs(axZoomMax - axZoomMin)
            yActZoomBounds = Math.Abs(ayZoomMax - ayZoomMin)

        End If

        HScrollMin = 0

        'Horizontal Scroll First
        If Fnzero(xActZoomBounds - xActBounds) = 1 Or fDrawing = True Or fStart = False Or fScrollAll = True Then

            ' Full-range case: the thumb spans almost the whole track (LargeChange = Max - 1) at
            ' position 1. It is chosen when Fnzero returns 1 for the width difference, when
            ' fDrawing is set, before start, or when fScrollAll asks for a reset.
            HScrollMax = D_ScrollMax
            HScrollLargeChange = HScrollMax - 1
            HScrollSmallChange = 1
            HScrollPos = 1
        ElseIf axSteps <> 0 Then 'If we are currently zoomed into an AVX file...

            HScrollMax = D_ScrollMax
            ' xFactor is scroll units per drawing step. Example: with a 1000-unit track, a drawing
            ' 1000 wide and steps of 10 give 100 steps and xFactor=10. A zoom 200 wide then gives
            ' LargeChange=20*10-1=199, and an offset of 300 gives position 30*10=300.
            xFactor = HScrollMax / CInt(xActBounds / Math.Abs(axSteps))
            HScrollLargeChange = CInt(xActZoomBounds / axSteps) * xFactor - 1
            ' LargeChange is kept at least 1 when the zoom is narrower than one step.
            If HScrollLargeChange <= 0 Then HScrollLargeChange = 1
            HScrollSmallChange = CInt(xFactor)

            ' When Fnzero finds the zoom right edge on the drawing right edge, the thumb goes to
            ' its last position Max - LargeChange. This avoids the rounding of whole steps leaving
            ' it short of the end.
            If Fnzero(axMax - axZoomMax) = 1 Then  'THis fixes problem from right goes right
                HScrollPos = HScrollMax - HScrollLargeChange
            Else
                HScrollPos = CInt(xZoomOffset / axSteps) * xFactor
            End If

            ' Positions of 0 or below become 1, the same start value the full-range case uses.
            If HScrollPos <= 0 Then HScrollPos = 1

        End If

        VScrollMin = 0

        'vertical scroll
        If Fnzero(yActZoomBounds - yActBounds) = 1 Or fDrawing = True Or fStart = False Or fScrollAll = True Then

            VScrollMax = D_ScrollMax
            VScrollLargeChange = VScrollMax - 1
            VScrollSmallChange = 1
            VScrollPos = 1
        ElseIf aySteps <> 0 Then

            VScrollMax = D_ScrollMax
            ' Same mapping as the horizontal bar, but Math.Abs(aySteps) is used in every division,
            ' so a negative y step still gives a positive factor.
            yFactor = VScrollMax / CInt(yActBounds / Math.Abs(aySteps))
            VScrollLargeChange = CInt(yActZoomBounds / Math.Abs(aySteps)) * yFactor - 1
            If VScrollLargeChange <= 0 Then VScrollLargeChange = 1
            VScrollSmallChange = CInt(yFactor)

            ' This is the vertical match of the right-edge case: with the origin at the bottom, when
            ' the view reaches the bottom of the drawing, the thumb goes to its last position.
            If Fnzero(ayMin - ayZoomMin) = 1 And oPropC.OriginTopLeft = False Then  'This fixes problem from down to goes down

                VScrollPos = VScrollMax - VScrollLargeChange

            ElseIf oPropC.OriginTopLeft = True Then

                ' With the origin at the top-left, the track runs the other way, so the offset in
                ' steps is counted back from the last thumb position. Example: a track of 1000,
                ' LargeChange 199, yFactor 10 and an offset of 30 steps give 1000-199-300=501,
                ' where the bottom origin would give 300.
                VScrollPos = VScrollMax - VScrollLargeChange - CInt(yZoomOffset / Math.Abs(aySteps)) * yFactor

            Else
                VScrollPos = CInt(yZoomOffset / Math.Abs(aySteps)) * yFactor
            End If
            If VScrollPos <= 0 Then VScrollPos = 1

        End If

        ' fHChange/fVChange True means that bar's Value is not rewritten. A vertical-scroll origin
        ' (RefrVScroll True, RefrHScroll False) sets fHChange, and a horizontal one sets fVChange.
        ' When fScrollAll is True and fDrawing False, neither branch runs and both flags stay
        ' False, so both values are rewritten.
        If fScrollAll = False And fDrawing = False Then
            If RefrVScroll = True And RefrHScroll = False Then
                fHChange = True
            ElseIf RefrVScroll = False And RefrHScroll = True Then
                fVChange = True
            Else
                fHChange = False
                fVChange = False
            End If
        ElseIf fDrawing = True Then
            fHChange = False
            fVChange = False
        End If

        ' Both refresh flags go back to True and fScrollAll back to False, so fScrollAll acts for
        ' one call only and the next call rewrites both thumbs unless a scroll handler changes the
        ' flags again.
        RefrVScroll = True
        RefrHScroll = True
        fScrollAll = False

        With VScroll
            If .Visible = True Then
                .Minimum = VScrollMin
                .Maximum = VScrollMax
                .SmallChange = VScrollSmallChange
                .LargeChange = VScrollLargeChange
                If fVChange = False Then
                    If VScrollLargeChange > VScrollMax Then VScrollLargeChange = VScrollMax
                    ' fNoScrollNow is raised around the Value assignment, the same flag
                    ' VScroll_Scroll checks to ignore events.
                    fNoScrollNow = True
                    .Value = VScrollPos
                    'Adjust value problems
                    If .Value >= .Maximum Then .Value = .Maximum - 1
                    If .Value <= .Minimum Then .Value = .Minimum + 1
                    ' NowVScroll is taken from the bar after the adjustments, not from VScrollPos.
                    NowVScroll = .Value
                    fNoScrollNow = False
                End If
            End If 'visible = true
        End With 'vscroll

        With HScroll
            If .Visible = True Then
                .Minimum = HScrollMin
                .Maximum = HScrollMax
                .SmallChange = HScrollSmallChange
                .LargeChange = HScrollLargeChange
                If fHChange = False Then
                    If HScrollLargeChange > HScrollMax Then HScrollLargeChange = HScrollMax
                    fNoScrollNow = True
                    .Value = HScrollPos
                    'Adjust Scrollbars exceeding values problems
                    If .Value >= .Maximum Then .Value = .Maximum - 1
                    If .Value <= .Minimum Then .Value = .Minimum + 1
                    NowHScroll = .Value
                    fNoScrollNow = False
                End If
            End If 'visible = true
        End With 'hscroll

        ' Runs after the ranges change so the bars are re-docked to the current control size.
        ResizeScrollbars()

        Exit Sub
Err_SetScrollPositions:

        Resume Next
    End Sub
    ''' <summary>
    ''' Returns the handle count reported by the engine's GetMaxHandles; there is no fStart or
    ''' Enabled check here.
    ''' </summary>
    Private Function TotalHandles() As Integer

        SetIndex()

        Dim avTotalHandles As Integer
        avTotalHandles = oModSxdC.GetMaxHandles()
        TotalHandles = avTotalHandles

    End Function
#End Region
#Region "cCyrazo_User   Was:Cyrazo_User"
    '**** Was: CYRAZO_User.BAS ************************************************************
    '
    '   PROGETTO CYRAZO - DATABASE GRAFICO
    '
    ' Programma: CYRAZO_User.BAS
    '
    '**************************************************************************************


    Public Function GetAllHandlesArr( _
                           ByRef avMyHandles() As Integer) As Integer
        ' Defaults to every item type and no sorting.
        Return GetAllHandlesArr(avMyHandles, CyrazoItemType.Any_i, False)
    End Function

    ''' <summary>
    ''' Fetches all handles from the engine and, when ItemType is not 0, keeps only those whose type
    ''' from GetProperties matches. The array is used 1-based: slot 0 is never read or filled by the
    ''' filter. It returns 0 and leaves the array untouched when the control is not started or
    ''' disabled.
    ''' </summary>
    Public Function GetAllHandlesArr( _
                           ByRef avMyHandles() As Integer, _
                           ByRef ItemType As CyrazoItemType, _
                           ByRef fzSort As Boolean) As Integer

        '** returns the number of found handles.
        '** The array must be empty (Dim avMyHandles() As Integer)
        '** when it's passed to this function
        '** ItemType = item type to find. If ItemType = -1,
        '** all item types are returned.
        '** If fzSort = TRUE, the items are sorted so that
        '** the first found handle is the lowest one.

        Dim avy As Integer
        Dim avHandles As Integer
        Dim avCount As Integer
        Dim avRealCount As Integer
        Dim ayT As Integer


        Dim vzItemType() As CyrazoItemType
        Dim vxData() As Object
        Dim vyItemProperty() As Object

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        ' Mode 0 asks GetAllHandles for every handle, while GetSelectedHandlesArr passes 1 for
        ' selected ones only.
        avy = oModSxdC.GetAllHandles(avMyHandles, 0, fzSort)
        'Filter item types
        If ItemType <> 0 Then
            ' Example: handles {_,5,8,9} with types {_,line,text,line} filtered for lines give
            ' iHandles {_,5,9} and a count of 2. If GetProperties fails, the unfiltered array and
            ' count are returned.
            ayT = UboundLngX(avMyHandles)
            If ayT <> 0 Then
                Dim iHandles(ayT) As Integer
                ReDim vzItemType(ayT)
                ReDim vxData(ayT)
                ReDim vyItemProperty(ayT)
                If GetProperties(avMyHandles, vzItemType, vyItemProperty, vxData) = True Then
                    avRealCount = 0
                    For avCount = 1 To ayT
                        If vzItemType(avCount) = ItemType Then
                            avRealCount = avRealCount + 1
                            iHandles(avRealCount) = avMyHandles(avCount)
                        End If
                    Next avCount
                    ' Trimming makes the array's upper bound equal the returned count; when
                    ' nothing matches, only slot 0 remains and 0 is returned.
                    ReDim Preserve iHandles(avRealCount)
                    ' The filtered list replaces the caller's ByRef array through a copy, since
                    ' iHandles is erased just below.
                    avMyHandles = VB6.CopyArray(iHandles)
                    avy = avRealCount

                End If 'GetProperties
                Erase iHandles
            End If 'ayT <> 0
        End If 'ItemType


        Return avy


    End Function
    ''' <summary>
    ''' Returns 0 without asking the engine when not started, disabled, or avIndex is 0. Analyze is
    ''' asked with code 3.
    ''' </summary>
    Public Function MaxItems() As Integer
        'Returns the max handle index (zero based)
        Dim ay As Integer
        Dim avReturn1 As Integer

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        avReturn1 = 3 'MaxHandle
        ay = oModSxdC.Analyze(avReturn1)
        MaxItems = ay

    End Function

    ''' <summary>
    ''' Same guards as MaxItems, including avIndex 0 returning 0.
    ''' </summary>
    Public Function MaxSelectedItems() As Integer
        'Returns the max handle index (zero based)
        Dim ay As Integer

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function

        ay = oModSxdC.MaxSelectedItems()
        MaxSelectedItems = ay

    End Function

    Public Function GetSelectedHandlesArr( _
                           ByRef avMyHandles() As Integer) As Integer

        Return GetSelectedHandlesArr(avMyHandles, False)

    End Function

    ''' <summary>
    ''' When isSelected reports nothing, the caller gets a one-slot array and 0 without querying the
    ''' engine. Otherwise GetAllHandles is called in mode 1.
    ''' </summary>
    Public Function GetSelectedHandlesArr( _
                           ByRef avMyHandles() As Integer, _
                           ByRef fzSort As Boolean) As Integer

        '** returns the number of selected handles.
        '** The array must be empty (Dim avMyHandles() As Integer)
        '** when it's passed to this function
        '** If fzSort = TRUE, the items are sorted so that
        '** the first handle in the array is the lowest one.

        Dim ay As Integer

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If isSelected() = False Then
            ReDim avMyHandles(0)
            GetSelectedHandlesArr = 0
            Exit Function
        End If


        ay = oModSxdC.GetAllHandles(avMyHandles, 1, fzSort)

        Return ay


    End Function
    ''' <summary>
    ''' Pass-through whose output arrays run parallel to avMyHandles, index by index.
    ''' GetAllHandlesArr and ComparePolygons rely on that pairing of slots.
    ''' </summary>
    Public Function GetProperties( _
                            ByRef avMyHandles() As Integer, _
                            ByRef iType() As CyrazoItemType, _
                           ByRef vItemProperies() As Object, _
                           ByRef vData() As Object) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        Return oCyrazoC.GetProperties(avMyHandles, iType, vItemProperies, vData)

    End Function
    ''' <summary>
    ''' Ends magnify and erases zoom files before the change, passes True as the engine's extra
    ''' argument, and then refreshes events with SetEventsNear.
    ''' </summary>
    Public Function SetProperties( _
                        ByRef avMyHandles() As Integer, _
                        ByRef iType() As CyrazoItemType, _
                        ByRef vItemProperies() As Object, _
                        ByRef vData() As Object) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        EraseZoomFiles()


        SetProperties = oCyrazoC.SetProperties(avMyHandles, iType, vItemProperies, vData, True)

        SetEventsNear()


    End Function

    ''' <summary>
    ''' The value is only stored in oDimC.SelectFilter. Once started and enabled it returns True for
    ''' any value; for example, 3 combines shapes (1) and texts (2).
    ''' </summary>
    Public Function SetSelectFilter(ByRef lFilter As Integer) As Boolean
        'Sets the filter for selecting items
        'as a binary relation of item types( just like in AutoCAD)!
        '* +1=All shapes, +2=All texts, +4=All polylines, +4096=All Lines
        Dim ay As Integer

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        oDimC.SelectFilter = lFilter

        SetSelectFilter = True

    End Function

    ''' <summary>
    ''' Pass-through to the engine; the cancel convention in the comment above is handled there.
    ''' </summary>
    Public Function SetSelectRegionBoundingBox( _
                            ByRef xMin As Single, _
                            ByRef yMin As Single, _
                            ByRef xMax As Single, _
                            ByRef yMax As Single) As Boolean
        '*** If xMin = xMax and yMin = YMax, select region is cancelled
        '*** so pass incorrect values (-1) to cancel it
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        SetSelectRegionBoundingBox = oCyrazoC.SetSelectRegionBoundingBox(xMin, yMin, xMax, yMax)

    End Function

    Public Function GetSelectRegionBorders( _
                            ByRef xMin As Single, _
                            ByRef yMin As Single, _
                            ByRef xMax As Single, _
                            ByRef yMax As Single) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        GetSelectRegionBorders = oCyrazoC.GetSelectRegionBorders(xMin, yMin, xMax, yMax)
    End Function


    ''' <summary>
    ''' Besides the test, this also refreshes the mouse pointer and events, so it is not free of
    ''' side effects.
    ''' </summary>
    Public Function IsSelectedItem( _
                            ByRef Handle As Integer) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        IsSelectedItem = oCyrazoC.IsSelectedItem(Handle)
        SetMousePointer()
        SetEventsNear()

    End Function

    Public Function SelectItems( _
                        ByRef avMyHandles() As Integer) As Boolean
        ' Defaults to every item type.
        Return SelectItems(avMyHandles, CyrazoItemType.Any_i)
    End Function

    ''' <summary>
    ''' Any command in progress is cancelled with ExecCommand(Cancel_c) before the engine selects
    ''' the handles; magnify ends and zoom files are erased first.
    ''' </summary>
    Public Function SelectItems( _
                        ByRef avMyHandles() As Integer, _
                        ByRef ItemType As CyrazoItemType) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        EraseZoomFiles()

        ExecCommand(CyrazoCommand.Cancel_c)
        SelectItems = oCyrazoC.SelectItems(avMyHandles, ItemType)

        SetMousePointer()
        SetEventsNear()

    End Function

    ''' <summary>
    ''' fPauseTimeEvents is raised only around SetEvents, and oModSxdC.EraseArrays runs afterwards.
    ''' The editing wrappers in this file call it as their last step.
    ''' </summary>
    Private Sub SetEventsNear()
        Dim myECode As Integer


        SetIndex()

        fPauseTimeEvents = True
        SetEvents()
        oModSxdC.EraseArrays()
        fPauseTimeEvents = False

    End Sub
    ''' <summary>
    ''' Order used by the edit wrappers: end magnify, hide the on-screen control when
    ''' CheckActionHandles reports one of the handles, erase zoom files, pack the parameters, call
    ''' RedrawNewText, delegate to the engine, then refresh the pointer and events.
    ''' </summary>
    Public Function MoveItems( _
                            ByRef avMyHandles() As Integer, _
                            ByRef xDist As Single, _
                            ByRef yDist As Single) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If

        EraseZoomFiles()
        Dim AvMove As New CyrazoMove_t
        AvMove.xDist = xDist
        AvMove.yDist = yDist
        oModSxdC.RedrawNewText()
        MoveItems = oCyrazoC.MoveItems(avMyHandles, AvMove)
        SetMousePointer()
        SetEventsNear()
    End Function

    ''' <summary>
    ''' Maps the old box onto the new box. When fSamePoint finds both corners unchanged, it returns
    ''' False without calling the engine, though magnify has already ended and zoom files have
    ''' already been erased by then.
    ''' </summary>
    Public Function StretchItems( _
                           ByRef avMyHandles() As Integer, _
                           ByRef xOldMin As Single, _
                           ByRef yOldMin As Single, _
                           ByRef xOldMax As Single, _
                           ByRef yOldMax As Single, _
                           ByRef xNewMin As Single, _
                           ByRef yNewMin As Single, _
                           ByRef xNewMax As Single, _
                           ByRef yNewMax As Single) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If
        EraseZoomFiles()
        Dim AvStretch As New CyrazoStretch_t
        AvStretch.xOldMin = xOldMin
        AvStretch.yOldMin = yOldMin
        AvStretch.xOldMax = xOldMax
        AvStretch.yOldMax = yOldMax
        AvStretch.xNewMin = xNewMin
        AvStretch.yNewMin = yNewMin
        AvStretch.xNewMax = xNewMax
        AvStretch.yNewMax = yNewMax
        If fSamePoint(AvStretch.xOldMin, AvStretch.yOldMin, AvStretch.xNewMin, AvStretch.yNewMin) = True _
                    And fSamePoint(AvStretch.xOldMax, AvStretch.yOldMax, AvStretch.xNewMax, AvStretch.yNewMax) = True Then
            Exit Function
        Else
            oModSxdC.RedrawNewText()
            StretchItems = oCyrazoC.StretchItems(avMyHandles, AvStretch)
            SetMousePointer()
            SetEventsNear()
        End If

    End Function

    Public Function RotateItems( _
                            ByRef avMyHandles() As Integer, _
                            ByRef RotX As Single, _
                            ByRef RotY As Single, _
                            ByRef theta As Single) As Boolean

        ' Defaults fRotateStay to False.
        Return RotateItems(avMyHandles, RotX, RotY, theta, False)
    End Function

    ''' <summary>
    ''' Rotates by theta around (RotX, RotY); fRotateStay is passed to the engine unchanged.
    ''' </summary>
    Public Function RotateItems( _
                           ByRef avMyHandles() As Integer, _
                           ByRef RotX As Single, _
                           ByRef RotY As Single, _
                           ByRef theta As Single, _
                           ByRef fRotateStay As Boolean) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If

        EraseZoomFiles()
        Dim AvRotate As New CyrazoRotate_t
        AvRotate.RotX = RotX
        AvRotate.RotY = RotY
        AvRotate.theta = theta
        oModSxdC.RedrawNewText()
        RotateItems = oCyrazoC.RotateItems(avMyHandles, AvRotate, fRotateStay)
        SetMousePointer()
        SetEventsNear()
    End Function

    Public Function MirrorItems( _
                            ByRef avMyHandles() As Integer, _
                            ByRef mirX1 As Single, _
                            ByRef mirY1 As Single, _
                            ByRef mirX2 As Single, _
                            ByRef mirY2 As Single) As Boolean
        ' Defaults fMirrorStay to False.
        Return MirrorItems(avMyHandles, mirX1, mirY1, mirX2, mirY2, False)
    End Function

    ''' <summary>
    ''' The mirror axis is the line through (mirX1, mirY1) and (mirX2, mirY2); fMirrorStay is passed
    ''' through unchanged.
    ''' </summary>
    Public Function MirrorItems( _
                          ByRef avMyHandles() As Integer, _
                          ByRef mirX1 As Single, _
                          ByRef mirY1 As Single, _
                          ByRef mirX2 As Single, _
                          ByRef mirY2 As Single, _
                          ByRef fMirrorStay As Boolean) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If


        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If

        EraseZoomFiles()
        Dim AvMirror As New CyrazoMirror_t
        AvMirror.mirX1 = mirX1
        AvMirror.mirY1 = mirY1
        AvMirror.mirX2 = mirX2
        AvMirror.mirY2 = mirY2
        oModSxdC.RedrawNewText()
        MirrorItems = oCyrazoC.MirrorItems(avMyHandles, AvMirror, fMirrorStay)
        SetMousePointer()
        SetEventsNear()
    End Function


    Public Function TransformItems( _
                            ByRef avMyHandles() As Integer, _
                            ByRef TransArr33(,) As Single) As Boolean
        ' Defaults fTransformStay to False.
        Return TransformItems(avMyHandles, TransArr33, False)
    End Function

    ''' <summary>
    ''' The 3x3 matrix is handed to the engine as given, with no checks here.
    ''' </summary>
    Public Function TransformItems( _
                            ByRef avMyHandles() As Integer, _
                            ByRef TransArr33(,) As Single, _
                            ByRef fTransformStay As Boolean) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If

        EraseZoomFiles()
        oModSxdC.RedrawNewText()
        TransformItems = oCyrazoC.TransformItems(avMyHandles, TransArr33, fTransformStay)
        SetMousePointer()
        SetEventsNear()
    End Function

    Public Function ScaleItems( _
                           ByRef avMyHandles() As Integer, _
                           ByRef SclBaseX As Single, _
                           ByRef SclBaseY As Single, _
                           ByRef ScaleX As Single, _
                           ByRef ScaleY As Single) As Boolean
        ' Defaults fScaleStay to False.
        Return ScaleItems(avMyHandles, SclBaseX, SclBaseY, ScaleX, ScaleY, False)
    End Function


    Public Function ScaleItems(ByRef avMyHandles() As Integer, _
                           ByRef SclBaseX As Single, _
                           ByRef SclBaseY As Single, _
                           ByRef ScaleX As Single, _
                           ByRef ScaleY As Single, _
                           ByRef fScaleStay As Boolean) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ' A zero factor borrows the other one. For example, ScaleX 2 with ScaleY 0 becomes a
        ' uniform scale of 2.
        If ScaleY = 0.0# Then ScaleY = ScaleX
        If ScaleX = 0.0# Then ScaleX = ScaleY
        ' After the two copies, ScaleY can still be 0 only if ScaleX was 0 too, so this exits when
        ' both factors are zero.
        If ScaleY = 0.0# And ScaleY = 0.0# Then Exit Function

        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If

        EraseZoomFiles()

        ' The base point goes into sclx1/scly1 and the factors into sclx2/scly2.
        Dim AvScale As New CyrazoScale_t
        AvScale.sclx1 = SclBaseX
        AvScale.scly1 = SclBaseY
        AvScale.sclx2 = ScaleX
        AvScale.scly2 = ScaleY
        oModSxdC.RedrawNewText()
        ScaleItems = oCyrazoC.ScaleItems(avMyHandles, AvScale, fScaleStay)
        SetMousePointer()
        SetEventsNear()
    End Function

    ''' <summary>
    ''' Unlike the other edit wrappers, this one also drops the zoom bitmap before erasing the zoom
    ''' files.
    ''' </summary>
    Public Function DeleteItems(ByRef avMyHandles() As Integer) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If

        If oAvControlsC.CheckActionHandles(avMyHandles) = True Then
            HideCyrazoControl()
        End If
        oBmpScreenC.DeleteZoomBitmap()
        EraseZoomFiles()
        DeleteItems = oCyrazoC.DeleteItems(avMyHandles)
        SetMousePointer()
        SetEventsNear()
    End Function

    ''' <summary>
    ''' The on-screen control is hidden unconditionally, since every item goes. The screen is
    ''' cleared after the engine call.
    ''' </summary>
    Public Function DeleteAllItems() As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        If oDimC.MagnifyOn = True Then
            EndMagnify()
        End If
        HideCyrazoControl()

        oBmpScreenC.DeleteZoomBitmap()
        EraseZoomFiles()


        DeleteAllItems = oCyrazoC.DeleteAllItems()
        oCyrazoC.ClearScreen()

        DemoMessage()
        SetMousePointer()
        SetEventsNear()

    End Function

    ''' <summary>
    ''' Deletes a drawing file from the data directory together with its block directory. It returns
    ''' True only when the .AVX file is gone afterwards, and False for an empty name, avIndex 0, the
    ''' file currently loaded, a missing file, or a file isCyrazoFile rejects.
    ''' </summary>
    Public Function DeleteCyrazoFile( _
                        ByRef sFileName As String) As Boolean
        Dim sDir As String
        Dim strName1 As String
        Dim FilePath As String
        Dim strXFile As String


        SetIndex()

        If avIndex = 0 Then Exit Function
        If Len(RTrim(sFileName)) = 0 Then Exit Function
        ' strName1 is the input name without its extension; the block directory is looked up from
        ' it rather than from the full path.
        strName1 = prgSxd4.TrimCyrazoExt(RTrim(sFileName))

        FilePath = prgSxd4.AddDataDir(sFileName, avIndex)
        ' The comparison is case-insensitive through UCase, so a different letter case still
        ' counts as the loaded file.
        If UCase(oCyrazoC.filename) = UCase(FilePath) Then Exit Function 'we are trying to delete current file in memory. We skip, but a good way is write a new NewText, close it and next delete the file and its blocks

        Dim xFileName As String

        ' Whatever extension was given is replaced with .AVX. For example, "Plan.xyz" resolved in
        ' the data directory becomes "...Plan.AVX".
        xFileName = prgSxd4.TrimCyrazoExt(FilePath) & ".AVX"
        If IsFile(xFileName) = True Then
            ' Only a file that isCyrazoFile accepts is deleted. Anything else returns False and
            ' is left in place.
            If prgSxd4.isCyrazoFile((xFileName)) = False Then
                Exit Function 'new "standard errors", if the file to delete is not an CyrazoFile, skip and exit
            Else

                DeleteFile((xFileName))

                sDir = Trim(oModSxd1C.sBlockDir(strName1))
                If Len(sDir) <> 0 Then

                    If LibFileIO.isDirectory((sDir)) = True Then
                        'deletes the blocks
                        On Error Resume Next
                        Kill(NormalizePath(sDir) & "*.*")
                        RemoveDirectory(sDir)
                    End If
                End If

                If IsFile(xFileName) = False Then DeleteCyrazoFile = True

            End If ' IsaVXFILE = False
        End If ' IsFile

    End Function

    ''' <summary>
    ''' When not started, errCode is set to 1. When disabled, it returns False with errCode
    ''' unchanged. This wrapper does not erase zoom files or hide the on-screen control.
    ''' </summary>
    Public Function DoCyrazoAction(ByRef InHandles() As Integer, _
                            ByRef vIn As Object, _
                            ByRef myAction As CyrazoCommand, _
                            ByRef fNewHandles As Boolean, _
                            ByRef OutHandles() As Integer, _
                            ByRef vOut As Object, _
                            ByRef errCode As Integer) As Boolean

        SetIndex()

        If fStart = False Then errCode = 1 : Exit Function
        If Enabled = False Then Exit Function

        If oDimC.MagnifyOn = True Then EndMagnify()

        DoCyrazoAction = oCyrazoC.DoCyrazoAction(InHandles, vIn, myAction, fNewHandles, OutHandles, vOut, errCode)
        SetMousePointer()
        SetEventsNear()
    End Function

    Public Function SnapToStepSet( _
                            ByRef stepX As Single, _
                            ByRef stepY As Single) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ' fAction is True only while the engine sets the snap steps.
        fAction = True
        SnapToStepSet = oCyrazoC.SnapToStepSet(stepX, stepY)
        fAction = False

    End Function

    Public Function ActionInProgress() As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ActionInProgress = oCyrazoC.ActionInProgress()

    End Function

    Public Function isSelected() As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        isSelected = oCyrazoC.isSelected()

    End Function

    ''' <summary>
    ''' Compares two polylines or shapes by their vertices and reports the relation in iAns. The
    ''' same handle twice gives In_p at once. It returns False for a zero handle, another item type,
    ''' a vertex read failure, or an answer of 0.
    ''' </summary>
    Public Function ComparePolygons( _
                    ByRef hMain As Integer, _
                    ByRef hSec As Integer, _
                    ByRef iAns As CyrazoPolygonsComp) As Boolean
        Dim xActArr() As Single
        Dim yActArr() As Single
        Dim zActArr() As Single
        Dim xSecArr() As Single
        Dim ySecArr() As Single
        Dim zSecArr() As Single
        Dim vType() As CyrazoItemType
        Dim ay As Integer
        Dim vData() As Object, vProp() As Object

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function
        If avIndex = 0 Then Exit Function
        If hMain = 0 Or hSec = 0 Then Exit Function 'requested handles
        If hMain = hSec Then
            iAns = CyrazoPolygonsComp.In_p
            ComparePolygons = True
            Exit Function
        End If

        ' iAns is reset first, so every later early exit leaves it at 0.
        iAns = 0
        ' A 1-based pair, slot 1 the main item and slot 2 the detail, as GetProperties fills it.
        Dim avMyHandles(2) As Integer
        avMyHandles(1) = hMain
        avMyHandles(2) = hSec

        If GetProperties(avMyHandles, vType, vProp, vData) = False Then Exit Function 'error properties
        For ay = 1 To 2
            If vType(ay) <> CyrazoItemType.Polyline_i And vType(ay) <> CyrazoItemType.Shape_i Then Exit Function
            ' With Option Strict Off, the Object in vData is converted to a Single array of the
            ' item's stored data.
            Dim vdtemp() As Single = vData(ay)
            If ay = 1 Then 'Main Trap
                If vType(ay) = CyrazoItemType.Polyline_i Then 'main polyline
                    If prgSxd4.GetCyrazoPolyLineVertices((vdtemp), xActArr, yActArr, zActArr) = False Then Exit Function
                Else 'main shape
                    If oMathC.GetCyrazoShapeVertices((vdtemp), xActArr, yActArr, zActArr, True) = False Then Exit Function
                End If

            Else 'Detail Trap

                If vType(ay) = CyrazoItemType.Polyline_i Then 'detail polyline
                    If prgSxd4.GetCyrazoPolyLineVertices((vdtemp), xSecArr, ySecArr, zSecArr) = False Then Exit Function
                Else 'detail shape
                    If oMathC.GetCyrazoShapeVertices((vdtemp), xSecArr, ySecArr, zSecArr, True) = False Then Exit Function
                End If
            End If
        Next ay

        ' Only x and y vertices are compared; the z arrays are filled but not passed.
        If prgSxd4.ApiComparePolygons(xActArr, yActArr, xSecArr, ySecArr, iAns, avIndex) = False Then Exit Function

        If iAns = 0 Then Exit Function
        ComparePolygons = True

    End Function



    Public Function GetHandlesUnderSelectCursor( _
                            ByRef avMyHandles() As Integer) As Integer
        ' Defaults to unsorted.
        Return GetHandlesUnderSelectCursor(avMyHandles, False)
    End Function

    Public Function GetHandlesUnderSelectCursor( _
                            ByRef avMyHandles() As Integer, _
                            ByRef fzSort As Boolean) As Integer

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        GetHandlesUnderSelectCursor = oCyrazoC.GetHandlesUnderSelectCursor(avMyHandles, fzSort)

    End Function
    Public Function GetHandlesUnderArea( _
                            ByRef avMyHandles() As Integer, _
                            ByRef xMin As Single, _
                            ByRef yMin As Single, _
                            ByRef xMax As Single, _
                            ByRef yMax As Single) As Integer
        ' Defaults to unsorted.
        Return GetHandlesUnderArea(avMyHandles, xMin, yMin, xMax, yMax, False)
    End Function


    Public Function GetHandlesUnderArea( _
                        ByRef avMyHandles() As Integer, _
                        ByRef xMin As Single, _
                        ByRef yMin As Single, _
                        ByRef xMax As Single, _
                        ByRef yMax As Single, _
                        ByRef fzSort As Boolean) As Integer

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        GetHandlesUnderArea = oCyrazoC.GetHandlesUnderArea(avMyHandles, xMin, yMin, xMax, yMax, fzSort)

    End Function


    Public Function GetBoundsSelectBox( _
                            ByRef xMinSel As Single, _
                            ByRef yMinSel As Single, _
                            ByRef xMaxSel As Single, _
                            ByRef yMaxSel As Single) As Boolean

        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ' Pass-through that fills the four ByRef bounds of the selection box.
        GetBoundsSelectBox = oCyrazoC.GetBoundsSelectBox(xMinSel, yMinSel, xMaxSel, yMaxSel)

    End Function
    'Note: this function works only in texts alignment tests because trims text's length
    'and this length is used as 1° approximation length of the text. If text is larger than
    'this size, its segments aren't selected because bounding box was smaller. This could lead
    'to errors if you need this function but does not to text.
    Public Function AlignItem( _
                        ByRef xMin As Single, _
                        ByRef yMin As Single, _
                        ByRef xMax As Single, _
                        ByRef yMax As Single, _
                        ByRef Handle As Integer, _
                        ByRef Align As CyrazoAlignConstants) As Boolean
        ' Erases zoom files and refreshes the pointer, but does not call SetEventsNear like the
        ' edit wrappers.
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        EraseZoomFiles()

        AlignItem = oCyrazoC.AlignItem(xMin, yMin, xMax, yMax, Handle, Align)
        SetMousePointer()

    End Function

    Public Function FitToCyrazo() As Boolean

        ' Here the fStart and Enabled checks run before SetIndex, the reverse of the other
        ' wrappers.
        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        SetIndex()

        FitToCyrazo = oCyrazoC.FitToCyrazo()

    End Function

    Public Function CurrentUndo( _
                            ByRef UndoType As CyrazoUndo) As Integer
        ' No fStart or Enabled guard, so the engine is asked even before start.
        SetIndex()

        CurrentUndo = oCyrazoC.CurrentUndo(UndoType)

    End Function

    Public Function CurrentRedo( _
                            ByRef RedoType As CyrazoUndo) As Integer
        ' Same as CurrentUndo, without the start and enable guards.
        SetIndex()

        CurrentRedo = oCyrazoC.CurrentRedo(RedoType)

    End Function

    Public Function CurrentXY( _
                        ByRef x As Single, _
                        ByRef y As Single) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function

        ' Pass-through that fills x and y with the engine's current point.
        CurrentXY = oCyrazoC.CurrentXY(x, y)

    End Function
    Public Function GetLineStartPoint(ByRef x As Single, _
                                     ByRef y As Single, _
                                     ByRef z As Single) As Boolean
        'Get actual line start vertex
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        ' Goes to oModSxdC rather than oCyrazoC, filling x, y and z.
        GetLineStartPoint = oModSxdC.GetLineStartPoint(x, y, z)

    End Function

    Public Function SingleToLong(ByRef xS As Single, _
                               ByRef yS As Single, _
                               ByRef xL As Integer, _
                               ByRef yL As Integer) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        ' Converts between the Single and Integer coordinate pairs by way of the engine.
        Return oCyrazoC.SingleToLong(xS, yS, xL, yL)

    End Function

    Public Function LongToSingle(ByRef xL As Integer, _
                               ByRef yL As Integer, _
                               ByRef xS As Single, _
                               ByRef yS As Single) As Boolean
        SetIndex()

        If fStart = False Then Exit Function
        If Enabled = False Then Exit Function


        LongToSingle = oCyrazoC.LongToSingle(xL, yL, xS, yS)

    End Function

#Region "Draw Calls for Borland TestCyrazoActiveX"
    Public Overloads Sub Draw_Line( _
        ByRef x1 As Single, _
        ByRef y1 As Single, _
        ByRef x2 As Single, _
        ByRef y2 As Single)

        ' -1 is passed for color, width and style.
        Draw_Line(x1, y1, x2, y2, CShort(-1), _
            CShort(-1), CShort(-1))
    End Sub

    ''' <summary>
    ''' Draws one line while temporarily changing the state. AutoOSnap is switched off, a color of
    ''' 256 or more is loaded into a palette slot, a style above 255 turns raster mode on, and
    ''' repaint flags are forced. Each of these is put back after the engine draws.
    ''' </summary>
    Public Overloads Sub Draw_Line( _
        ByRef x1 As Single, _
        ByRef y1 As Single, _
        ByRef x2 As Single, _
        ByRef y2 As Single, _
        ByRef iClr As Short, _
        ByRef iWidth As Short, _
        ByRef iStyle As Short)

        SetIndex()

        If fStart = False Then Exit Sub
        If Enabled = False Then Exit Sub
        If avIndex = 0 Then Exit Sub

        Dim lsav_iClr As Short
        Dim lsav_iWidth As Short
        Dim lsav_iStyle As Short
        Dim lAutoOSnapVal As Integer
        Dim lAutoOSnap As Short

        Dim iOriginal_Clr As Short 'must be necessary for return
        ' AutoOSnap is switched off while drawing and restored from lAutoOSnapVal at the end.
        lAutoOSnapVal = oPropC.AutoOSnap
        oPropC.AutoOSnap = 0

        iOriginal_Clr = iClr

        lAutoOSnap = -1

        Dim fCallSystemColor As Boolean
        Dim lPalClr As Integer
        Dim lOriginal_Pal_Clr As Integer

        ' A color of 256 or more is treated as a system color. Its value is taken from
        ' GetSystemColorX, and iClr becomes -1 so CheckColorEtc picks the slot.
        If iClr >= 256 Then

            EraseZoomFiles()

            lPalClr = GetSystemColorX(iClr)

            fCallSystemColor = True
            iClr = -1

        End If

        If iStyle > 255 Then
            ' Example: iStyle 258 becomes style 2 drawn with m_fRopOn True.
            iStyle = iStyle - 256
            oScreenGraphC.m_fRopOn = True
        Else
            oScreenGraphC.m_fRopOn = False
        End If

        prgSxd4.CheckColorEtc(iClr, iWidth, iStyle, lsav_iClr _
            , lAutoOSnap, avIndex)


        ' The palette slot left in iClr by CheckColorEtc is overwritten with the system color, and
        ' its old value is kept so it can be put back after drawing.
        If fCallSystemColor = True Then
            lOriginal_Pal_Clr = oPropC.GetPalColor(iClr)
            oPropC.SetPalColor(iClr, lPalClr)
            oPropC.PrepareColors()
        End If

        Dim avSav1 As Boolean  'must sav for restore initial values
        avSav1 = oDimC.RePaintOn

        ' RePaintOn and fNoPaintEvents are forced True only for the engine call, then restored to
        ' the caller's values.
        oDimC.RePaintOn = True
        Dim AVSav2 As Boolean  'must sav for restore initial values
        AVSav2 = oDimC.fNoPaintEvents
        oDimC.fNoPaintEvents = True

        oCyrazoC.Draw_Line(x1, y1, x2, y2, _
            iClr, iWidth, iStyle)

        oDimC.RePaintOn = avSav1
        oDimC.fNoPaintEvents = AVSav2

        If fCallSystemColor = True Then
            oPropC.SetPalColor(iClr, lOriginal_Pal_Clr)
            oPropC.PrepareColors()
        End If

        ' The ByRef color is put back so the caller sees its own value, not the slot chosen above.
        iClr = iOriginal_Clr
        oScreenGraphC.m_fRopOn = False


        oPropC.AutoOSnap = lAutoOSnapVal

        Return

    End Sub
#End Region

#End Region
End Class 'cCyrazo

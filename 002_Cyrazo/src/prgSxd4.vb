#Region "Imports"

Imports System
Imports System.IO

Imports Cyrazo.LibMath
Imports Cyrazo.LibFileIO
Imports Cyrazo.LibGen

#End Region

Partial Module prgSxd4

    Public Sub ReDrawSelectedItems(ByRef mIndex As Integer)
        Dim oSxd As cModSxd
        Dim oCyrazo As cCyrazoNav
        Dim MyHandlesArr() As Integer
        Dim shtTemp As Short
        Dim shtOption As Short
        Dim fActHid As Boolean
        Dim lUBound As Integer

        oSxd = prgGlobals.oModSxd(mIndex)
        shtOption = 1
        fActHid = False
        lUBound = oSxd.GetAllHandles(MyHandlesArr, shtOption, fActHid)
        ' With no handles returned, nothing is redrawn.
        If lUBound = 0 Then Exit Sub
        shtTemp = -1
        oCyrazo = prgGlobals.oCyrazo(mIndex)
        oCyrazo.RedrawItems(MyHandlesArr, shtTemp, CyrazoItemType.Any_i)
    End Sub

    Public Sub ShowBoxWithCross(ByVal xb1 As Single, ByVal yb1 As Single, ByVal xb2 As Single, ByVal yb2 As Single, ByRef atr As Short, ByRef fCrossOn As Boolean, ByRef mIndex As Integer)
        Dim angle As Single

        '
        'Description: draws a selectBox with or without a cross
        '(depending on fCrossOn value) the 2 corners needed
        '
        'Parameters:
        '   - xb1, yb1: the coordinates of the starting point
        '     << Q3_SELECTBOX structure
        '   - xb2, yb2: the coordinates of the end point
        '     << Q3_SELECTBOX structure
        '   - atr: the color "atr" to use;
        '     <required>
        '   - fCrossOn: if True draws the box with cross; if False draws the box without cross;
        '     <required>
        '
        'history note:
        '   var_version 05/02/2003
        '       enhancements:
        '       -changed from subroutine SbsShowBoxWithCross to non-botched,
        '         better method: function ShowBoxWithCross
        '       -added parameter atr
        '       -added parameter fCrossOn
        '       -added History Note
        '
        If fCrossOn = False Then
            'DRAW SELECTBOX
            LibMath.SwapSingle(xb1, yb1, xb2, yb2)
            prgGlobals.oModSxd(mIndex).SxdLine(xb1, yb1, xb1, yb2, atr)
            prgGlobals.oModSxd(mIndex).SxdLine(xb1, yb2, xb2, yb2, atr)
            prgGlobals.oModSxd(mIndex).SxdLine(xb2, yb2, xb2, yb1, atr)
            prgGlobals.oModSxd(mIndex).SxdLine(xb2, yb1, xb1, yb1, atr)
        Else
            'DRAW SELECTBOX WITH CROSS
            prgGlobals.oMath(mIndex).LineInclination(xb2, yb2, xb1, yb1, angle)
            ' The inclination above is taken from the corners in the order they were given, before
            ' this swap.
            LibMath.SwapSingle(xb1, yb1, xb2, yb2)
            ' Only one turn is removed. An angle still above 360 draws nothing, and a negative
            ' angle falls into the first branch.
            If angle > 360 Then angle = angle - 360
            ' Each angle range draws just two of the four sides.
            If angle <= 90 Then
                prgGlobals.oModSxd(mIndex).SxdLine(xb1, yb1, xb1, yb2, atr)
                prgGlobals.oModSxd(mIndex).SxdLine(xb2, yb1, xb1, yb1, atr)
            ElseIf angle <= 180 Then
                prgGlobals.oModSxd(mIndex).SxdLine(xb2, yb2, xb2, yb1, atr)
                prgGlobals.oModSxd(mIndex).SxdLine(xb2, yb1, xb1, yb1, atr)
            ElseIf angle <= 270 Then
                prgGlobals.oModSxd(mIndex).SxdLine(xb1, yb2, xb2, yb2, atr)
                prgGlobals.oModSxd(mIndex).SxdLine(xb2, yb2, xb2, yb1, atr)
            ElseIf angle <= 360 Then
                prgGlobals.oModSxd(mIndex).SxdLine(xb1, yb1, xb1, yb2, atr)
                prgGlobals.oModSxd(mIndex).SxdLine(xb1, yb2, xb2, yb2, atr)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the old box onto the new one for the given handles. An unchanged size gives a pure
    ''' move, otherwise a scale matrix is used. Returns False for no handles, an old box with no
    ''' size, or a cancel from a before event.
    ''' </summary>
    Public Function CyrazoStretchItems(ByRef avMyHandles() As Integer, ByRef pStretch As CyrazoStretch_t, ByRef myIndex As Integer) As Boolean
        Dim zMove As CyrazoMove_t
        Dim mTrans12(,) As Single
        Dim TransTEMP(,) As Single
        Dim xScale As Single
        Dim yScale As Single
        Dim fEnabled As Boolean
        Dim shtFrompoint As Short

        ' An upper bound of 0 means there are no handles, since index 0 is not used.
        If UboundLngX(avMyHandles) = 0 Then Exit Function

        ' When FnzeroM returns 1 for both extent differences, width and height are unchanged, so
        ' this is a pure move done by MoveItems with no matrix. Example: old x 0..10 and new x
        ' 3..13 give xDist 3.
        If FnzeroM((pStretch.xNewMax - pStretch.xNewMin) - (pStretch.xOldMax - pStretch.xOldMin)) = 1 Then
            If FnzeroM((pStretch.yNewMax - pStretch.yNewMin) - (pStretch.yOldMax - pStretch.yOldMin)) = 1 Then
                'This is a simple move, no resize, just move cyrazoObjects
                '------------------------------------------------------------------
                zMove.xDist = (pStretch.xNewMin - pStretch.xOldMin)
                zMove.yDist = (pStretch.yNewMin - pStretch.yOldMin)
                prgGlobals.oModEvents(myIndex).RaiseEventBeforeMove(zMove.xDist, zMove.yDist, fEnabled)
                ' A True flag back from the before-move handler cancels the move, and the function
                ' returns False.
                If fEnabled = True Then Exit Function
                ' Events are paused and the region transform flag is set only around the item call
                ' and cleared right after it. An exit added between these lines would leave both
                ' flags set.
                prgGlobals.oDim(myIndex).PauseRaiseEvents = True
                prgGlobals.oDim(myIndex).RegionTransformOn = True
                CyrazoStretchItems = prgGlobals.oCyrazo(myIndex).MoveItems(avMyHandles, zMove)
                prgGlobals.oDim(myIndex).RegionTransformOn = False
                prgGlobals.oDim(myIndex).PauseRaiseEvents = False
                Exit Function
            End If
        End If

        'STEP 1: DEFINE THE STRETCH MATRIX
        '--------------------------------------------------
        ReDim mTrans12(3, 3)
        'initialize to identity mat
        LibMath.MATidn(mTrans12)

        ' Both old extents are nonzero here, so neither division below can divide by zero.
        ' Example: old y 0..4 and new y 0..2 give yScale 0.5.
        If (pStretch.xOldMax - pStretch.xOldMin <> 0) And (pStretch.yOldMax - pStretch.yOldMin <> 0) Then
            'BOTH Xs and Ys are unequal, so STRETCH
            '--------------------------------------------------
            xScale = (pStretch.xNewMax - pStretch.xNewMin) / (pStretch.xOldMax - pStretch.xOldMin)
            yScale = (pStretch.yNewMax - pStretch.yNewMin) / (pStretch.yOldMax - pStretch.yOldMin)

            ' Tests run in order and the first match wins. The first four cases keep one old
            ' corner in place and scale about it. The later cases match a new edge that lands on
            ' the opposite old edge, which means the box was dragged through itself, so the scale
            ' on that axis is negated.
            If FnzeroS(pStretch.xNewMin - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMin) = 1 Then
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, yScale, pStretch.xNewMin, pStretch.yNewMin, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMax) = 1 Then
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, yScale, pStretch.xNewMax, pStretch.yNewMax, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMax) = 1 Then
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, yScale, pStretch.xNewMin, pStretch.yNewMax, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMin) = 1 Then
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, yScale, pStretch.xNewMax, pStretch.yNewMin, shtFrompoint, mTrans12)

            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMax) = 1 Then
                'the lower right scale corner moved beyond the upper right scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, -yScale, pStretch.xNewMax, pStretch.yNewMin, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMin) = 1 Then
                'the upper left scale corner moved beyond the upper right scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, -yScale, pStretch.xNewMin, pStretch.yNewMax, shtFrompoint, mTrans12)

            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMin) = 1 Then
                'the lower right scale corner moved beyond the lower left scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, yScale, pStretch.xNewMin, pStretch.yNewMin, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMax) = 1 Then
                'the upper left scale corner moved beyond the lower left scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, yScale, pStretch.xNewMax, pStretch.yNewMax, shtFrompoint, mTrans12)

            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMax) = 1 Then
                'the lower right scale corner moved beyond the upper left scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, -yScale, pStretch.xNewMin, pStretch.yNewMin, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMin) = 1 Then
                'the upper left scale corner moved beyond the lower right scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, -yScale, pStretch.xNewMax, pStretch.yNewMax, shtFrompoint, mTrans12)

            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMax) = 1 Then
                'the lower right scale corner moved beyond the upper left scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, -yScale, pStretch.xNewMax, pStretch.yNewMin, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMin) = 1 Then
                'the upper left scale corner moved beyond the lower right scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, -yScale, pStretch.xNewMin, pStretch.yNewMax, shtFrompoint, mTrans12)

            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMin) = 1 Then
                'the upper right scale corner moved beyond the lower right scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, -yScale, pStretch.xNewMax, pStretch.yNewMax, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMax) = 1 Then
                'the upper left scale corner moved beyond the lower left scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(xScale, -yScale, pStretch.xNewMin, pStretch.yNewMin, shtFrompoint, mTrans12)

            ElseIf FnzeroS(pStretch.xNewMin - pStretch.xOldMax) = 1 And FnzeroS(pStretch.yNewMax - pStretch.yOldMax) = 1 Then
                'the  lower right scale corner moved beyond the upper left scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, yScale, pStretch.xNewMin, pStretch.yNewMax, shtFrompoint, mTrans12)
            ElseIf FnzeroS(pStretch.xNewMax - pStretch.xOldMin) = 1 And FnzeroS(pStretch.yNewMin - pStretch.yOldMin) = 1 Then
                'the upper left scale corner moved beyond the lower right scale corner
                prgGlobals.oMath(myIndex).Scale2dMat(-xScale, yScale, pStretch.xNewMax, pStretch.yNewMin, shtFrompoint, mTrans12)

            Else
                ReDim TransTEMP(3, 3)
                'Put the stretch in the Transform matrix and the move in the TEMP matrix
                With prgGlobals.oMath(myIndex)
                    shtFrompoint = 0
                    ' In the general case the scale is taken about the old min corner and the move
                    ' is the offset between the min corners. Example: old x 0..10 and new x 5..25
                    ' give xScale 2 and a move of 5, so 0 maps to 5 and 10 maps to 25.
                    .Scale2dMat(xScale, yScale, pStretch.xOldMin, pStretch.yOldMin, shtFrompoint, mTrans12)
                    .Move2dMat((pStretch.xNewMin - pStretch.xOldMin), (pStretch.yNewMin - pStretch.yOldMin), shtFrompoint, TransTEMP)
                    .MATmul(mTrans12, TransTEMP, shtFrompoint)
                    .MATputRes(mTrans12, shtFrompoint)
                End With
            End If

        ElseIf pStretch.xOldMax - pStretch.xOldMin = 0 And pStretch.yOldMax - pStretch.yOldMin = 0 Then
            ' An old box with no size on either axis gives no ratio to scale by, so nothing is
            ' changed, no event is raised and the result stays False.
            Exit Function
        Else
            'ONLY ONE OF Xs AND Ys HAS AN EXTENT, SO STRETCH ALONG IT AND MOVE
            '--------------------------------------------------------------
            If pStretch.xOldMax - pStretch.xOldMin <> 0 Then
                ' The axis with no old extent gets a scale of 0, because a ratio there would
                ' divide by zero.
                xScale = (pStretch.xNewMax - pStretch.xNewMin) / (pStretch.xOldMax - pStretch.xOldMin)
                yScale = 0
            Else
                ' On this branch exactly one old extent is zero, so this test always holds when
                ' the x test above fails.
                If pStretch.yOldMax - pStretch.yOldMin <> 0 Then
                    xScale = 0
                    yScale = (pStretch.yNewMax - pStretch.yNewMin) / (pStretch.yOldMax - pStretch.yOldMin)
                End If
            End If
            ReDim TransTEMP(3, 3)
            With prgGlobals.oMath(myIndex)
                shtFrompoint = 0
                .Scale2dMat(xScale, yScale, pStretch.xOldMin, pStretch.yOldMin, shtFrompoint, mTrans12)
                .Move2dMat((pStretch.xNewMin - pStretch.xOldMin), _
                        (pStretch.yNewMin - pStretch.yOldMin), shtFrompoint, TransTEMP)
                .MATmul(mTrans12, TransTEMP, shtFrompoint)
                .MATputRes(mTrans12, shtFrompoint)
            End With
        End If

        'STEP 2: UPDATE THE iNTERNAL DRAWING
        '--------------------------------------------------

        Call prgGlobals.oModEvents(myIndex).RaiseEventBeforeTransform(mTrans12, fEnabled)

        ' A True flag back from the before-transform handler cancels the change, and the function
        ' returns False.
        If fEnabled = True Then Exit Function

        prgGlobals.oDim(myIndex).PauseRaiseEvents = True
        prgGlobals.oDim(myIndex).RegionTransformOn = True
        CyrazoStretchItems = prgGlobals.oCyrazo(myIndex).TransformItems(avMyHandles, mTrans12, False)
        prgGlobals.oDim(myIndex).RegionTransformOn = False
        prgGlobals.oDim(myIndex).PauseRaiseEvents = False

    End Function

    Public Function CyrazoIsSelectedItem(ByRef Handle As Integer, ByRef myIndex As Integer) As Boolean
        Dim shtOption As Short

        ' Return True, If the Item is selected.
        '-----------------------------------------------------------------------
        If Handle <= 0 Then Exit Function

        prgGlobals.oDim(myIndex).fExitAction = True

        ' ShowObjects reports a match by setting CheckHandle to -1. Any other value after the pass
        ' means the handle is not selected.
        prgGlobals.oDim(myIndex).CheckHandle = Handle
        shtOption = 0
        Call prgGlobals.oModSxd(myIndex).ShowObjects(shtOption)

        prgGlobals.oDim(myIndex).fExitAction = False

        If prgGlobals.oDim(myIndex).CheckHandle = -1 Then CyrazoIsSelectedItem = True
        ' CheckHandle is cleared so later ShowObjects passes do not go on checking this handle.
        prgGlobals.oDim(myIndex).CheckHandle = 0

    End Function

    Public Function CyrazoRedrawHandles(ByRef avMyHandles() As Integer, ByRef ShColor As Short, ByRef myItemType As CyrazoItemType, ByRef myIndex As Integer) As Boolean
        Dim shtOption As Short

        ' RedrawAllItems is cleared first, so a failed SetInHandles returns False without it left
        ' set from an earlier call.
        prgGlobals.oDim(myIndex).RedrawAllItems = False
        'pass the handle array and check the upper bound to see if it has elements
        'if so, then  pass to the be redrawn items
        '-----------------------------------------------------------------------
        If UboundLngX(avMyHandles) = 0 Then
            ' An empty handle array redraws every item rather than none.
            prgGlobals.oDim(myIndex).RedrawAllItems = True
        ElseIf prgGlobals.oModSxd(myIndex).SetInHandles(avMyHandles) = False Then
            Exit Function
        End If

        prgGlobals.oCyrazo(myIndex).Command = CyrazoCommand.RedrawHandles_i

        prgGlobals.oDim(myIndex).fExitAction = True
        prgGlobals.oDim(myIndex).RedrawHandles = True

        prgGlobals.oDim(myIndex).ShowClr = ShColor
        prgGlobals.oDim(myIndex).ItemType = myItemType

        shtOption = 0
        Call prgGlobals.oModSxd(myIndex).ShowObjects(shtOption)

        ' The color, item type and redraw flags are reset after the pass so later ShowObjects
        ' calls are not affected.
        prgGlobals.oDim(myIndex).ShowClr = -1
        prgGlobals.oDim(myIndex).ItemType = CyrazoItemType.Any_i
        prgGlobals.oDim(myIndex).RedrawHandles = False

        prgGlobals.oDim(myIndex).RedrawAllItems = False
        prgGlobals.oDim(myIndex).fExitAction = False

        CyrazoRedrawHandles = True

    End Function

    Public Function FindLongInLongArr(ByRef mLong As Integer, ByRef mLongArr() As Integer, _
            ByRef lPos As Integer, ByRef ArrRecs As Integer) As Boolean
        Dim lStarted As Integer
        Dim lArrUBound As Integer

        'returns True if found mLong number in the
        'array mLongArr() whose size is ArrRecs.
        '
        'if in mLongArr() the mLong is not sorted in any way, pass 0 in ArrRecs
        'like this: call FindLongInLongArr(myLong, mylongArr, lpos, 0).
        '
        'if the mLongArr() is sorted in any way pass the actual number
        'of records to the ArrRecs like this: call FindLongInLongArr(myLong, mylongArr,lpos,ArrRecs)

        lArrUBound = UboundLngX(mLongArr)
        If lArrUBound = 0 Then Exit Function

        lStarted = 1
        ' ArrRecs is ByRef, so when 0 is passed the caller's variable is set to the array's upper
        ' bound.
        If ArrRecs = 0 Then ArrRecs = UboundLngX(mLongArr)

        If ArrRecs <> 0 Then
            ' Fast path for arrays where a value sits at its own index, e.g. arr(3) = 3 gives lPos
            ' 3 without a search. AndAlso stops the index read when mLong is past either bound.
            If (mLong <= ArrRecs) And (mLong <= lArrUBound) AndAlso mLongArr(mLong) = mLong Then
                'mLong is equal to array record
                FindLongInLongArr = True
                lPos = mLong
            ElseIf Not (((lStarted > ArrRecs) Or (lStarted < 1)) Or (ArrRecs = 0)) Then
                'search for mLong through array mLongArr
                lPos = Array.IndexOf(mLongArr, mLong, lStarted)
                ' IndexOf starts at 1, skipping slot 0, and scans to the end of the array whatever
                ' ArrRecs says. A miss sets lPos to -1.
                If lPos > 0 Then FindLongInLongArr = True
            End If
        End If

    End Function

    Public Function FindSingleInSingleArr(ByRef mSingle As Single, ByRef mSingleArr() As Single, _
            ByRef lPos As Integer) As Boolean
        Dim lStarted As Integer
        Dim lArrUBound As Integer

        'returns True if found mSingle number in one of the
        'arrays mSingleArr() whose size is bigger than 0

        lStarted = 1

        lArrUBound = UboundSngX(mSingleArr)
        If lArrUBound = 0 Then Exit Function

        ' With lStarted fixed at 1, this test fails only for a negative upper bound.
        If Not ((lStarted > (lArrUBound)) Or (lStarted < 1) Or (lArrUBound = 0)) Then

            'search for mSingle through array mSingleArr
            lPos = Array.IndexOf(mSingleArr, mSingle, lStarted)

            ' IndexOf compares Singles exactly, so a value that differs in the last bit is not
            ' found. A miss sets lPos to -1.
            If lPos > 0 Then FindSingleInSingleArr = True

        End If

    End Function

    Public Function CyrazoHandlesUnderSelect(ByRef avMyHandles() As Integer, _
            ByRef fzSort As Boolean, ByRef myIndex As Integer) As Integer
        'InMyHandles array will hold  item handles that will be returned to the user.

        Dim shtCommand As Short
        Dim cyMouseUser As Short
        Dim cxMouseUser As Short
        Dim HandleCount As Integer
        Dim MyOrderSel() As Integer

        Dim xminVal As Single
        Dim yminVal As Single
        Dim xmaxVal As Single
        Dim ymaxVal As Single
        Dim xminValPass As Single
        Dim yminValPass As Single
        Dim xmaxValPass As Single
        Dim ymaxValPass As Single

        Dim xminv As Integer
        Dim yminv As Integer
        Dim xmaxv As Integer
        Dim ymaxv As Integer
        Dim Stclr As Short
        Dim mselect As Short
        Dim selectw As Short
        Dim selecton As Short
        Dim horind As Single

        ' The clip handle buffer is emptied before and after, so handles from an earlier pass are
        ' never returned and this pass's handles are not left behind.
        prgGlobals.oModSxd(myIndex).EraseClipHandlesArr()

        prgGlobals.oModCyrazo(myIndex).MousePosition(cxMouseUser, cyMouseUser)

        If prgGlobals.oModCyrazo(myIndex).fMouseIsOver(cxMouseUser, cyMouseUser) = True Then

            prgGlobals.oDim(myIndex).fExitAction = True

            prgGlobals.oModSxd(myIndex).GetSelectBoxBounds(xminVal, yminVal, xmaxVal, ymaxVal)

            'remember the current data of the selectBox
            prgGlobals.oModSxd(myIndex).GetSelectBoxData(xminv, yminv, xmaxv, ymaxv, Stclr, mselect, selectw, selecton, horind)

            'convert the selectbox values in the user system of Coords
            SelectStaurosBounds(cxMouseUser, selectw, horind, cyMouseUser, xminv, yminv, xmaxv, ymaxv, Stclr, mselect, selecton, xminValPass, yminValPass, xmaxValPass, ymaxValPass, myIndex)
            ' For the collecting pass the box is replaced with the mouse box in user coordinates.
            ' The saved bounds are put back after the pass.
            prgGlobals.oModSxd(myIndex).SetSelectBoxBounds(xminValPass, yminValPass, xmaxValPass, ymaxValPass)

            prgGlobals.oDim(myIndex).GetClipHandles = True

            shtCommand = 0
            prgGlobals.oModSxd(myIndex).ShowObjects(shtCommand)

            prgGlobals.oModSxd(myIndex).SetSelectBoxBounds(xminVal, yminVal, xmaxVal, ymaxVal)

            prgGlobals.oDim(myIndex).GetClipHandles = False
            prgGlobals.oModSxd(myIndex).GetClipHandlesArr(avMyHandles, MyOrderSel)

            HandleCount = UboundLngX(avMyHandles)

            'use order selection to sort the handle
            If fzSort And HandleCount > 1 Then ShortLongArray(avMyHandles, MyOrderSel)

            CyrazoHandlesUnderSelect = HandleCount

            prgGlobals.oDim(myIndex).fExitAction = False
        Else
            ' -1 means fMouseIsOver reported False, which is distinct from 0 handles found.
            CyrazoHandlesUnderSelect = -1
        End If

        prgGlobals.oModSxd(myIndex).EraseClipHandlesArr()

    End Function

    Public Sub ShortLongArray(ByRef avMyHandles() As Integer, ByRef zOrderSel() As Integer)
        Dim i As Integer
        Dim MaxHandles As Integer
        Dim zLvArr(,) As Integer

        MaxHandles = UboundLngX(avMyHandles)
        ' With one handle or none there is nothing to order.
        If MaxHandles <= 1 Then Exit Sub
        ' Row 1 holds each handle and row 2 its selection order, so the sort moves each pair
        ' together. Only row 1 is copied back. zOrderSel must hold at least as many entries as
        ' avMyHandles, from index 1.
        ReDim zLvArr(2, MaxHandles)
        For i = 1 To MaxHandles
            zLvArr(1, i) = avMyHandles(i)
            zLvArr(2, i) = zOrderSel(i)
        Next i

        vbQuickSortLong2(zLvArr, 1, MaxHandles)

        For i = 1 To MaxHandles
            avMyHandles(i) = zLvArr(1, i)
        Next i

    End Sub

    Public Sub SelectStaurosBounds(ByRef xms As Short, ByRef selectw As Short, ByRef horind As Object, ByRef yms As Short, ByRef xminv As Integer, ByRef yminv As Integer, ByRef xmaxv As Integer, ByRef ymaxv As Integer, ByRef Stclr As Short, ByRef mselect As Short, ByRef selecton As Short, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single, ByRef myIndex As Integer)
        Dim zdum1 As Short
        Dim zdum2 As Short
        Dim zdum3 As Short
        Dim zdum4 As Short
        Dim xDum As Single

        'build the coordinates of the extremes of the selectbox on the screenSystem

        zdum1 = (xms - selectw)
        ' The box is a square of half-side selectw around the mouse: mouse 100,50 with selectw 4
        ' gives 96,46 to 104,54. The sums are Short, so a result outside -32768..32767 raises an
        ' overflow.
        zdum2 = (yms - selectw)
        zdum3 = (xms + selectw)
        zdum4 = (yms + selectw)
        prgGlobals.oModSxd2(myIndex).CheckRangePoints(zdum1, zdum2, zdum3, zdum4, xminv, yminv, xmaxv, ymaxv)

        'change the coordinates from screenSyatem to userSystem
        '-----------------------------------------------------------------------
        prgGlobals.oModSxd(myIndex).SxdMouseXY(zdum1, zdum2, selx1m, sely1m, xDum)

        '-----------------------------------------------------------------------
        prgGlobals.oModSxd(myIndex).SxdMouseXY(zdum3, zdum4, selx2m, sely2m, xDum)

        LibMath.SwapSingle(selx1m, sely1m, selx2m, sely2m)

    End Sub

    Public Function GetNowSelectBoxBounds(ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef sely2m As Single, ByRef myIndex As Integer) As Boolean
        Dim cxMouseUser As Short
        Dim cyMouseUser As Short
        Dim xminv As Integer
        Dim yminv As Integer
        Dim xmaxv As Integer
        Dim ymaxv As Integer
        Dim Stclr As Short
        Dim mselect As Short
        Dim selectw As Short
        Dim selecton As Short
        Dim horind As Single

        'It is called when the bounds of the selectbox need to be retrieved only
        'if teh current user system is the same with the dwg. values
        prgGlobals.oModCyrazo(myIndex).MousePosition(cxMouseUser, cyMouseUser)

        ' When fMouseIsOver reports False, the result is False and the four outputs keep their
        ' incoming values.
        If prgGlobals.oModCyrazo(myIndex).fMouseIsOver(cxMouseUser, cyMouseUser) = True Then
            prgGlobals.oModSxd(myIndex).GetSelectBoxData(xminv, yminv, xmaxv, ymaxv, Stclr, mselect, selectw, selecton, horind)
            SelectStaurosBounds(cxMouseUser, selectw, horind, cyMouseUser, xminv, yminv, xmaxv, ymaxv, Stclr, mselect, selecton, selx1m, sely1m, selx2m, sely2m, myIndex)
            GetNowSelectBoxBounds = True
        End If

    End Function

    Public Function CyrazoHandlesUnderBox(ByRef avMyHandles() As Integer, _
    ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, _
    ByRef fzSort As Boolean, _
    ByRef myIndex As Integer) As Integer

        Dim shtCommand As Short
        Dim HandleCount As Integer
        Dim MyOrderSel() As Integer

        Dim xminValPass As Single
        Dim yminValPass As Single
        Dim xmaxValPass As Single
        Dim ymaxValPass As Single

        'InMyHandles array will hold  item handles that will be returned to the user.

        prgGlobals.oModSxd(myIndex).EraseClipHandlesArr()

        ' A box with no width or height returns -1 before any flag or bound is changed.
        If xMin = xMax Or yMin = yMax Then
            CyrazoHandlesUnderBox = -1
            Exit Function
        End If

        prgGlobals.oDim(myIndex).fExitAction = True

        ' The current select box bounds are saved here and restored after the pass, so the query
        ' leaves the box as it was.
        prgGlobals.oModSxd(myIndex).GetSelectBoxBounds(xminValPass, yminValPass, xmaxValPass, ymaxValPass)
        prgGlobals.oDim(myIndex).GetClipHandles = True

        prgGlobals.oModSxd(myIndex).SetSelectBoxBounds(xMin, yMin, xMax, yMax)

        shtCommand = 0
        prgGlobals.oModSxd(myIndex).ShowObjects(shtCommand)

        prgGlobals.oDim(myIndex).GetClipHandles = False

        prgGlobals.oModSxd(myIndex).SetSelectBoxBounds(xminValPass, yminValPass, xmaxValPass, ymaxValPass)

        prgGlobals.oModSxd(myIndex).GetClipHandlesArr(avMyHandles, MyOrderSel)

        HandleCount = UboundLngX(avMyHandles)

        'use order selection to sort the handle
        If fzSort And HandleCount > 1 Then ShortLongArray(avMyHandles, MyOrderSel)

        CyrazoHandlesUnderBox = HandleCount
        prgGlobals.oDim(myIndex).fExitAction = False

        prgGlobals.oModSxd(myIndex).EraseClipHandlesArr()

    End Function

    Public Function CreateTempDirectory() As String
        ' On any error the result is set to an empty string and Resume Next continues at the next
        ' statement, so the later steps still run.
        On Error GoTo CreateTempDirectory_Error

        Dim sDirName As String
        Dim sPrefix As String
        Dim sTempFilePath As String

        sPrefix = "@AV"
        sTempFilePath = GetTempFile(sPrefix, vbNullString)
        ' Deleting the temp file frees its name for the folder. The loop repeats until that name
        ' is free.
        DeleteFile(sTempFilePath)

        Do While IsFile(sTempFilePath) = True
            'file must not exist in the temp directory
            sTempFilePath = GetTempFile(sPrefix, vbNullString)
            DeleteFile(sTempFilePath)
        Loop

        If Len(sTempFilePath) Then
            MkDir(sTempFilePath)
            ' The returned path ends in a backslash, and it is returned only when the folder
            ' exists.
            sDirName = sTempFilePath & "\"
            If isDirectory(sDirName) Then
                CreateTempDirectory = sDirName
            End If
        End If

        Exit Function

CreateTempDirectory_Error:

        CreateTempDirectory = vbNullString
        Resume Next

    End Function

    Public Function AddDataDir(ByVal sFile As String, ByVal myIndex As Integer) As String

        Dim sResult As String
        Dim sBuffer As String
        Dim sDataPath As String
        Dim i As Short

        ' A path this machine's dialogs give ("/" folders) is read as one with "\" folders.
        sFile = Replace(RTrim(sFile), "/", "\")
        sResult = TrimCyrazoExt(sFile)

        ' The trimmed name is the default result. The branches below only clear it, or prefix the
        ' data folder when there is no folder part.
        AddDataDir = sResult

        If Len(sResult) = 0 Then Exit Function

        sDataPath = Trim(prgGlobals.oDim(myIndex).sDataDir)

        ' With no data folder set, the current folder is used.
        If Len(sDataPath) = 0 Then
            sDataPath = NormalizePath(CurDir())
        End If

        If InStr(sResult, "\") Then
            'sResult contains directory info.
            sBuffer = TrimCyrazoExt(sResult)
            ' Only the last backslash is acted on, and every branch leaves the loop. As a side
            ' effect sDataDir changes for later calls, while the returned name keeps its folder
            ' part as given.
            For i = Len(sBuffer) To 1 Step -1
                If Mid(sBuffer, i, 1) = "\" Then
                    ' A name like "\file" has its only backslash first. If the current folder has
                    ' a drive root such as "C:\", the data folder becomes that root and the name
                    ' is returned. Otherwise the result is empty. A lone "\" falls to the last
                    ' branch.
                    If i = 1 And Not (Len(sBuffer) = 1) Then
                        If Mid(CurDir(), 3, 1) = "\" Then
                            prgGlobals.oDim(myIndex).sDataDir = Mid(CurDir(), 1, 3)
                            Exit For
                        End If
                        AddDataDir = vbNullString
                        Exit For
                    ElseIf i <> Len(sBuffer) Then
                        ' Example: "maps\site1" gives "maps\" as the data folder when that folder
                        ' exists, and "maps\site1" is returned unchanged.
                        sDataPath = Mid(sBuffer, 1, i)
                        If isDirectory(sDataPath) Then
                            prgGlobals.oDim(myIndex).sDataDir = sDataPath
                            Exit For
                        ElseIf Mid(CurDir(), 3, 1) = "\" Then
                            prgGlobals.oDim(myIndex).sDataDir = Mid(CurDir(), 1, 3)
                            Exit For
                        Else
                            AddDataDir = vbNullString
                            Exit For
                        End If
                    Else
                        ' A trailing backslash leaves no file name, so the result is empty.
                        AddDataDir = vbNullString
                        Exit For
                    End If
                End If
            Next i
        Else
            'sResult does not contain directory info.
            sBuffer = NormalizePath(sDataPath) & sResult
            sBuffer = TrimCyrazoExt(sBuffer)
            AddDataDir = sBuffer
        End If

    End Function

    Public Function isCyrazoFile(ByRef sFilePath As String) As Boolean
        Dim sHeaderID As String
        Dim nFN As Short

        ' Any error jumps to No_file, and the result stays False.
        On Error GoTo No_file

        isCyrazoFile = False

        'If invalid filepath or file does not exist exit with False result.
        If Not (LibFileIO.IsFile(sFilePath)) Then Exit Function

        nFN = FreeFile()

        FileOpen(nFN, sFilePath, OpenMode.Binary)

        'Get the Cyrazo Header ID.
        sHeaderID = Space(5)
        ' Space(5) sets the read length. With True the string is read as fixed length, so five
        ' bytes are read from the start of the file.
        FileGet(nFN, sHeaderID, -1, True)

        'Close the file.
        LibFileIO.FileClose(nFN)

        ' Only characters 3 to 5 are compared with "AVX", ignoring case. The first two characters
        ' are not checked.
        If UCase(Mid(sHeaderID, 3, 3)) <> "AVX" Then Exit Function
        isCyrazoFile = True

        Exit Function
No_file:
        LibFileIO.FileClose(nFN)
    End Function

End Module

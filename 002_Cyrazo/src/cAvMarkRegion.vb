Option Strict Off
Option Explicit On
''' <summary>
''' Keeps nine GDI rectangle regions: four corner handles, four edge-midpoint handles and one centre
''' handle around a bounding rectangle. InitRegions must run before SetBoundingRegion, Draw and
''' ClickMark do anything.
''' </summary>
Friend Class cAvMarkRegion
    Private m_Index As Integer
    ' Property to hold the Index of the controls object array element (if applicable)
    Public Property avIndex() As Integer
        Get
            ' A stored index of zero is treated as unset and replaced from o_index on every read.
            If m_Index = 0 Then
                m_Index = o_index
            End If
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property

    Private Sub Class_Terminate_Renamed()
        Call KillRegions()
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
    ' Temporary routine to save coding errors.
    Private Sub Class_Initialize_Renamed()
        'temp add
        Me.avIndex = o_index
        'temp add end
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private mhRegion() As Integer
    Private mlRegions As Integer
    Private maXYRegion(,) As Integer
    Private mhPen() As Integer
    Private mhBrush() As Integer
    Private mBound() As Integer
    Private mHdc As Integer
    Private mBackColor As Integer
    Private mlMarkWidth As Integer
    Private mHalfMarkWidth As Integer
    Private mRgnColor As Integer
    Private mBoundingBox As Boolean
    'temporary: added to force a rectangle to be drawn
    ' when the touch screen only is enabled as the drawing is too slow
    ' due to small region.  There is a similar routine in primitive Graphics.  However because
    ' these are not CompoundControls it is hard to just call the same
    ' I will consider another approach after a bit of thought.

    Private Sub DrawBoundingBox()
        ' Five points: the four corners plus the first corner repeated, so Polyline closes the
        ' outline.
        Dim ptAry(4) As POINTAPI
        Dim nRet, nPen, hPrevPen, nColor As Integer
        Dim nCount As Integer
        If mHdc <> 0 Then
            nCount = 4
            nColor = mRgnColor
            'use the nearest color to allow for users with palettes.
            nPen = CreatePen(PS_SOLID, 1, GetNearestColor(mHdc, nColor))
            hPrevPen = SelectObject(mHdc, nPen)
            For nRet = 0 To nCount
                If nRet < nCount Then
                    ' Handles are mlMarkWidth squares whose left and top edges come from
                    ' maXYRegion. Adding half the width runs the line through each handle's
                    ' centre. With width 8 and corner 0 spanning 2..10, the line lies at 6.
                    ptAry(nRet).X = maXYRegion(0, nRet) + mHalfMarkWidth
                    ptAry(nRet).Y = maXYRegion(1, nRet) + mHalfMarkWidth
                Else
                    ' The last time through the loop close the shape off
                    ' to the first point.
                    ptAry(nRet).X = maXYRegion(0, 0) + mHalfMarkWidth
                    ptAry(nRet).Y = maXYRegion(1, 0) + mHalfMarkWidth
                End If
            Next nRet
            Call Polyline(mHdc, ptAry(0), nCount + 1)
            ' The pen is selected back out before it is deleted, so the DC never holds a deleted
            ' pen.
            nPen = SelectObject(mHdc, hPrevPen)
            Call DeleteObject(nPen)
        End If
    End Sub
    Public Sub KillRegions()
        Dim lRegion As Integer
        If (mlRegions <> 0) Then
            ' Inclusive loop, because the arrays are ReDim'd to mlRegions and so hold nine
            ' elements, 0 to 8.
            For lRegion = 0 To mlRegions
                If (mhRegion(lRegion)) Then
                    Call DeleteObject(mhRegion(lRegion))
                End If
                If (mhBrush(lRegion)) Then
                    Call DeleteObject(mhBrush(lRegion))
                End If
                If (mhPen(lRegion)) Then
                    Call DeleteObject(mhPen(lRegion))
                End If
            Next lRegion
        End If
        ' Assigning Nothing zeroes every field. mHdc = 0 then makes SetBoundingRegion, Draw and
        ' Paint return early, and mlRegions = 0 makes ClickMark return -1, until InitRegions runs
        ' again.
        mhRegion = Nothing
        mlRegions = Nothing
        maXYRegion = Nothing
        mhPen = Nothing
        mhBrush = Nothing
        mBound = Nothing
        mHdc = Nothing
        mBackColor = Nothing
        mlMarkWidth = Nothing
        mHalfMarkWidth = Nothing
        mRgnColor = Nothing
        mBoundingBox = Nothing
    End Sub
    Public Sub InitRegions(ByVal hdc As Integer, ByVal MarkWidth As Integer, ByRef RgnColor As Integer, ByRef lBackColor As Integer, ByRef fBoundingBox As Boolean)
        ' If the extender does not allow Region Drag Disable then set Markwidth to zero
        If oProp(Me.avIndex).RegionDragDisable = True Then
            ' A zero mark width collapses every handle to a zero-size rectangle. The bounding box
            ' is forced on below so the selection still shows.
            MarkWidth = 0
        End If
        ' mhRegion(0)  = Corner 1 region handle
        ' mhRegion(1)  = Corner 2 region handle
        ' mhRegion(2)  = Corner 3 region handle
        ' mhRegion(3)  = Corner 4 region handle
        ' mhRegion(4)  = Center line between Corners 1 and 2
        ' mhRegion(5)  = Center line between Corners 2 and 3
        ' mhRegion(6)  = Center line between Corners 3 and 4
        ' mhRegion(7)  = Center line between Corners 1 and 4
        ' mhRegion(8)  = Center of rectangle enclosed by Corners
        mlRegions = 8
        ReDim mhRegion(mlRegions)
        ReDim mhPen(mlRegions)
        ReDim mhBrush(mlRegions)
        ' First index: 0 = left, 1 = top, 2 = right, 3 = bottom. Second index: region number 0 to
        ' 8.
        ReDim maXYRegion(3, mlRegions)
        ReDim mBound(3)
        mHdc = hdc
        mlMarkWidth = MarkWidth
        ' Int truncates, so a mark width of 7 gives a half width of 3.
        mHalfMarkWidth = Int(mlMarkWidth / 2)
        mRgnColor = RgnColor
        mBackColor = lBackColor
        mBoundingBox = fBoundingBox
        'Force bounding box if NoRegionsDrag is True
        If oProp(Me.avIndex).RegionDragDisable = True Then
            mBoundingBox = True
        End If
    End Sub
    Public Sub SetBoundingRegion(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Dim n As Integer
        ' Don't call unless InitRegions has been called
        If mHdc = 0 Then
            Exit Sub
        End If
        ' swap numbers so that x1,y1 < x2,y2 numerically:
        Call SwapLong(x1, y1, x2, y2)

        ' never accept a rectangle with a 0 dimension
        If (x1 = x2) Then
            x1 = x1 - 1
            x2 = x2 + 1
        End If
        If (y1 = y2) Then
            y1 = y1 - 1
            y2 = y2 + 1
        End If
        ' set bounding array
        mBound(0) = x1
        mBound(1) = y1
        mBound(2) = x2
        mBound(3) = y2
        ' The rectangle only takes effect when Draw is next called.
        mBackColor = mBackColor
    End Sub
    ' Draw - renders the selection marks.
    Public Sub Draw()
        Dim lRegion As Integer
        ' Don't call unless InitRegions has been called
        If mHdc = 0 Then
            Exit Sub
        End If
        ' Draw the Rectangle
        Call CalcXY()
        ' Regions are rebuilt on every Draw. The previous handle is deleted first so repeated
        ' draws do not leak GDI regions.
        For lRegion = 0 To mlRegions
            ' delete a region if it exists
            If (mhRegion(lRegion)) Then
                Call DeleteObject(mhRegion(lRegion))
            End If
            ' set the region to the values just calculated
            mhRegion(lRegion) = CreateRectRgn(maXYRegion(0, lRegion), maXYRegion(1, lRegion), maXYRegion(2, lRegion), maXYRegion(3, lRegion))
        Next lRegion
        Call Paint()
    End Sub
    ' Paint - figures out the area enclosed by the selection marks and
    ' and paints it.
    Private Sub Paint()
        Dim lRegion As Integer
        ' Paint the region.  This code *WILL* render a region defined
        ' by a non-rectangular bounding box.
        Dim hRgn As Integer
        Dim rc As Win.RECT
        Dim lRgnColor As Integer
        Dim hOldBrush As Integer
        Dim hBrush As Integer
        ' Don't call unless InitRegions has been called
        If mHdc = 0 Then
            Exit Sub
        End If
        ' Set mode so regions XOR between themselves and
        ' themselves and the background.  This allows handling
        ' of overlapping regions.
        Call SetROP2(mHdc, R2_NOTXORPEN)
        lRgnColor = mRgnColor
        'Changed To allow for palette users
        'use nearest color
        hBrush = CreateSolidBrush(GetNearestColor(mHdc, lRgnColor))
        hOldBrush = SelectObject(mHdc, hBrush)
        For lRegion = 0 To mlRegions
            ' paint the region
            If (mhRegion(lRegion) <> 0) Then
                If oProp(Me.avIndex).TouchScreenOn = True Then

                    'for now force a bounding box if TouchScreen only.
                    GetRgnBox(mhRegion(lRegion), rc)
                    ' shrink the Region just a little
                    rc.Bottom = rc.Bottom - (mlMarkWidth / 4)
                    rc.Top = rc.Top + (mlMarkWidth / 4)
                    rc.Left = rc.Left + (mlMarkWidth / 4)
                    rc.Right = rc.Right - (mlMarkWidth / 4)
                    hRgn = CreateRectRgn(rc.Left, rc.Top, rc.Right, rc.Bottom)
                    Call PaintRgn(mHdc, hRgn)
                    ' The shrunken region is temporary. The stored mhRegion is kept intact for
                    ' ClickMark hit testing.
                    Call DeleteObject(hRgn)
                Else
                    Call PaintRgn(mHdc, mhRegion(lRegion))
                End If
            End If
        Next lRegion
        Call SelectObject(mHdc, hOldBrush)
        Call DeleteObject(hBrush)
        'temporary: added to force a rectangle to be drawn
        ' when the touch screen only is enabled as the drawing is too slow
        ' due to small region.  There is a similar routine in primitive Graphics.  However because
        ' these are not CompoundControls it is hard to just call the same
        ' I will consider another approach after a bit of thought.
        If mBoundingBox = True Then DrawBoundingBox()
        ' Restores normal copy mode so later drawing on the same DC is not combined with the
        ' background.
        Call SetROP2(mHdc, R2_COPYPEN)
    End Sub
    ' CalcXY - call to figure the region locations
    Private Sub CalcXY()

        ' Region 0 is Corner 1 region
        ' Region 1 is Corner 2 region
        ' Region 2 is Corner 3 region
        ' Region 3 is Corner 4 region
        ' Region 4 is Corner 1/Corner 2 region
        ' Region 5 is Corner 2/Corner 3 region
        ' Region 6 is Corner 3/Corner 4 region
        ' Region 7 is Corner 1/Corner 4 region
        '
        maXYRegion(0, 0) = mBound(0) - mlMarkWidth
        maXYRegion(1, 0) = mBound(1) - mlMarkWidth
        maXYRegion(2, 0) = maXYRegion(0, 0) + mlMarkWidth
        maXYRegion(3, 0) = maXYRegion(1, 0) + mlMarkWidth
        '
        maXYRegion(0, 1) = mBound(2)
        maXYRegion(1, 1) = mBound(1) - mlMarkWidth
        maXYRegion(2, 1) = maXYRegion(0, 1) + mlMarkWidth
        maXYRegion(3, 1) = maXYRegion(1, 1) + mlMarkWidth
        '
        maXYRegion(0, 2) = mBound(2)
        maXYRegion(1, 2) = mBound(3)
        maXYRegion(2, 2) = maXYRegion(0, 2) + mlMarkWidth
        maXYRegion(3, 2) = maXYRegion(1, 2) + mlMarkWidth
        '
        maXYRegion(0, 3) = mBound(0) - mlMarkWidth
        maXYRegion(1, 3) = mBound(3)
        maXYRegion(2, 3) = maXYRegion(0, 3) + mlMarkWidth
        maXYRegion(3, 3) = maXYRegion(1, 3) + mlMarkWidth
        '
        ' corner1/corner2
        maXYRegion(0, 4) = (maXYRegion(0, 0) + maXYRegion(0, 1)) / 2
        maXYRegion(1, 4) = (maXYRegion(1, 0) + maXYRegion(1, 1)) / 2
        maXYRegion(2, 4) = maXYRegion(0, 4) + mlMarkWidth
        maXYRegion(3, 4) = maXYRegion(1, 4) + mlMarkWidth
        '
        ' corner2/corner3
        maXYRegion(0, 5) = (maXYRegion(0, 1) + maXYRegion(0, 2)) / 2
        maXYRegion(1, 5) = (maXYRegion(1, 1) + maXYRegion(1, 2)) / 2
        maXYRegion(2, 5) = maXYRegion(0, 5) + mlMarkWidth
        maXYRegion(3, 5) = maXYRegion(1, 5) + mlMarkWidth
        '
        ' corner3/corner4
        maXYRegion(0, 6) = (maXYRegion(0, 2) + maXYRegion(0, 3)) / 2
        maXYRegion(1, 6) = (maXYRegion(1, 2) + maXYRegion(1, 3)) / 2
        maXYRegion(2, 6) = maXYRegion(0, 6) + mlMarkWidth
        maXYRegion(3, 6) = maXYRegion(1, 6) + mlMarkWidth
        '
        ' corner4/corner1
        maXYRegion(0, 7) = (maXYRegion(0, 0) + maXYRegion(0, 3)) / 2
        maXYRegion(1, 7) = (maXYRegion(1, 0) + maXYRegion(1, 3)) / 2
        maXYRegion(2, 7) = maXYRegion(0, 7) + mlMarkWidth
        maXYRegion(3, 7) = maXYRegion(1, 7) + mlMarkWidth
        '
        ' center
        maXYRegion(0, 8) = maXYRegion(0, 4)
        maXYRegion(1, 8) = maXYRegion(1, 7)
        maXYRegion(2, 8) = maXYRegion(0, 8) + mlMarkWidth
        maXYRegion(3, 8) = maXYRegion(1, 8) + mlMarkWidth
    End Sub
    ' ClickMark - determine which region was clicked
    ' be it a mark (corner or line) or otherwise
    ' returns -1 if no region hit
    Public Function ClickMark(ByRef x As Integer, ByRef y As Integer) As Short
        Dim lRegion As Integer
        If ((mHdc = 0) Or (mlRegions = 0)) Then
            ClickMark = -1
            Exit Function
        End If
        ' The first hit in index order wins, so corners take priority over edges and the centre
        ' when handles overlap on small rectangles.
        For lRegion = 0 To mlRegions
            If (PtInRegion(mhRegion(lRegion), x, y)) Then Exit For
        Next lRegion
        ' If no region matched, the loop ends with lRegion = mlRegions + 1.
        If (lRegion <= mlRegions) Then
            ClickMark = lRegion
        Else
            ClickMark = -1
        End If
    End Function
    ' Call this first the mouse button has gone down in a region
    ' Returns the pointer to use
    Public Function MouseRgnPointer(ByRef iRgn As Short) As System.Windows.Forms.Cursor
        ' Again, makes assumptions about the region numbers...
        'If the region was region 0 or region 2, show the northwest/southeast pointer
        'If the region was region 1 or region 3, show the northeast/southwest pointer
        'If the region was region 4 or region 6, show the north/south pointer
        'If the region was region 5 or region 7, show the west/east pointer
        'If the region was inside the surrounding rectangle show move, move or size?
        Select Case iRgn
            Case 0, 2
                MouseRgnPointer = System.Windows.Forms.Cursors.SizeNWSE
            Case 1, 3
                MouseRgnPointer = System.Windows.Forms.Cursors.SizeNESW
            Case 4, 6
                MouseRgnPointer = System.Windows.Forms.Cursors.SizeNS
            Case 5, 7
                MouseRgnPointer = System.Windows.Forms.Cursors.SizeWE
            Case 8
                MouseRgnPointer = System.Windows.Forms.Cursors.SizeAll
        End Select
    End Function
End Class

' Maps between world coordinates and screen pixels for a zoom window. SetZoomFactor or
' NormalizeZoom fixes the world bounds and a single scale fZoom, the smaller of the two axis
' ratios, so both axes share one scale. PointToLong and SingleToLong convert world to pixels, and
' PointToSingle and LongToSingle convert back. The screen size used by the y flip and by
' PointToSingle is stored only by SetZoomFactor, so it must be called before conversions.
Option Strict Off
Option Explicit On
Friend Class cZoom
    Public xZoomMin As Single
    Public yZoomMin As Single
    Public xZoomMax As Single
    Public yZoomMax As Single
    Public OriginDownLeft As Boolean
    Public fZoom As Single
    Dim ZoomDx As Single
    Dim ZoomDy As Single
    Dim ScZoomWidth As Integer
    Dim ScZoomHeight As Integer

    ''' <summary>
    ''' The bounds are ByVal, so ZoomFactor reorders these local copies and the stored bounds are
    ''' ascending even when the caller's are not. Example: 800 x 600 pixels over x 0..100 and y
    ''' 0..50 gives ratios 8 and 12, so fZoom is 8.
    ''' </summary>
    Public Sub SetZoomFactor(ByVal ScWidth As Integer, ByVal ScHeight As Integer, ByVal xMin1 As Single, ByVal yMin1 As Single, ByVal xMax1 As Single, ByVal yMax1 As Single)
        fZoom = ZoomFactor(xMin1, yMin1, xMax1, yMax1, ScWidth, ScHeight)
        ScZoomWidth = ScWidth
        ScZoomHeight = ScHeight

        xZoomMin = xMin1
        xZoomMax = xMax1
        yZoomMin = yMin1
        yZoomMax = yMax1
        ZoomDx = xZoomMax - xZoomMin
        ZoomDy = yZoomMax - yZoomMin
    End Sub

    ''' <summary>
    ''' Orders the x pair and the y pair independently of each other.
    ''' </summary>
    Private Sub SwapSingle(ByRef xx1 As Single, ByRef yy1 As Single, ByRef xx2 As Single, ByRef yy2 As Single)
        Dim hx As Object
        Dim hy As Object

        ' check Swap
        If xx1 > xx2 Then
            hx = xx1
            hy = xx2
            LibMath.Swap(hx, hy)
            xx2 = hy
            xx1 = hx
        End If


        If yy1 > yy2 Then
            hy = yy1
            hx = yy2
            LibMath.Swap(hy, hx)
            yy2 = hx
            yy1 = hy
        End If
    End Sub

    ''' <summary>
    ''' Widens the axis that would otherwise leave the screen unfilled. In the example above fzzNew
    ''' is 8 and the y factor becomes 600 / (50 * 8) = 1.5, so y grows to 0..75 and both axes fill
    ''' the screen at scale 8. Equal coordinates on either axis leave everything unchanged.
    ''' </summary>
    Public Sub NormalizeZoom(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef scrwx As Integer, ByRef scrwy As Integer)
        Dim fx As Single
        Dim fy As Single
        Dim zzx As Single
        Dim zzy As Single
        Dim fzzNew As Single


        If (zx1 = zx2) Or (zy1 = zy2) Then
            Exit Sub
        End If

        'swap zoom-coordinates to acending order
        SwapSingle(zx1, zy1, zx2, zy2)

        fx = scrwx
        fy = scrwy

        'Calculate preliminary Zoomfactors
        zzx = fx / (zx2 - zx1) 'Breite des Zoombereiches * Zoomfaktor =  Breite des Bildfensters !!
        zzy = fy / (zy2 - zy1) ' Mittels Kreuzprodukt ermitteln,ob bei selben Zoomfaktor ganzzahlige Zoomweite reicht

        If zzx < zzy Then
            fzzNew = zzx
        Else
            fzzNew = zzy
        End If

        'Calculate new Zoom
        zzx = fx / ((zx2 - zx1) * fzzNew) 'Neuer Zoomfaktor horiz wie oben
        zzy = fy / ((zy2 - zy1) * fzzNew)

        'reset origin
        ZoomDy = (zy2 - zy1) * zzy
        zy2 = zy1 + ZoomDy
        ZoomDx = (zx2 - zx1) * zzx
        zx2 = zx1 + ZoomDx

        SwapSingle(zx1, zy1, zx2, zy2)
        fZoom = fzzNew
        xZoomMin = zx1
        yZoomMin = zy1
        xZoomMax = zx2
        yZoomMax = zy2
        ZoomDx = zx2 - zx1
        ZoomDy = zy2 - zy1
    End Sub

    ''' <summary>
    ''' Returns 1 when either range is empty, which avoids a division by zero.
    ''' </summary>
    Private Function ZoomFactor(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef scrwx As Integer, ByRef scrwy As Integer) As Single
        Dim zzx As Single, zzy As Single

        On Error GoTo L0

        If (zx1 <> zx2) And (zy1 <> zy2) Then

            ' Check if x2>x1 or y2>y1  switch
            SwapSingle(zx1, zy1, zx2, zy2)

            'Calculate Zoomfactors
            zzx = scrwx / (zx2 - zx1) ' Breite des Zoombereiches * Zoomfaktor =  Breite des Bildfensters
            zzy = scrwy / (zy2 - zy1) ' Mittels Kreuzprodukt ermitteln,ob bei selben Zoomfaktor ganzzahlige Zoomweite reicht

            If zzx < zzy Then
                ZoomFactor = zzx
                Exit Function
            End If

            ZoomFactor = zzy
            Exit Function

        End If

        ZoomFactor = 1
        Exit Function
L0:
        Resume Next
    End Function

    Public Sub PointToLong(ByRef x1 As Single, ByRef y1 As Single, ByRef xl1 As Integer, ByRef yl1 As Integer)
        Dim hx1 As Single

        ' *** y-Achse von oben nach unten

        On Error GoTo L0
        ' A zero scale is replaced by 1, and the replacement is kept.
        If fZoom = 0.0# Then
            fZoom = 1#
        End If

        hx1 = fZoom * (x1 - xZoomMin)
        xl1 = hx1
        hx1 = fZoom * (y1 - yZoomMin)
        ' With OriginDownLeft False, pixel y counts down from ScZoomHeight, so a larger world y
        ' appears higher on screen.
        If OriginDownLeft = False Then
            yl1 = ScZoomHeight - hx1
        Else
            yl1 = hx1
        End If
        Exit Sub

L0:
        Resume Next
    End Sub

    Public Sub PointToSingle(ByRef xl1 As Integer, ByRef yl1 As Integer, ByRef x1 As Single, ByRef y1 As Single)
        Dim zf As Single, srx As Single, sry As Single

        'y-Achse von oben nach unten

        On Error GoTo L0

        If ScZoomWidth = 0 Then
            Exit Sub
        End If

        If ScZoomHeight = 0 Then
            Exit Sub
        End If

        srx = ScZoomWidth
        sry = xl1
        ' Inverts by proportion of ZoomDx over the screen width rather than through fZoom; y is
        ' always measured down from yZoomMax, whatever OriginDownLeft is.
        x1 = xZoomMin + ZoomDx * (sry / srx)
        srx = ScZoomHeight
        sry = yl1
        y1 = yZoomMax - ZoomDy * (sry / srx)
        Exit Sub
L0:
        Resume Next
    End Sub

    Public Function LongToSingle(ByRef lDiast As Integer) As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single

        On Error GoTo L0

        ' Measures along the vertical axis with ten times the length and divides by 10 afterwards.
        PointToSingle(0, 0, x1, y1)
        PointToSingle(0, lDiast * 10, x2, y2)
        LongToSingle = System.Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2) / 10
        Exit Function

L0:
        Resume Next
    End Function

    Public Function SingleToLong(ByRef Diast As Single) As Integer
        Dim xl1 As Integer
        Dim yl1 As Integer
        Dim xl2 As Integer
        Dim yl2 As Integer

        On Error GoTo L0
        PointToLong(0, 0, xl1, yl1)
        PointToLong(0, Diast * 10, xl2, yl2)
        ' Example: with fZoom 8, Diast 2.5 maps y 0 and y 25 to pixels 200 apart, which gives 20.
        SingleToLong = CInt(System.Math.Sqrt((xl1 - xl2) ^ 2 + (yl1 - yl2) ^ 2) / 10)
        Exit Function

L0:
        Resume Next
    End Function
End Class

' Turns drawing entities into plain 2D line segments for the record file. The setters keep the
' current colour, width and style in module state. Lines go straight to PushAplLine, circles
' become chords and text becomes strokes through LineText, all in the current colour. The psa
' routines clip a segment to a rectangle using outcodes and move its ends in place; PushAplLine
' uses psalidisiline to drop or trim lines outside the br box.
Option Explicit On
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports Cyrazo.avEntities
Imports Cyrazo.avDxfApl
Imports Cyrazo.avGraphics
Imports Cyrazo.avDrawObjects
Imports Cyrazo.avGenUtilities
Imports Cyrazo.avMath
#If WITH_LABEL_NOTES_PACKAGE <> 1 Then
Namespace avDxfApl
Friend Module prgSxd
    '       CODE : SEXODE COMMAND LIST. THE BASIC UTILITY  COMMAD HERE
    ' NEGOTIATES COMMANDS IN SEXODE COMMANDS AND IN CALCULATIONS OF
    ' ALGORITHMS CAD.
    Private GrPax As Short
    ''' <summary>
    ''' Current colour, width and style, set by the setters below; every line this module sends out
    ''' uses the colour and width.
    ''' </summary>
    Private GrClr As Short
    Private GrStyle As Short
    Private PlaneOn As Short
    Private telch As Short
    Private asisobj As Short
    Private BLKlen As Short 'insertion
    Private objpoints As String
    Private nownewtext As Short
    Private GrSthZ1 As Single 'Elevation
    Private GrSthZ2 As Single
    Public Sub SetElevation(ByRef z0 As Single, ByRef zElevation As Single)
        GrSthZ1 = z0
        GrSthZ2 = zElevation
    End Sub
    Public Sub SetColor(ByRef GrClr1 As Short)
        GrClr = GrClr1
    End Sub
    Public Sub SetStyle(ByRef GrStyle1 As Short)
        GrStyle = GrStyle1
    End Sub
    Public Sub SetWidth(ByRef GrPax1 As Short)
        GrPax = GrPax1
    End Sub
    Public Sub SetColorStyleWidth(ByRef GrClr1 As Short, ByRef GrPax1 As Short, ByRef GrStyle1 As Short)
        GrClr = GrClr1
        GrPax = GrPax1
        GrStyle = GrStyle1
    End Sub
    Public Sub SetPlaneOn(ByRef PlnOn As Short)
        PlaneOn = PlnOn
    End Sub
    ''' <summary>
    ''' z1 and z2 are dropped here. Only x and y reach the record, with the current colour and
    ''' width.
    ''' </summary>
    Public Sub AplLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        PushAplLine(x1, y1, x2, y2, GrClr, GrPax)
    End Sub
    Public Sub AddInObjColorAndLayer(ByRef objpoints As String)
    End Sub
    Public Sub WriteSxdArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single)
        NearWriteSxdArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xr1, yr1, zr1, telch, objpoints, BLKlen)
        asisobj = 2
        WriteSxdObject()
        asisobj = 0
    End Sub
    Public Sub WriteSxdPolyLine(ByRef polyStr As String)
    End Sub
    Public Sub WriteSxdLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        AplLine(x1, y1, z1, x2, y2, z2)
    End Sub
    Public Sub WriteSxdText(ByRef TStyle As Short, ByRef h As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef iTrns As Short, ByRef tk2(,) As Single)
        Dim fStyle As Single, fDspl As Single
        ' Empty text sends out nothing. The two values InfoTextStyle returns for the style are
        ' passed on as the text width and height.
        If h <> CStr(Nothing) Then
            avDxfIn.prgSxd.InfoTextStyle(TStyle, fStyle, fDspl)
            MakeWriteText(objpoints, TStyle, h, X, Y, z, scalX, scalY, fStyle, fDspl, telch, iTrns, tk2)
            asisobj = 2
            WriteSxdObject()
            asisobj = 0
        End If
    End Sub
    Public Sub WriteSxdObject()
    End Sub
    ''' <summary>
    ''' The plot file holds lines only, so the circle (centre xc1, yc1, radii xr1, yr1; x1 to z2
    ''' are its bounding corners) goes out as 72 chords.
    ''' </summary>
    Public Sub NearWriteSxdArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single, ByRef telch As Short, ByRef objpoints As String, ByRef BLKlen As Short)
        Dim i As Short
        Dim ax, ay, bx, by As Single
        ax = xc1 + xr1 : ay = yc1
        ' Each step is pi/36 (5 degrees), starting from the point at angle 0, so step 72 returns
        ' to it and closes the shape. With xr1 2 and yr1 1, step 18 lands at (xc1, yc1 + 1). The
        ' corner arguments are not used.
        For i = 1 To 72
            bx = CSng(xc1 + xr1 * System.Math.Cos(i * System.Math.PI / 36))
            by = CSng(yc1 + yr1 * System.Math.Sin(i * System.Math.PI / 36))
            AplLine(ax, ay, zc1, bx, by, zc1)
            ax = bx : ay = by
        Next i
    End Sub
    ''' <summary>
    ''' The plot file holds lines only, so the text goes out as the strokes of its style's font.
    ''' </summary>
    Public Sub MakeWriteText(ByRef objpoints As String, ByRef TStyle As Short, ByRef sMyText As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef TextWX As Single, ByRef TextHY As Single, ByRef telch As Short, ByRef iTrns As Short, ByRef t2(,) As Single)
        ' Text strokes take the current colour GrClr; objpoints and telch are not passed on.
        LineText(sMyText, X, Y, scalX, scalY, TextWX, TextHY, GrClr, TStyle, iTrns, t2)
    End Sub
    Public Sub WritePoints(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
        ' Appends three packed singles per point to the shared objpoints string.
        objpoints = objpoints & Mks(X) & Mks(Y) & Mks(z)
    End Sub
    Public Sub psacodes(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef X As Single, ByRef Y As Single)
        ' Outcode bits: 1 means left of mnx, 2 below mny, 4 right of mxx and 8 above mxy; 0 means
        ' inside. With a box from 0 to 10, the point (-1, 12) gets 1 Or 8 = 9.
        c = 0
        If X < mnx Then
            c = c Or &H1S
        ElseIf X > mxx Then
            c = c Or &H4S
        End If
        If Y < mny Then
            c = c Or &H2S
        ElseIf Y > mxy Then
            c = c Or &H8S
        End If
    End Sub
    ' ******************************             ***********************************
    Public Sub psamake(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef rx1 As Single, ByRef ry1 As Single, ByRef rx2 As Single, ByRef ry2 As Single)
        Dim xd As Single
        Dim Yd As Single
        ' Moves end 1 onto the first flagged boundary, checked in the order left, below, right,
        ' above, keeping it on the line to end 2. With a box from 0 to 10 and the line (-5, 0)-(5,
        ' 10), c is 1, so y1 becomes 0 + 10 * 5 / 10 = 5 and x1 becomes 0. A zero divisor leaves
        ' the point unchanged. That occurs only when both ends share the flagged side, which the
        ' caller rejects first.
        If c = 0 Then
            Exit Sub
        End If
        xd = rx2 - rx1
        Yd = ry2 - ry1
        If (c And &H1S) <> 0 Then
            If xd <> 0 Then
                ry1 = ry1 + Yd * (mnx - rx1) / xd
                rx1 = mnx
            End If
        ElseIf (c And &H2S) <> 0 Then
            If Yd <> 0 Then
                rx1 = rx1 + xd * (mny - ry1) / Yd
                ry1 = mny
            End If
        ElseIf (c And &H4S) <> 0 Then
            If xd <> 0 Then
                ry1 = ry1 + Yd * (mxx - rx1) / xd
                rx1 = mxx
            End If
        ElseIf (c And &H8S) <> 0 Then
            If Yd <> 0 Then
                rx1 = rx1 + xd * (mxy - ry1) / Yd
                ry1 = mxy
            End If
        End If
    End Sub
    Public Sub psalidisiline(ByRef nowsct As Short, ByRef inwin As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef ok As Short)
        Dim c1 As Short
        Dim c2 As Short
        ' Results: 1 means both ends are inside, possibly after clipping; 2 means rejected; 3
        ' means one end is inside while nowsct is set, left unclipped. When inwin is 1, any line
        ' with an end outside is rejected.
        ok = 0
        Do While ok = 0
            psacodes(mnx, mny, mxx, mxy, c1, x1, y1)
            psacodes(mnx, mny, mxx, mxy, c2, x2, y2)
            If ((inwin = 1) And ((c1 <> 0) Or (c2 <> 0))) Then
                ok = 2
            ElseIf (((c1 = 0) Or (c2 = 0)) And (nowsct <> 0)) Then
                ok = 3
            ElseIf ((c1 Or c2) = 0) Then
                ok = 1
            ElseIf ((c1 And c2) <> 0) Then
                ok = 2
            Else
                ' End 1 is clipped while it is outside. Only once it is inside is end 2 clipped,
                ' by calling psamake with the ends swapped. The codes are recomputed on each pass.
                psamake(mnx, mny, mxx, mxy, c1, x1, y1, x2, y2)
                If c1 = 0 Then
                    psamake(mnx, mny, mxx, mxy, c2, x2, y2, x1, y1)
                End If
            End If
        Loop
    End Sub
End Module
End Namespace
#End If

' Helpers for the geometry class that build points and lines at an angle, add a fillet arc between
' two lines, move between polar and parametric angles on an ellipse, fit an arc through three
' points and intersect a line with a circle. An ellipse is held as two foci F1 and F2, a point P1
' on the curve and an Angle1..Angle2 span. The ellipse routines rebuild the centre, the semi-major
' axis (kept in AxisB) and the semi-minor axis (kept in AxisA) from these fields on every call.
' Result points carry a Layer.Color tag. Blue marks a point on the entity's span, and EllipseInBox
' and the old ellipse intersection only count blue points.
Option Strict Off
Option Explicit On

Partial Friend Class cGeometry
    ''' <summary>
    ''' Builds a line of length h from pt along Angle in degrees. With Extend, P1 is also pushed
    ''' back by h, so the line has length 2h and is centred on pt; otherwise P1 is pt itself.
    ''' </summary>
    Private Function cAngLine(ByRef Angle As Single, ByRef pt As CadPoint, ByRef h As Single, Optional ByRef Extend As Boolean = False) As CadLine

        cAngLine.P1 = pt
        If Extend Then
            cAngLine.P1.X = -h * Math.Cos(Angle * Pi / 180) + pt.X
            cAngLine.P1.Y = -h * Math.Sin(Angle * Pi / 180) + pt.Y
        End If
        cAngLine.P2.X = h * Math.Cos(Angle * Pi / 180) + pt.X
        cAngLine.P2.Y = h * Math.Sin(Angle * Pi / 180) + pt.Y
    End Function

    ''' <summary>
    ''' Gives the same result as AnglePt: the point at distance h from pt along Angle in degrees.
    ''' </summary>
    Private Function cAngPt(ByRef Angle As Single, ByRef pt As CadPoint, ByRef h As Single) As CadPoint
        cAngPt.X = h * Math.Cos(Angle * Pi / 180) + pt.X
        cAngPt.Y = h * Math.Sin(Angle * Pi / 180) + pt.Y
    End Function

    Private Function AnglePt(ByRef Angle As Single, ByRef pt As CadPoint, ByRef h As Single) As CadPoint
        AnglePt.X = h * Math.Cos(Angle * Pi / 180) + pt.X
        AnglePt.Y = h * Math.Sin(Angle * Pi / 180) + pt.Y
    End Function

    ''' <summary>
    ''' Adds a fillet of radius rad between two selected lines that meet at MovePt, then trims both
    ''' lines and the new arc to the two touch points. EndX = 1 reverses a line's direction, so each
    ''' angle points away from the corner along the kept part.
    ''' </summary>
    Private Sub RadiusSelection(ByRef MyGeo As Geometry, ByRef SelA As SelSet, ByRef EndA As Short, ByRef SelB As SelSet, ByRef EndB As Short, ByRef MovePt As CadPoint, ByRef rad As Single)
        Dim iPoints() As CadPoint
        On Error GoTo err_

        Dim MAng As Single
        Dim Angle1 As Single
        Dim Angle2 As Single
        Dim H As Single
        Dim R As Single

        Angle1 = cAngle(MyGeo.Lines(SelA.Index))
        Angle2 = cAngle(MyGeo.Lines(SelB.Index))
        Dim InDex As Short

        If EndA = 1 Then
            H = Angle1 + 180
            Angle1 = dAngle(H)
        End If
        If EndB = 1 Then
            H = Angle2 + 180
            Angle2 = dAngle(H)
        End If
        ' Orders the pair so the sweep from Angle1 to Angle2 is the smaller turn. For example, 100
        ' and 10 are swapped to 10 and 100. For 10 and 300 the difference 290 is above 180, so the
        ' Xor also swaps, giving 300 and 10.
        If Angle2 < Angle1 Xor Math.Abs(Angle2 - Angle1) > 180 Then
            Swap(Angle1, Angle2)
            Swap(SelA.Index, SelB.Index)
            Swap(EndA, EndB)
        End If

        ' MAng is half the signed sweep and R is the distance from the corner to the centre along
        ' the bisector. For 0 and 90 with rad 10, MAng = 45 and R = 10/0.7071 ≈ 14.14, so the
        ' centre lies 10 from each line. For 300 and 10, MAng = -145 and R is negative, so the
        ' centre lands along 335, the true bisector.
        MAng = (Angle2 - Angle1) / 2
        R = rad / Math.Sin(MAng * Pi / 180)

        ' When Arcs is Nothing, UBound raises. The handler sets InDex to 0 and Resume Next
        ' continues at the ReDim, so the first arc is stored at index 0.
        InDex = UBound(MyGeo.Arcs) + 1
        ReDim Preserve MyGeo.Arcs(InDex)

        MyGeo.Arcs(InDex).Center = AnglePt(Angle1 + MAng, MovePt, R)
        MyGeo.Arcs(InDex).Radius = rad
        ' Starts as the half circle facing the corner, perpendicular to the bisector. For 0 and 90
        ' this runs from 135 to -45, which covers both touch angles, 180 and 270, before
        ' RelimitArc trims it.
        MyGeo.Arcs(InDex).Angle1 = Angle1 + MAng + 90
        MyGeo.Arcs(InDex).Angle2 = Angle1 + MAng - 90
        MyGeo.Arcs(InDex).Layer = MyGeo.Lines(SelA.Index).Layer

        ' A tangent line gives two equal or nearly equal roots, so iPoints(0) serves as the touch
        ' point. With no crossing iPoints is Nothing, and indexing it raises and goes to err_, which
        ' keeps InDex on the fillet, so the calls after it skip or trim only the fillet.
        LineArcIntersect(MyGeo.Lines(SelA.Index), MyGeo.Arcs(InDex), iPoints)
        RelimitLine(MyGeo, SelA.Index, EndA, iPoints(0))
        RelimitArc(MyGeo, InDex, 1, iPoints(0))

        LineArcIntersect(MyGeo.Lines(SelB.Index), MyGeo.Arcs(InDex), iPoints)
        RelimitLine(MyGeo, SelB.Index, EndB, iPoints(0))

        RelimitArc(MyGeo, InDex, 0, iPoints(0))
err_:
        If MyGeo.Arcs Is Nothing Then InDex = 0
        Resume Next

    End Sub
    ''' <summary>
    ''' Maps a polar angle to a value that is linear in the major-axis coordinate of the crossing
    ''' point, not a true parametric angle. It is the inverse of the X mapping in
    ''' ZZ_nonang_EllipsePt.
    ''' </summary>
    Private Function ZZ_nonAng_EllipseAngle(ByRef MyAngle As Single, ByRef MyEllipse As CadEllipse) As Single
        Dim AxisSum As Single
        Dim MidC As Single
        Dim AxisB As Single
        Dim AxisA As Single
        Dim axp As Single
        Dim ayp As Single
        Dim X As Single
        Dim aC As Single
        Dim BX As Single
        Dim BY As Single
        MidC = PtLen(MyEllipse.F1, MyEllipse.F2)
        ' The focal distances from a point on the curve sum to the full major axis. Half of that
        ' is the semi-major axis, and the semi-minor axis follows from b² = a² − c², with c half
        ' the focal distance.
        AxisSum = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        AxisB = AxisSum / 2
        AxisA = Math.Sqrt((AxisSum / 2) ^ 2 - (MidC / 2) ^ 2)
        axp = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        ayp = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        aC = PtPtAngle(MyEllipse.F1, MyEllipse.F2)

        ' Takes a ray of length AxisSum from the centre, turns it back by the focal-axis angle and
        ' shifts it to the origin, so it can be solved against x²/B² + y²/A² = 1 in the ellipse's
        ' own frame.
        Dim LE As CadLine = MoveLine(RotateLine(cAngLine(MyAngle, EllipseCenter(MyEllipse), AxisSum), EllipseCenter(MyEllipse), -aC), -axp, -ayp)
        BX = CSlope(LE)
        BY = LE.P1.Y - BX * LE.P1.X

        If MyAngle <= 180 Then
            ' The root with +sqrt is the crossing with the larger X. Math.Abs stops a slightly
            ' negative discriminant from giving NaN.
            X = AxisB * (AxisA * Math.Sqrt(Math.Abs((AxisB ^ 2) * (BX ^ 2) + AxisA ^ 2 - BY ^ 2)) - AxisB * BY * BX) / (AxisB ^ 2 * BX ^ 2 + AxisA ^ 2)
            If MyAngle <= 90 Then
                ' Angle 0 gives X = B and 0; X = 0 gives 90. For 90–180 the + root is the mirror
                ' crossing, so X enters with the opposite sign.
                ZZ_nonAng_EllipseAngle = ((AxisB - X) / (4 * AxisB)) * 360
            Else
                ZZ_nonAng_EllipseAngle = ((AxisB + X) / (4 * AxisB)) * 360
            End If
        Else
            X = -(AxisB * (AxisA * Math.Sqrt(Math.Abs(AxisB ^ 2 * BX ^ 2 + AxisA ^ 2 - BY ^ 2)) + AxisB * BY * BX)) / (AxisB ^ 2 * BX ^ 2 + AxisA ^ 2)
            If MyAngle <= 270 Then
                ZZ_nonAng_EllipseAngle = (((3 * AxisB) + X) / (4 * AxisB)) * 360
            Else
                ZZ_nonAng_EllipseAngle = (((3 * AxisB) - X) / (4 * AxisB)) * 360
            End If
        End If

    End Function
    ''' <summary>
    ''' Turns a polar angle in degrees, measured from the centre, into the ellipse's parametric
    ''' angle in degrees, using tan t = (major/minor)·tan θ. The result is measured from the focal
    ''' axis, because aC is subtracted and not added back.
    ''' </summary>
    Private Function EllipseAngle(ByRef MyAngle As Single, ByRef MyEllipse As CadEllipse) As Single

        Dim MidC As Single
        Dim AxisB As Single
        Dim AxisA As Single
        Dim EllipseT As Single
        Dim axp As Single
        Dim ayp As Single

        MidC = PtLen(MyEllipse.F1, MyEllipse.F2)
        AxisA = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        AxisB = AxisA / 2
        AxisA = Math.Sqrt((AxisA / 2) ^ 2 - (MidC / 2) ^ 2)
        axp = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        ayp = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        Dim aC As Single = PtPtAngle(MyEllipse.F1, MyEllipse.F2)
        ' Makes the angle relative to the focal axis. One 2π wrap handles inputs down to one full
        ' turn below aC.
        Dim nonAng As Single = (MyAngle - aC) * Pi / 180
        If nonAng < 0 Then nonAng = nonAng + 2 * Pi
        ' Each branch adds 0, π or 2π to move the arctangent's principal value into the quadrant
        ' of nonAng. For example, with major 2, minor 1 and θ = 45°, t = atan(2) ≈ 63.43°, and the
        ' point (2cos t, sin t) ≈ (0.894, 0.894) indeed lies at 45°.
        If nonAng < Pi / 2 Then
            EllipseT = ATAN(AxisB * Math.Tan(nonAng) / AxisA)
        ElseIf nonAng >= Pi / 2 And nonAng < (3 * Pi / 2) Then
            EllipseT = ATAN(AxisB * Math.Tan(nonAng) / AxisA) + Pi
        ElseIf nonAng >= (3 * Pi / 2) Then
            EllipseT = ATAN(AxisB * Math.Tan(nonAng) / AxisA) + 2 * Pi
        End If
        If EllipseT < 0 Then EllipseT = EllipseT + 2 * Pi

        EllipseAngle = EllipseT * 180 / Pi
    End Function
    ''' <summary>
    ''' Turns the arc into ellipse form and passes its return value and points on from
    ''' EllipseEllipseIntersect.
    ''' </summary>
    Private Function EllipseArcIntersect(ByRef MyEllipse As CadEllipse, ByRef MyArc As CadArc, ByRef iPoints() As CadPoint) As Int16
        Dim myArcEllipse As CadEllipse = ArcToEllipse(MyArc)
        EllipseArcIntersect = EllipseEllipseIntersect(MyEllipse, myArcEllipse, iPoints)
    End Function

    Private Function EllipseCenter(ByRef MyEllipse As CadEllipse) As CadPoint
        EllipseCenter.X = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        EllipseCenter.Y = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
    End Function


    ''' <summary>
    ''' Finds crossings by brute force. Each ellipse becomes a polyline of about a hundred chords,
    ''' and every chord of A is tested against every chord of B with LineLineIntersect. Only points
    ''' tagged blue by that call are kept.
    ''' </summary>
    Private Function ZZ_OLD_EllipseEllipseIntersect(ByRef EllipseA As CadEllipse, ByRef EllipseB As CadEllipse, ByRef iPoints() As CadPoint) As Int16
        On Error GoTo err_
        iPoints = Nothing
        Dim tPoints() As CadPoint
        Dim Ci As Int16
        Dim N As Int16
        Dim MidCA As Single
        Dim AxisBA As Single
        Dim AxisAA As Single
        Dim axpA As Single
        Dim aypA As Single
        Dim aCA As Single
        Dim EllipsePA As CadLine
        Dim YFA As Single
        Dim I1 As Int16
        Dim TrA As Single
        Dim bB As Single
        Dim aA As Single
        Dim MidCB As Single
        Dim AxisBB As Single
        Dim AxisAB As Single
        Dim axpB As Single
        Dim aypB As Single
        Dim aCB As Single
        Dim EllipsePB As CadLine
        Dim YFB As Single
        Dim I2 As Int16
        Dim TrB As Single
        Dim bA As Single
        Dim aB As Single
        '-------Ellipse A :
        MidCA = PtLen(EllipseA.F1, EllipseA.F2)
        AxisAA = PtLen(EllipseA.F1, EllipseA.P1) + PtLen(EllipseA.F2, EllipseA.P1)
        AxisBA = AxisAA / 2
        AxisAA = Math.Sqrt((AxisAA / 2) ^ 2 - (MidCA / 2) ^ 2)
        axpA = (EllipseA.F1.X + EllipseA.F2.X) / 2
        aypA = (EllipseA.F1.Y + EllipseA.F2.Y) / 2
        aCA = PtPtAngle(EllipseA.F1, EllipseA.F2)
        EllipsePA.P1.X = RotX(AxisBA, 0, aCA) + axpA
        EllipsePA.P1.Y = RotY(AxisBA, 0, aCA) + aypA
        ' TrA sweeps the major-axis coordinate linearly from +B to -B on the positive minor side
        ' for TrA < 0.5, then back from -B to +B on the negative side. At TrA = 0.25, YFA = 0 and
        ' aA = AxisAA.
        For TrA = 0 To 1 Step 0.01
            If (TrA >= 0 And TrA < 0.5) Or (TrA >= 1 And TrA < 1.5) Then
                I1 = 1
            Else
                I1 = -1
            End If
            If I1 > 0 Then 'First Qrd/Init Qrd
                YFA = AxisBA - (4 * AxisBA * TrA)
            Else 'Secont Qrd/Init Qrd
                YFA = -AxisBA + (4 * AxisBA * (TrA - 1 / 2))
            End If
            bB = YFA
            aA = Math.Sqrt(AxisAA ^ 2 * (1 - (YFA ^ 2 / (AxisBA ^ 2)))) * I1
            EllipsePA.P2.X = RotX(bB, aA, aCA) + axpA
            EllipsePA.P2.Y = RotY(bB, aA, aCA) + aypA
            '-------Ellipse B :
            MidCB = PtLen(EllipseB.F1, EllipseB.F2)
            AxisAB = PtLen(EllipseB.F1, EllipseB.P1) + PtLen(EllipseB.F2, EllipseB.P1)
            AxisBB = AxisAB / 2
            AxisAB = Math.Sqrt((AxisAB / 2) ^ 2 - (MidCB / 2) ^ 2)
            axpB = (EllipseB.F1.X + EllipseB.F2.X) / 2
            aypB = (EllipseB.F1.Y + EllipseB.F2.Y) / 2
            aCB = PtPtAngle(EllipseB.F1, EllipseB.F2)
            EllipsePB.P1.X = RotX(AxisBB, 0, aCB) + axpB
            EllipsePB.P1.Y = RotY(AxisBB, 0, aCB) + aypB
            For TrB = 0 To 1 Step 0.01
                If (TrB >= 0 And TrB < 0.5) Or (TrB >= 1 And TrB < 1.5) Then
                    I2 = 1
                Else
                    I2 = -1
                End If
                If I2 > 0 Then 'First Qrd/Init Qrd
                    YFB = AxisBB - (4 * AxisBB * TrB)
                Else 'Secont Qrd/Init Qrd
                    YFB = -AxisBB + (4 * AxisBB * (TrB - 1 / 2))
                End If
                bA = YFB
                aB = Math.Sqrt(AxisAB ^ 2 * (1 - (YFB ^ 2 / (AxisBB ^ 2)))) * I2
                EllipsePB.P2.X = RotX(bA, aB, aCB) + axpB
                EllipsePB.P2.Y = RotY(bA, aB, aCB) + aypB

                ' Both chords start from the previous end point (P1 = P2 after each step), so
                ' consecutive chords join.
                Ci = LineLineIntersect(EllipsePA, EllipsePB, tPoints)
                If Ci = 0 Then
                    If tPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then
                        ReDim Preserve iPoints(N)
                        iPoints(N) = tPoints(0)
                        N = N + 1
                    End If
                End If
                EllipsePB.P1 = EllipsePB.P2
            Next
            EllipsePA.P1 = EllipsePA.P2
        Next

        ' Returns the upper index of iPoints, so -1 means no crossing was found.
        ZZ_OLD_EllipseEllipseIntersect = N - 1

        Exit Function
err_:
        ' Shows the error, pumps the message queue and resumes with the next statement, so the
        ' scan goes on past a failing pair.
        MsgBox(Err.Number & " - " & Err.Description)
        System.Windows.Forms.Application.DoEvents()
        Resume Next

    End Function

    ''' <summary>
    ''' SelLine is read as a box, with P1 as the lower-left corner and P2 as the upper-right. Only
    ''' four sample points are tested, at parameters 45, 135, 225 and 315. A sample counts only when
    ''' EllipsePt tags it blue, that is, inside the ellipse's own span.
    ''' </summary>
    Private Function EllipseInBox(ByRef SelLine As CadLine, ByRef MyEllipse As CadEllipse) As Boolean
        'False - Elipse se apoya en las coordenadas B y D
        'if elipse esta dentro del segmento ...SelLine return True     B------D
        Dim MP As CadPoint

        ' Each diagonal sample is compared against the two box sides it faces. The 45° sample, for
        ' example, is compared against the maximum X and Y in P2.
        MP = EllipsePt(MyEllipse, 45)
        If MP.Layer.Color = ColorTranslator.ToOle(Color.Blue) And (MP.X > SelLine.P2.X Or MP.Y > SelLine.P2.Y) Then
            EllipseInBox = False
            Exit Function
        End If
        MP = EllipsePt(MyEllipse, 135)
        If MP.Layer.Color = ColorTranslator.ToOle(Color.Blue) And (MP.X < SelLine.P1.X Or MP.Y > SelLine.P2.Y) Then
            EllipseInBox = False
            Exit Function
        End If
        MP = EllipsePt(MyEllipse, 225)
        If MP.Layer.Color = ColorTranslator.ToOle(Color.Blue) And (MP.X < SelLine.P1.X Or MP.Y < SelLine.P1.Y) Then
            EllipseInBox = False
            Exit Function
        End If
        MP = EllipsePt(MyEllipse, 315)
        If MP.Layer.Color = ColorTranslator.ToOle(Color.Blue) And (MP.X > SelLine.P2.X Or MP.Y < SelLine.P1.Y) Then
            EllipseInBox = False
            Exit Function
        End If
        EllipseInBox = True
        Exit Function
    End Function
    ''' <summary>
    ''' Because MyAngle is ByRef, the 360 wrap below also changes the caller's variable.
    ''' </summary>
    Private Function ZZ_nonang_EllipsePt(ByRef MyEllipse As CadEllipse, ByRef MyAngle As Single) As CadPoint
        If MyAngle >= 360 Then MyAngle = MyAngle - 360

        Dim MidC As Single
        Dim AxisB As Single
        Dim AxisA As Single
        Dim X As Single
        Dim Y As Single
        Dim C As Single
        Dim axp As Single
        Dim ayp As Single
        Dim aC As Single
        Dim sY As Short


        MidC = PtLen(MyEllipse.F1, MyEllipse.F2)
        AxisA = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        AxisB = AxisA / 2
        AxisA = Math.Sqrt((AxisA / 2) ^ 2 - (MidC / 2) ^ 2)
        axp = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        ayp = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        aC = PtPtAngle(MyEllipse.F1, MyEllipse.F2)
        Dim b As Single = MyEllipse.Angle1
        Dim D As Single = MyEllipse.Angle2

        If D < b Then D = D + 360

        'Quadrant 1 - 0 to 89
        'Quadrant 2 - 90 to 179
        'Quadrant 3 - 180 to 269
        'Quadrant 4 - 270 to 359

        C = MyAngle / 360
        ' C is the fraction of a full turn. The first half walks X from +B to -B with Y positive,
        ' and the second half walks it back with Y negative. For example, 90 gives C = 0.25, X = 0
        ' and Y = AxisA.
        If (C >= 0 And C < 0.5) Or (C >= 1 And C < 1.5) Then sY = 1 Else sY = -1

        If sY > 0 Then 'First Qrd/Init Qrd
            X = AxisB - (4 * AxisB * C)
        Else 'Secont Qrd/Init Qrd
            X = -AxisB + (4 * AxisB * (C - 1 / 2))
        End If

        Y = Math.Sqrt(AxisA ^ 2 * (1 - (X ^ 2 / (AxisB ^ 2)))) * sY

    End Function

    ''' <summary>
    ''' Returns the point at parametric angle MyAngle in degrees, tagged blue when MyAngle lies in
    ''' the Angle1..Angle2 span and red otherwise. It is the inverse of EllipseAngle.
    ''' </summary>
    Private Function EllipsePt(ByRef MyEllipse As CadEllipse, ByVal MyAngle As Single) As CadPoint

        ' A single wrap, so values of 720 or more stay above 360.
        If MyAngle >= 360 Then MyAngle = MyAngle - 360

        Dim MidC As Single
        Dim AxisB As Single
        Dim AxisA As Single
        Dim a As Single
        Dim b As Single

        Dim axp As Single
        Dim ayp As Single

        MidC = PtLen(MyEllipse.F1, MyEllipse.F2)
        AxisA = PtLen(MyEllipse.F1, MyEllipse.P1) + PtLen(MyEllipse.F2, MyEllipse.P1)
        AxisB = AxisA / 2
        AxisA = Math.Sqrt((AxisA / 2) ^ 2 - (MidC / 2) ^ 2)
        axp = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        ayp = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2

        ' Controla el angulo que este dentro de los angulos de la elipse
        Dim aC As Single
        aC = PtPtAngle(MyEllipse.F1, MyEllipse.F2) * Pi / 180

        Dim timeT As Single
        Dim tAngle1 As Single = MyEllipse.Angle1
        Dim tAngle2 As Single = MyEllipse.Angle2

        If tAngle2 < tAngle1 Then tAngle2 = tAngle2 + 360
        timeT = MyAngle * Pi / 180

        ' Polar form of the parametric point. The polar angle is atan((minor/major)·tan t) turned
        ' by aC, and the radius is sqrt(B²cos²t + A²sin²t). Sign(cos t) flips the result for the
        ' left half, where the arctangent's principal value would point the wrong way. For B = 2,
        ' A = 1 and t = 63.43°: r ≈ 1.265 at 45°.
        a = Math.Cos(Math.Atan(AxisA * Math.Tan(timeT) / AxisB) + aC) * Math.Sqrt((AxisB ^ 2 - AxisA ^ 2) * Math.Pow(Math.Cos(timeT), 2) + AxisA ^ 2) * Math.Sign(AxisB * Math.Cos(timeT))
        b = Math.Sin(Math.Atan(AxisA * Math.Tan(timeT) / AxisB) + aC) * Math.Sqrt((AxisB ^ 2 - AxisA ^ 2) * Math.Pow(Math.Cos(timeT), 2) + AxisA ^ 2) * Math.Sign(AxisB * Math.Cos(timeT))
        EllipsePt.X = a + axp
        EllipsePt.Y = b + ayp
        EllipsePt.Layer.Color = ColorTranslator.ToOle(Color.Blue)
        EllipsePt.Layer.Width = 3

        If Not InsideAngles(MyAngle, tAngle1, tAngle2) Then
            EllipsePt.Layer.Color = ColorTranslator.ToOle(Color.Red)
        End If
    End Function
    ''' <summary>
    ''' Gives the parametric angle of a point on the ellipse: the polar angle from the centre,
    ''' converted by EllipseAngle.
    ''' </summary>
    Private Function EllipsePtAngle(ByRef MyEllipse As CadEllipse, ByRef MyPoint As CadPoint) As Single
        Dim MyAngle As Single
        Dim MyLine As CadLine
        MyLine.P1.X = (MyEllipse.F1.X + MyEllipse.F2.X) / 2
        MyLine.P1.Y = (MyEllipse.F1.Y + MyEllipse.F2.Y) / 2
        MyLine.P2 = MyPoint
        MyAngle = cAngle(MyLine)
        EllipsePtAngle = EllipseAngle(MyAngle, MyEllipse)

    End Function
    ''' <summary>
    ''' Fills MyArc with the arc through three points. The centre comes from DelaunayCenter, the
    ''' radius is taken to point 0, and the ends are at points 0 and 2.
    ''' </summary>
    Private Sub DelaunayArc(ByRef MyPoints() As CadPoint, ByRef MyArc As CadArc)
        Dim tAngle As Single
        DelaunayCenter(MyPoints(0), MyPoints(1), MyPoints(2), MyArc.Center)
        MyArc.Radius = PtLen(MyArc.Center, MyPoints(0))

        MyArc.Angle1 = ArcPtAngle(MyArc, MyPoints(0))
        MyArc.Angle2 = ArcPtAngle(MyArc, MyPoints(2))
        ' Angle2 is unwrapped so that the counterclockwise span can be checked. If point 1 falls
        ' outside it, the ends are swapped. For example, points at 0, 270 and 90 give 0..90, which
        ' misses 270, so the arc becomes 90→0. After such a swap Angle1 can hold a value above
        ' 360.
        If MyArc.Angle2 < MyArc.Angle1 Then MyArc.Angle2 = MyArc.Angle2 + 360
        tAngle = ArcPtAngle(MyArc, MyPoints(1))
        If tAngle < MyArc.Angle1 Then tAngle = tAngle + 360
        If Not IsBetween(tAngle, MyArc.Angle1, MyArc.Angle2, True) Then
            Swap(MyArc.Angle1, MyArc.Angle2)
        End If
    End Sub
    ''' <summary>
    ''' Tests a counterclockwise span that may cross 0. For a1 = 300 and a2 = 30, a2 becomes 390;
    ''' MidAng 10 becomes 370 and is inside, while 200 is outside. a2 and MidAng are ByRef, so the
    ''' caller's variables keep these +360 changes.
    ''' </summary>
    Private Function InsideAngles(ByRef MidAng As Single, ByRef a1 As Single, ByRef a2 As Single) As Boolean
        If a2 < a1 Then a2 = a2 + 360
        If MidAng < a1 Then MidAng = MidAng + 360
        InsideAngles = IsBetween(MidAng, a1, a2, True)
    End Function
    ''' <summary>
    ''' Intersects the full line through MyLine with the arc's circle. The result has one point when
    ''' the two roots match (return 0) or two points (return 1). Each point is then tagged: blue
    ''' when it is on both the arc span and the segment, red when only on the segment, yellow when
    ''' only on the arc span, and lime when on neither.
    ''' </summary>
    Private Function LineArcIntersect(ByRef MyLine As CadLine, ByRef MyArc As CadArc, ByRef iPoints() As CadPoint) As Int16

        iPoints = Nothing

        Dim NewLine As CadLine
        Dim m As Single
        Dim H As Single
        Dim I2 As Int16

        Dim Ay1 As Single
        Dim Ax1 As Single
        Dim Yi1 As Single
        Dim Xi1 As Single
        Dim R As Single

        ' Moves the line so the circle is centred at the origin; the points are shifted back when
        ' stored.
        NewLine = MoveLine(MyLine, -MyArc.Center.X, -MyArc.Center.Y)
        m = CSlope(NewLine)
        H = NewLine.P1.Y - m * NewLine.P1.X
        R = MyArc.Radius

        ' Roots of x² + (mx + H)² = R². For example, R = 5 and the line y = 3 give x = ±4, so the
        ' points are (-4, 3) and (4, 3).
        Ax1 = (-m * H - Math.Sqrt(Math.Abs(R ^ 2 * (m ^ 2 + 1) - H ^ 2))) / (m ^ 2 + 1)
        Ay1 = m * Ax1 + H

        Xi1 = (-m * H + Math.Sqrt(Math.Abs((R ^ 2 * (m ^ 2 + 1) - H ^ 2)))) / (m ^ 2 + 1)
        Yi1 = m * Xi1 + H

        If Ax1 = Xi1 And Ay1 = Yi1 Then
            ReDim iPoints(0)
            iPoints(0).X = Ax1 + MyArc.Center.X
            iPoints(0).Y = Ay1 + MyArc.Center.Y
            iPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Blue)
            iPoints(0).Layer.Width = 3
            LineArcIntersect = 0
        Else
            ReDim iPoints(1)
            iPoints(0).X = Ax1 + MyArc.Center.X
            iPoints(0).Y = Ay1 + MyArc.Center.Y
            iPoints(0).Layer.Color = ColorTranslator.ToOle(Color.Blue)
            iPoints(0).Layer.Width = 3
            iPoints(1).X = Xi1 + MyArc.Center.X
            iPoints(1).Y = Yi1 + MyArc.Center.Y
            iPoints(1).Layer.Color = ColorTranslator.ToOle(Color.Blue)
            iPoints(1).Layer.Width = 3
            LineArcIntersect = 1
        End If

        For I2 = 0 To UBound(iPoints)
            ' Every point of a line that misses the circle is farther than R from the centre, so a
            ' miss is caught here. The result is then Nothing with return -1. The 0.0005 allows
            ' for Single rounding, which puts a crossing or touching point marginally beyond R.
            If PtLen(iPoints(I2), MyArc.Center) > R + 0.0005 Then
                iPoints = Nothing
                LineArcIntersect = -1
                Exit Function
            End If
        Next

        Dim AngIn As Single
        Dim AngIn2 As Single
        Dim AngPt As Single

        AngIn = MyArc.Angle1
        AngIn2 = MyArc.Angle2
        If AngIn2 < AngIn Then AngIn2 = AngIn2 + 360

        For I2 = 0 To UBound(iPoints)
            AngPt = PtPtAngle(MyArc.Center, iPoints(I2))
            ' The span is checked first, so the segment test below can tell a blue point from a
            ' red one and pick yellow or lime.
            If Not InsideAngles(AngPt, AngIn, AngIn2) Then
                iPoints(I2).Layer.Color = ColorTranslator.ToOle(Color.Red)
            End If

            If Not PtInLine(MyLine, iPoints(I2)) Then
                If iPoints(I2).Layer.Color = ColorTranslator.ToOle(Color.Blue) Then
                    iPoints(I2).Layer.Color = ColorTranslator.ToOle(Color.Yellow)
                Else
                    iPoints(I2).Layer.Color = ColorTranslator.ToOle(Color.Lime)
                End If
            End If
        Next

    End Function


End Class

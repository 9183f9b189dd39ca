' Expands block references (inserts) into concrete geometry, measures drawing extents, and reads
' layer records out of a DXF text array. CreateInsertGeo does the core work: it looks up the
' referenced block by name, scales, rotates and moves each of its entities, and returns a copy of
' the geometry list with slot 0 replaced by the result. DrawCadInsert draws that result, and
' ExplodeInsert merges it into the drawing and removes the insert. GetDrawGeo recursively flattens
' nested inserts into one Geometry, and the extents routines break geometry down into lines or
' points for a min/max scan. Several routines use an On Error handler that sets j to -1 and
' resumes, so that UBound on an unset entity array skips the loop that follows.
Partial Friend Class cGeometry

    ''' <summary>
    ''' Appends one CADLayer for each LAYER marker, growing DXFLayers with ReDim Preserve, and stops
    ''' only when SearchSection returns -1. Each search starts from the index just found, so group
    ''' codes 2, 70, 62 and 6 are read in that order after their marker. Each value is taken from
    ''' the line after its code.
    ''' </summary>
    Private Sub ParseDXFLayers( _
    ByRef sArray As String(), _
    ByRef DXFLayers As CADLayer())
        'OK, a few things here I want to mention.  What I've done
        'with the colors is converted them to my internal specifications.
        'Otherwise they won't show the correct color
        'As seen in the rest of the program MINIMUM is white NOT black
        'white = 0 in my program, but black in cad.
        'MAXIMUM = Red in my program but blue in cad.  See the conversion
        'routine for these items at the end of this module
        'ANYTHING > red is set to red in my world
        Dim ls As Int32, tic As Short
        Dim tmp As Short

        ls = 0
        tic = 0
        Do
            ls = SearchSection(sArray, ls, "LAYER")
            If ls = -1 Then Exit Do
            ReDim Preserve DXFLayers(tic)
            ls = SearchSection(sArray, ls, "2")
            DXFLayers(tic).Name = Trim(sArray(ls + 1))

            ls = SearchSection(sArray, ls, "70")
            ' The flag text is compared with numbers, so it is converted before each Case. A value
            ' outside 0 to 6 matches nothing and leaves Frozen and Locked as the new element
            ' already holds them. Example: 5 sets both True, while 2 sets both False.
            Select Case sArray(ls + 1)
                Case Is = 0
                    DXFLayers(tic).Frozen = False
                    DXFLayers(tic).Locked = False
                Case Is = 1
                    DXFLayers(tic).Frozen = True
                    DXFLayers(tic).Locked = False
                Case Is = 2
                    DXFLayers(tic).Frozen = False
                    DXFLayers(tic).Locked = False
                Case Is = 3
                    DXFLayers(tic).Frozen = True
                    DXFLayers(tic).Locked = False
                Case Is = 4
                    DXFLayers(tic).Frozen = False
                    DXFLayers(tic).Locked = True
                Case Is = 5
                    DXFLayers(tic).Frozen = True
                    DXFLayers(tic).Locked = True
                Case Is = 6
                    DXFLayers(tic).Frozen = False
                    DXFLayers(tic).Locked = True
            End Select
            ls = SearchSection(sArray, ls, "62")

            ' A negative colour marks the layer hidden, and the sign is dropped before conversion.
            ' Example: -7 sets Hidden and passes 7 to ConvColor. Nothing here sets Hidden back to
            ' False.
            tmp = CShort(sArray(ls + 1))
            If tmp < 0 Then
                DXFLayers(tic).Hidden = True
            End If
            tmp = Math.Abs(tmp)
            DXFLayers(tic).Color = ConvColor(tmp)

            ls = SearchSection(sArray, ls, "6")
            ' A non-numeric line type leaves style unchanged, and any value above 4 is reset to 0,
            ' so style never ends above 4.
            If IsNumeric(sArray(ls + 1)) Then
                DXFLayers(tic).style = CShort(sArray(ls + 1))
            End If
            If DXFLayers(tic).style > 4 Then DXFLayers(tic).style = 0

            ' Width and font are not read from the file; every layer gets these fixed values.
            DXFLayers(tic).Width = 1
            DXFLayers(tic).FontName = "Arial Black"
            tic = tic + 1
        Loop
    End Sub

    ''' <summary>
    ''' Columns is the highest vertex index, so fewer than three vertices yield one output point
    ''' copied from the first vertex. Otherwise the buffer is sized for C_Spline to fill. Example:
    ''' with 4 vertices, Columns is 3 and sPoints gets indices 0 to 24 (15 + 9).
    ''' </summary>
    Private Sub SplinePoints( _
    ByRef MySPline As CadSpline, _
    ByRef sPoints As CadPoint())

        Dim Columns As Short

        Columns = UBound(MySPline.Vertex)

        If Columns < 2 Then
            ReDim sPoints(0)
            sPoints(0) = MySPline.Vertex(0)
        Else
            ReDim sPoints(15 + (Columns ^ 2))
            C_Spline(MySPline.Vertex, sPoints)
        End If
    End Sub

    ''' <summary>
    ''' NewGeo gets the same length as MyGeo. Slot 0 is named after the insert and holds the
    ''' transformed block, and slots 1 onward are copied from MyGeo at the end.
    ''' </summary>
    Private Sub CreateInsertGeo( _
    ByRef MyGeo As Geometry(), _
    ByRef MyInsert As CadInsert, _
    ByRef NewGeo As Geometry())

        ' The handler sets j to -1 and resumes at the next statement. So when UBound fails on an
        ' entity array that was never allocated, or on MyGeo(-1) when the block name is not found,
        ' the loop that follows runs zero times.
        On Error GoTo ExitSub
        Dim i, j As Short
        Dim g As Short
        Dim Origin As CadPoint

        ' A zero scale is treated as 1. MyInsert is ByRef, so the caller's insert is changed as
        ' well.
        If MyInsert.ScaleX = 0 Then MyInsert.ScaleX = 1
        If MyInsert.ScaleY = 0 Then MyInsert.ScaleY = 1

        g = FindGeo(MyGeo, MyInsert.Name)

        ReDim NewGeo(UBound(MyGeo))
        NewGeo(0).Name = MyInsert.Name

        'POINTS
        j = UBound(MyGeo(g).Points)
        Dim p As Short = 0
        Dim Pt As CadPoint
        For i = 0 To j
            Pt = MyGeo(g).Points(i)


            ' The order is scale, rotate, then move; scaling or rotating after the move would also
            ' scale or swing the insertion offset. Origin is never assigned, so rotation pivots on
            ' its default value in block coordinates.
            Pt = ScalePoint(Pt, MyInsert.ScaleX, MyInsert.ScaleY)
            Pt = RotatePoint(Pt, Origin, MyInsert.Angle)
            Pt = MovePoint(Pt, MyInsert.Base.X, MyInsert.Base.Y)

            ReDim Preserve NewGeo(0).Points(p)
            NewGeo(0).Points(p) = Pt
            ' The entity takes the insert's whole layer and then gets back its own Color, Width
            ' and style. Only the remaining layer fields, such as ID, come from the insert.
            NewGeo(0).Points(p).Layer = MyInsert.Layer

            NewGeo(0).Points(p).Layer.Color = Pt.Layer.Color
            NewGeo(0).Points(p).Layer.Width = Pt.Layer.Width
            NewGeo(0).Points(p).Layer.style = Pt.Layer.style
            p = p + 1
        Next

        'LINES
        j = UBound(MyGeo(g).Lines)
        p = 0
        Dim l As CadLine
        For i = 0 To j
            l = MyGeo(g).Lines(i)

            l = ScaleLine(l, MyInsert.ScaleX, MyInsert.ScaleY)
            l = RotateLine(l, Origin, MyInsert.Angle)
            l = MoveLine(l, MyInsert.Base.X, MyInsert.Base.Y)

            ReDim Preserve NewGeo(0).Lines(p)
            NewGeo(0).Lines(p) = l
            NewGeo(0).Lines(p).Layer = MyInsert.Layer

            NewGeo(0).Lines(p).Layer.Color = l.Layer.Color
            NewGeo(0).Lines(p).Layer.Width = l.Layer.Width
            NewGeo(0).Lines(p).Layer.style = l.Layer.style
            p = p + 1
        Next

        'ARCS
        j = UBound(MyGeo(g).Arcs)
        p = 0
        Dim np As Short = 0
        Dim arc As CadArc
        Dim pol As CadPolyLine
        For i = 0 To j
            arc = MyGeo(g).Arcs(i)

            'convert to polylines
            If MyInsert.ScaleX <> 1 Or MyInsert.ScaleY <> 1 Then
                pol = ArcToPolyLine(arc)
                pol = ScalePolyLine(pol, MyInsert.ScaleX, MyInsert.ScaleY)
                pol = RotatePolyLine(pol, Origin, MyInsert.Angle)
                pol = MovePolyLine(pol, MyInsert.Base.X, MyInsert.Base.Y)

                ' np is shared by arcs, ellipses and polylines and is never reset between them.
                ' Converted arcs and ellipses therefore come first in NewGeo(0).PolyLines, and the
                ' block's own polylines are appended after them.
                ReDim Preserve NewGeo(0).PolyLines(np)
                NewGeo(0).PolyLines(np) = pol
                NewGeo(0).PolyLines(np).Layer = MyInsert.Layer

                NewGeo(0).PolyLines(np).Layer.Color = pol.Layer.Color
                NewGeo(0).PolyLines(np).Layer.Width = pol.Layer.Width
                NewGeo(0).PolyLines(np).Layer.style = pol.Layer.style

                np = np + 1
            Else
                arc = RotateArc(arc, Origin, MyInsert.Angle)
                arc = MoveArc(arc, MyInsert.Base.X, MyInsert.Base.Y)

                ReDim Preserve NewGeo(0).Arcs(p)
                NewGeo(0).Arcs(p) = arc
                NewGeo(0).Arcs(p).Layer = MyInsert.Layer

                NewGeo(0).Arcs(p).Layer.Color = arc.Layer.Color
                NewGeo(0).Arcs(p).Layer.Width = arc.Layer.Width
                NewGeo(0).Arcs(p).Layer.style = arc.Layer.style
                p = p + 1
            End If
        Next

        'ELLIPSES
        j = UBound(MyGeo(g).Ellipses)
        p = 0
        Dim Ell As CadEllipse
        For i = 0 To j
            Ell = MyGeo(g).Ellipses(i)

            'convert to polylines
            If MyInsert.ScaleX <> 1 Or MyInsert.ScaleY <> 1 Then
                pol = EllipseToPolyLine(Ell)
                pol = ScalePolyLine(pol, MyInsert.ScaleX, MyInsert.ScaleY)
                pol = RotatePolyLine(pol, Origin, MyInsert.Angle)
                pol = MovePolyLine(pol, MyInsert.Base.X, MyInsert.Base.Y)

                ReDim Preserve NewGeo(0).PolyLines(np)
                NewGeo(0).PolyLines(np) = pol
                NewGeo(0).PolyLines(np).Layer = MyInsert.Layer

                NewGeo(0).PolyLines(np).Layer.Color = pol.Layer.Color
                NewGeo(0).PolyLines(np).Layer.Width = pol.Layer.Width
                NewGeo(0).PolyLines(np).Layer.style = pol.Layer.style

                np = np + 1
            Else
                Ell = RotateEllipse(Ell, Origin, MyInsert.Angle)
                Ell = MoveEllipse(Ell, MyInsert.Base.X, MyInsert.Base.Y)

                ReDim Preserve NewGeo(0).Ellipses(p)
                NewGeo(0).Ellipses(p) = Ell
                NewGeo(0).Ellipses(p).Layer = MyInsert.Layer

                NewGeo(0).Ellipses(p).Layer.Color = Ell.Layer.Color
                NewGeo(0).Ellipses(p).Layer.Width = Ell.Layer.Width
                NewGeo(0).Ellipses(p).Layer.style = Ell.Layer.style
                p = p + 1
            End If
        Next

        'SPLINES
        j = UBound(MyGeo(g).Splines)
        p = 0
        Dim Spl As CadSpline
        For i = 0 To j
            Spl = MyGeo(g).Splines(i)

            Spl = ScaleSpline(Spl, MyInsert.ScaleX, MyInsert.ScaleY)
            Spl = RotateSpline(Spl, Origin, MyInsert.Angle)
            Spl = MoveSpline(Spl, MyInsert.Base.X, MyInsert.Base.Y)

            ReDim Preserve NewGeo(0).Splines(p)
            NewGeo(0).Splines(p) = Spl
            NewGeo(0).Splines(p).Layer = MyInsert.Layer

            NewGeo(0).Splines(p).Layer.Color = Spl.Layer.Color
            NewGeo(0).Splines(p).Layer.Width = Spl.Layer.Width
            NewGeo(0).Splines(p).Layer.style = Spl.Layer.style
            p = p + 1
        Next

        'PolyLINES
        j = UBound(MyGeo(g).PolyLines)
        Dim Pline As CadPolyLine
        For i = 0 To j
            Pline = MyGeo(g).PolyLines(i)


            Pline = ScalePolyLine(Pline, MyInsert.ScaleX, MyInsert.ScaleY)
            Pline = RotatePolyLine(Pline, Origin, MyInsert.Angle)
            Pline = MovePolyLine(Pline, MyInsert.Base.X, MyInsert.Base.Y)

            ReDim Preserve NewGeo(0).PolyLines(np)
            NewGeo(0).PolyLines(np) = Pline
            NewGeo(0).PolyLines(np).Layer = MyInsert.Layer

            NewGeo(0).PolyLines(np).Layer.Color = Pline.Layer.Color
            NewGeo(0).PolyLines(np).Layer.Width = Pline.Layer.Width
            NewGeo(0).PolyLines(np).Layer.style = Pline.Layer.style
            np = np + 1
        Next

        'TEXT
        j = UBound(MyGeo(g).Text)
        p = 0
        Dim Txt As CadText
        For i = 0 To j
            Txt = MyGeo(g).Text(i)


            Txt = ScaleText(Txt, MyInsert.ScaleX, MyInsert.ScaleY)
            Txt = RotateText(Txt, Origin, MyInsert.Angle)
            Txt = MoveText(Txt, MyInsert.Base.X, MyInsert.Base.Y)

            ReDim Preserve NewGeo(0).Text(p)
            NewGeo(0).Text(p) = Txt
            NewGeo(0).Text(p).Layer = MyInsert.Layer

            NewGeo(0).Text(p).Layer.Color = Txt.Layer.Color
            NewGeo(0).Text(p).Layer.Width = Txt.Layer.Width
            NewGeo(0).Text(p).Layer.style = Txt.Layer.style
            p = p + 1
        Next

        'INSERTS
        j = UBound(MyGeo(g).Inserts)
        p = 0
        Dim Ins As CadInsert
        For i = 0 To j
            Ins = MyGeo(g).Inserts(i)


            Ins = ScaleInsert(Ins, MyInsert.ScaleX, MyInsert.ScaleY)
            Ins = RotateInsert(Ins, Origin, MyInsert.Angle)
            Ins = MoveInsert(Ins, MyInsert.Base.X, MyInsert.Base.Y)

            ReDim Preserve NewGeo(0).Inserts(p)
            NewGeo(0).Inserts(p) = Ins
            ' Nested inserts take the insert's whole layer with nothing restored. They stay as
            ' inserts here and are expanded by GetDrawGeo or ExplodeInsert.
            NewGeo(0).Inserts(p).Layer = MyInsert.Layer
            p = p + 1
        Next

        ' MyGeo(0) is not carried over; its slot holds the expanded insert instead.
        For i = 1 To UBound(MyGeo)
            NewGeo(i) = MyGeo(i)
        Next
        Exit Sub
ExitSub:
        j = -1
        Resume Next
    End Sub

    ''' <summary>
    ''' Expands the insert into a temporary list and hands only slot 0 to DrawCadGeo, passing Mode,
    ''' Color and Width through. With Mode 6 the text entities are dropped first.
    ''' </summary>
    Private Sub DrawCadInsert( _
    ByRef Canvas As PictureBox, _
    ByRef MyInsert As CadInsert, _
    ByRef MyGeo As Geometry(), _
    Optional ByVal Mode As Int16 = 13, _
    Optional ByVal Color As Int32 = -1, _
    Optional ByVal Width As Int16 = 0)

        Dim TempGeo() As Geometry
        CreateInsertGeo(MyGeo, MyInsert, TempGeo)
        If Mode = 6 Then TempGeo(0).Text = Nothing

        DrawCadGeo(Canvas, TempGeo, 0, Mode, Color, Width)
    End Sub

    ''' <summary>
    ''' Merges the expanded insert into MyGeo through AddGeo and then removes the insert from block
    ''' GNum. Before that removal it recurses into every insert of the referenced block, from the
    ''' highest index down, so a shift caused by a removal only touches indices already handled.
    ''' </summary>
    Private Sub ExplodeInsert( _
    ByRef MyGeo As Geometry(), _
    ByRef GNum As Short, _
    ByRef SelNum As Short)

        ' When the block has no insert array, UBound fails and the handler sets j to -1, so the
        ' recursive loop is skipped; RemoveGeo still runs after it.
        On Error GoTo ExitSub
        Dim TempGeo() As Geometry
        CreateInsertGeo(MyGeo, MyGeo(GNum).Inserts(SelNum), TempGeo)
        AddGeo(TempGeo, MyGeo)

        Dim j, g, i As Short
        g = FindGeo(MyGeo, MyGeo(GNum).Inserts(SelNum).Name)
        j = UBound(MyGeo(g).Inserts)
        For i = j To 0 Step -1
            ExplodeInsert(MyGeo, g, i)
        Next
        RemoveGeo(MyGeo(GNum), "Insert", SelNum)
        Exit Sub
ExitSub:
        j = -1
        Resume Next
    End Sub

    ''' <summary>
    ''' Linear scan that returns the first entry whose Name matches, or -1 if none does.
    ''' CreateInsertGeo then indexes with -1, which its handler absorbs.
    ''' </summary>
    Private Function FindGeo( _
    ByRef MyGeo As Geometry(), _
    ByRef Name As String)

        Dim i As Short
        For i = 0 To UBound(MyGeo)
            If MyGeo(i).Name = Name Then
                Return (i)
            End If
        Next
        Return (-1)
    End Function

    ''' <summary>
    ''' Uses the same first-match scan as FindGeo and returns -1 when the name is absent.
    ''' </summary>
    Private Function FindLayer( _
    ByRef MyLayers As CADLayer(), _
    ByRef Name As String)
        'used to find a layer by name

        Dim i As Short
        For i = 0 To UBound(MyLayers)
            If MyLayers(i).Name = Name Then
                Return (i)
            End If
        Next
        Return (-1)
    End Function

    ''' <summary>
    ''' Appends the expanded block's entity lists to DestGeo, then expands each nested insert
    ''' recursively against NewGeo. DestGeo receives the contents of every level but no inserts of
    ''' its own. The transforms compose because each nested insert in NewGeo(0) has already been
    ''' scaled, rotated and moved by its parent.
    ''' </summary>
    Private Sub GetDrawGeo( _
    ByRef SourceGeo As Geometry(), _
    ByRef MyInsert As CadInsert, _
    ByRef DestGeo As Geometry)

        ' An unallocated Inserts array makes UBound fail, and the handler's j = -1 skips the
        ' recursion loop, which ends the descent.
        On Error GoTo ExitSub
        Dim NewGeo() As Geometry
        Dim i As Short
        Dim j As Short

        CreateInsertGeo(SourceGeo, MyInsert, NewGeo)

        'POINTS
        AddPoints(NewGeo(0).Points, DestGeo.Points)

        'LINES
        AddLines(NewGeo(0).Lines, DestGeo.Lines)

        'ELLIPSES
        AddEllipses(NewGeo(0).Ellipses, DestGeo.Ellipses)

        'ARCS
        AddArcs(NewGeo(0).Arcs, DestGeo.Arcs)

        'SPLINES
        AddSplines(NewGeo(0).Splines, DestGeo.Splines)

        'PolyLINES
        AddPolyLines(NewGeo(0).PolyLines, DestGeo.PolyLines)

        'TEXT
        AddText(NewGeo(0).Text, DestGeo.Text)

        'INSERTS
        j = UBound(NewGeo(0).Inserts)
        For i = 0 To j
            GetDrawGeo(NewGeo, NewGeo(0).Inserts(i), DestGeo)
        Next
        Exit Sub
ExitSub:
        j = -1
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds a CadLine from two coordinate pairs; all fields other than P1 and P2 keep their
    ''' defaults.
    ''' </summary>
    Private Function VLine( _
    ByRef x1 As Single, _
    ByRef y1 As Single, _
    ByRef x2 As Single, _
    ByRef y2 As Single) As CadLine

        VLine.P1.X = x1
        VLine.P1.Y = y1
        VLine.P2.X = x2
        VLine.P2.Y = y2
        Return (VLine)

    End Function

    ''' <summary>
    ''' Flattens block GNum through a dummy insert whose zero scales CreateInsertGeo turns into 1,
    ''' with angle and base left at their defaults. It then breaks arcs, ellipses, splines and
    ''' polylines into lines and takes the min and max of every line endpoint.
    ''' </summary>
    Private Function ZZ_OLD_GetExtents(ByRef MyGeo As Geometry(), ByRef GNum As Short) As cGeometry.CadLine
        'WARNING DO NOT MESS WITH THIS ROUTINE.  IT WORKS BUT IS VERY COMPLEX
        'THIS CAN BE USED TO CHECK FOR CLIPPING.. OR TO CHECK FOR EXTENTS OF A DRAWING FOR
        'ZoomExtents.
        On Error GoTo ExitFunction
        Dim Lines As Geometry
        Dim SelSet() As SelSet

        ' The box starts inverted so the first endpoint sets both corners. With no lines the
        ' result stays P1 = 32000 and P2 = -32000. If every coordinate on an axis exceeds 32000,
        ' that axis reports 32000 as its minimum.
        ZZ_OLD_GetExtents.P1.X = 32000
        ZZ_OLD_GetExtents.P1.Y = 32000
        ZZ_OLD_GetExtents.P2.X = -32000
        ZZ_OLD_GetExtents.P2.Y = -32000

        Dim Inst As CadInsert
        Inst.Name = MyGeo(GNum).Name
        GetDrawGeo(MyGeo, Inst, Lines)

        SelectAllGeo(SelSet, Lines)

        Dim i As Short
        ' Points and text fall to Case Else and are never measured, because only Lines is scanned
        ' afterwards.
        For i = 0 To UBound(SelSet)
            Select Case SelSet(i).Type
                Case Is = "Arc"
                    ExplodeArc(Lines, SelSet(i).Index)
                Case Is = "Ellipse"
                    ExplodeEllipse(Lines, SelSet(i).Index)
                Case Is = "Spline"
                    ExplodeSpline(Lines, SelSet(i).Index)
                Case Is = "PolyLine"
                    ExplodePolyline(Lines, SelSet(i).Index)
                Case Else
            End Select
        Next

        'ok, all we got left now is lines.
        For i = 0 To UBound(Lines.Lines)
            If Lines.Lines(i).P1.X < ZZ_OLD_GetExtents.P1.X Then ZZ_OLD_GetExtents.P1.X = Lines.Lines(i).P1.X
            If Lines.Lines(i).P1.Y < ZZ_OLD_GetExtents.P1.Y Then ZZ_OLD_GetExtents.P1.Y = Lines.Lines(i).P1.Y
            If Lines.Lines(i).P1.X > ZZ_OLD_GetExtents.P2.X Then ZZ_OLD_GetExtents.P2.X = Lines.Lines(i).P1.X
            If Lines.Lines(i).P1.Y > ZZ_OLD_GetExtents.P2.Y Then ZZ_OLD_GetExtents.P2.Y = Lines.Lines(i).P1.Y
            If Lines.Lines(i).P2.X < ZZ_OLD_GetExtents.P1.X Then ZZ_OLD_GetExtents.P1.X = Lines.Lines(i).P2.X
            If Lines.Lines(i).P2.Y < ZZ_OLD_GetExtents.P1.Y Then ZZ_OLD_GetExtents.P1.Y = Lines.Lines(i).P2.Y
            If Lines.Lines(i).P2.X > ZZ_OLD_GetExtents.P2.X Then ZZ_OLD_GetExtents.P2.X = Lines.Lines(i).P2.X
            If Lines.Lines(i).P2.Y > ZZ_OLD_GetExtents.P2.Y Then ZZ_OLD_GetExtents.P2.Y = Lines.Lines(i).P2.Y
        Next

        Exit Function
ExitFunction:
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the default CadLine when nothing is selected. Otherwise it works on a copy of the
    ''' whole list: selected entities of GNum are tagged with layer ID -99, everything is reduced to
    ''' points, and only tagged points enter the min/max.
    ''' </summary>
    Private Function GetSelectionExtents(ByRef eSel As SelSet(), ByRef MyGeo As Geometry(), ByRef GNum As Short) As CadLine
        If Not isSelected(eSel) Then Exit Function

        On Error GoTo ExitFunction

        Dim ZoomGeo() As Geometry
        ReDim ZoomGeo(UBound(MyGeo))

        Dim i As Short
        For i = 0 To UBound(MyGeo)
            ZoomGeo(i) = MyGeo(i)
            ' Clone gives each copy its own entity arrays, so the tagging and exploding below
            ' leave MyGeo's arrays as they were.
            ZoomGeo(i).Points = CopyList(MyGeo(i).Points)
            ZoomGeo(i).Lines = CopyList(MyGeo(i).Lines)
            ZoomGeo(i).Arcs = CopyList(MyGeo(i).Arcs)
            ZoomGeo(i).Ellipses = CopyList(MyGeo(i).Ellipses)
            ZoomGeo(i).Splines = CopyList(MyGeo(i).Splines)
            ZoomGeo(i).PolyLines = CopyList(MyGeo(i).PolyLines)
            ZoomGeo(i).Text = CopyList(MyGeo(i).Text)
            ZoomGeo(i).Inserts = CopyList(MyGeo(i).Inserts)
        Next

        Dim j As Short
        For i = 0 To UBound(eSel)
            Select Case eSel(i).Type
                Case Is = "Point"
                    ' -99 serves only as a marker in this copy. CreateInsertGeo keeps the insert's
                    ' layer ID on everything it expands, so the tag on a selected insert reaches
                    ' the entities expanded from it.
                    ZoomGeo(GNum).Points(eSel(i).Index).Layer.ID = -99
                Case Is = "Line"
                    ZoomGeo(GNum).Lines(eSel(i).Index).Layer.ID = -99
                Case Is = "Arc"
                    ZoomGeo(GNum).Arcs(eSel(i).Index).Layer.ID = -99
                Case Is = "Ellipse"
                    ZoomGeo(GNum).Ellipses(eSel(i).Index).Layer.ID = -99
                Case Is = "Spline"
                    ZoomGeo(GNum).Splines(eSel(i).Index).Layer.ID = -99
                Case Is = "PolyLine"
                    ZoomGeo(GNum).PolyLines(eSel(i).Index).Layer.ID = -99
                Case Is = "Insert"
                    ZoomGeo(GNum).Inserts(eSel(i).Index).Layer.ID = -99
            End Select
        Next

        'explode inserts
        j = UBound(ZoomGeo(GNum).Inserts)
        ' Walking backwards keeps the indices not yet visited valid as ExplodeInsert removes each
        ' insert from GNum.
        For i = j To 0 Step -1
            ExplodeInsert(ZoomGeo, GNum, i)
        Next

        'explode all but selected items
        Dim SelSet() As SelSet
        SelectAllGeo(SelSet, ZoomGeo(GNum))
        ' SelectAllGeo lists every entity of GNum, and each one is exploded from the highest index
        ' down. Lines are then broken into points so the final scan only needs Points.
        For i = UBound(SelSet) To 0 Step -1
            ExplodeSelection(ZoomGeo(GNum), SelSet(i))
        Next

        'explode lines
        For i = UBound(ZoomGeo(GNum).Lines) To 0 Step -1
            ExplodeLine(ZoomGeo(GNum), i)
        Next

        GetSelectionExtents.P1.X = 32000
        GetSelectionExtents.P1.Y = 32000
        GetSelectionExtents.P2.X = -32000
        GetSelectionExtents.P2.Y = -32000
        ' Only points still tagged -99 count, so the tag has to survive ExplodeSelection and
        ' ExplodeLine for a selected item to be measured. With no tagged point the result keeps
        ' the ±32000 sentinels.
        For i = 0 To UBound(ZoomGeo(GNum).Points)
            If ZoomGeo(GNum).Points(i).Layer.ID = -99 Then
                If ZoomGeo(GNum).Points(i).X < GetSelectionExtents.P1.X Then GetSelectionExtents.P1.X = ZoomGeo(GNum).Points(i).X
                If ZoomGeo(GNum).Points(i).Y < GetSelectionExtents.P1.Y Then GetSelectionExtents.P1.Y = ZoomGeo(GNum).Points(i).Y
                If ZoomGeo(GNum).Points(i).X > GetSelectionExtents.P2.X Then GetSelectionExtents.P2.X = ZoomGeo(GNum).Points(i).X
                If ZoomGeo(GNum).Points(i).Y > GetSelectionExtents.P2.Y Then GetSelectionExtents.P2.Y = ZoomGeo(GNum).Points(i).Y
            End If
        Next
        Exit Function
ExitFunction:
        ' If UBound fails on an unset Inserts array, j becomes -1 and the insert loop runs zero
        ' times.
        j = -1
        Resume Next
    End Function

    ''' <summary>
    ''' Array.Clone makes a shallow copy into a new array. Nothing stays Nothing, so an unset list
    ''' remains unset in the copy and the UBound handlers still apply.
    ''' </summary>
    Private Function CopyList(Of T)(ByVal Items As T()) As T()
        If Items Is Nothing Then Return Nothing
        Return CType(Items.Clone(), T())
    End Function

End Class

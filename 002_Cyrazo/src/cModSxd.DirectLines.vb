' Builds object records for lines, points, curves, external items, data markers, polygons and text
' in the shared oObjStr buffer, then commits each one into the paged sxdarr store through
' WriteSxdObject. Most Direct_ routines share one flow: BeginAdd, add a header (chrS, kind byte,
' layer/colour/width/style bytes, GrSthZ1, GrSthZ2, PlaneOn), add a handle and the coordinates,
' add properties, write, push an undo entry from LastRec, draw if AutoRedraw, and return
' oHandle.Handle. WriteSxdObject sets LastRec and advances objpoi, so PushUndoLastRec must come
' after it. When a page fills, WriteSxdObject saves it, starts the next page (aasxdar) and
' retries. Close, extent and zoom-reset routines work on the same page state.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cModSxd

    ''' <summary>
    ''' Asks event handlers for the coordinate arrays of sKey and stores a kind 8 record. The record
    ''' keeps only element 0 of each array, while the redraw receives the full arrays. Handlers must
    ''' fill every array with at least one element, or reading index 0 raises an error. The key is
    ''' stored after its length so the record can be parsed back.
    ''' </summary>
    Public Function Direct_SxdExternalItem(ByRef sKey As String, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Dim XXX As Short
        Dim rx1() As Single, ry1() As Single, rz1() As Single, rx2() As Single, ry2() As Single, rz2() As Single
        Dim x1 As Single, y1 As Single, z1 As Single, x2 As Single, y2 As Single, z2 As Single

        ' The six arrays are empty until the handler fills them through its ByRef parameters.
        prgGlobals.oModEvents(avIndex).RaiseEventGetExternalData(sKey, rx1, ry1, rz1, rx2, ry2, rz2)

        x1 = rx1(0)
        y1 = ry1(0)
        z1 = rz1(0)
        x2 = rx2(0)
        y2 = ry2(0)
        z2 = rz2(0)

        XXX = 8 'External reference

        ' Store it in Object String

        oObjStr.BeginAdd()

        ' Same field order as the 18-character header that Direct_SxdLine builds with Mid$, but
        ' added piece by piece instead of cached.
        oObjStr.Add2Strings(chrS, LibMath.Chr(XXX))
        oObjStr.Add4Strings(LibMath.Chr(iLayer), LibMath.Chr(iClr), LibMath.Chr(iWidth), LibMath.Chr(iStyle))
        oObjStr.Add3Strings(Mks$(GrSthZ1), Mks$(GrSthZ2), LibMath.Chr(PlaneOn))

        ' NewHandle is called while the record is built, and the value returned at the end is read
        ' back from oHandle.Handle afterwards.
        oObjStr.AddString(oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle))
        oObjStr.AddString(FnMks6(x1, y1, z1, x2, y2, z2))
        oObjStr.Add2Strings(Mki$(VB.Len(sKey)), sKey)

        Call prgSxd4.SetProperties(oObjStr, sProperties, avIndex)

        ' Must run before PushUndoLastRec, because the undo entry copies the LastRec value set by
        ' this write.
        Call WriteSxdObject()

        ' Make Undo List on position LastRec
        Call PushUndoLastRec(3)

        ' WriteTohDC is set only for this draw call and cleared straight after it, so later
        ' drawing is not affected.
        If oProp(avIndex).AutoRedraw Then
            oDim(avIndex).WriteTohDC = True
            Call prgSxd4.DrawExternalLines(rx1, ry1, rz1, rx2, ry2, rz2, iClr, iWidth, iStyle, sProperties, avIndex)
            oDim(avIndex).WriteTohDC = False
        End If
        Direct_SxdExternalItem = oHandle(avIndex).Handle
    End Function
    ''' <summary>
    ''' Converts sCurveData into coordinate arrays; when GetCurveXYZ returns False, nothing is
    ''' written, no undo is pushed and the function returns 0. On success it stores a kind 11 record
    ''' holding the first segment's coordinates and the raw curve text.
    ''' </summary>
    Public Function Direct_SxdCurve(ByRef sCurveData As String, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Dim XXX As Short
        Dim sD As String
        Dim x1 As Single, y1 As Single, z1 As Single, x2 As Single, y2 As Single, z2 As Single
        Dim rx1() As Single, ry1() As Single, rz1() As Single, rx2() As Single, ry2() As Single, rz2() As Single

        sD = sCurveData

        If prgCurves.GetCurveXYZ(sD, rx1, ry1, rz1, rx2, ry2, rz2, avIndex) Then

            x1 = rx1(0)
            y1 = ry1(0)
            z1 = rz1(0)
            x2 = rx2(0)
            y2 = ry2(0)
            z2 = rz2(0)

            XXX = 11 'Curves

            ' Store it in Object String

            oObjStr.BeginAdd()

            oObjStr.Add2Strings(chrS, LibMath.Chr(XXX))
            oObjStr.Add4Strings(LibMath.Chr(iLayer), LibMath.Chr(iClr), LibMath.Chr(iWidth), LibMath.Chr(iStyle))
            oObjStr.Add3Strings(Mks$(GrSthZ1), Mks$(GrSthZ2), LibMath.Chr(PlaneOn))

            oObjStr.AddString(oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle))
            oObjStr.AddString(FnMks6(x1, y1, z1, x2, y2, z2))
            oObjStr.Add2Strings(Mki$(VB.Len(sCurveData)), sCurveData)

            Call prgSxd4.SetProperties(oObjStr, sProperties, avIndex)

            Call WriteSxdObject()

            ' Make Undo List on position LastRec
            Call PushUndoLastRec(3)

            If oProp(avIndex).AutoRedraw Then
                oDim(avIndex).WriteTohDC = True
                Call prgSxd4.DrawExternalLines(rx1, ry1, rz1, rx2, ry2, rz2, iClr, iWidth, iStyle, sProperties, avIndex)
                oDim(avIndex).WriteTohDC = False
            End If
            Direct_SxdCurve = oHandle(avIndex).Handle
        End If

    End Function
    ''' <summary>
    ''' Stores a kind 9 marker with fixed attribute bytes and no coordinates, pushes undo and
    ''' returns its handle. It never redraws.
    ''' </summary>
    Public Function Direct_SxdData(ByRef sProperties() As String) As Integer

        Dim XXX As Short

        XXX = 9 'XYZ for data file (sxd) position

        ' Store it in Object String
        oObjStr.BeginAdd()

        oObjStr.Add2Strings(chrS, LibMath.Chr(XXX))
        oObjStr.Add4Strings(LibMath.Chr(0), LibMath.Chr(0), LibMath.Chr(1), LibMath.Chr(0))
        ' Nine zero characters take the place of the two 4-character Z values and the PlaneOn
        ' byte, so the handle lands at the same offset as in other records.
        oObjStr.AddString(New String(LibMath.Chr(0), 9))

        oObjStr.AddString(oHandle(avIndex).sHandle(oHandle(avIndex).NewHandle))

        Call prgSxd4.SetProperties(oObjStr, sProperties, avIndex)

        Call WriteSxdObject()

        ' Make Undo List on position LastRec
        Call PushUndoLastRec(3)

        Direct_SxdData = oHandle(avIndex).Handle
    End Function

    ''' <summary>
    ''' Writes a batch of lines or points, using elements 1 to i1 of every array; index 0 is ignored
    ''' and hArr(0) stays 0. Each line is framed separately, and the first and last lines are
    ''' written alone so their addresses can be captured. Those two addresses, joined in sLines, let
    ''' PutUndoExplodeStr undo the whole batch as one step. Middle lines are packed into oObjStr and
    ''' flushed only when the buffer reports full.
    ''' </summary>
    Public Function Direct_SxdLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, _
                  ByRef y2() As Single, ByRef z2() As Single, ByRef iClr() As Short, ByRef iWidth() As Short, _
                  ByRef iStyle() As Short, ByRef iLayer() As Short, ByRef vItemProperties() As Object, Optional ByRef fPoint As Boolean = False) As Integer()

        Static prvMyStr As String
        Static prvXXX As Short
        Static prvLayer As Short
        Static prvClr As Short
        Static prvWidth As Short
        Static prvStyle As Short
        Static prvGrStZ1 As Single
        Static prvGrStZ2 As Single
        Static prvPlaneOn As Short

        Dim iKind As Short

        ' Any runtime error jumps to L0, which resumes at the statement after the one that failed.
        On Error GoTo L0

        Dim i As Integer
        Dim hArr() As Integer
        Dim i1 As Integer
        Dim XXX As Short

        Dim sProperties() As String
        Dim sLine As String
        Dim iMaxBytes As Integer
        Dim lResolution As Integer
        Dim sLines As String

        lResolution = avIndex

        If fPoint = False Then
            XXX = 2
        Else
            XXX = 1
        End If

        ' The loop bound comes from x1 alone; every other array is indexed with the same i and
        ' must be at least that long.
        i1 = UboundSngX(x1)

        ReDim hArr(i1)

        iMaxBytes = oObjStr.MaxBytes
        oObjStr.MaxBytes = 64000

        ' Store it in Object String
        oObjStr.BeginAdd()

        Dim lCurStringLine As cAddString
        lCurStringLine = New cAddString()

        prvMyStr = Nothing

        Dim lCurObjStr As String

        For i = 1 To i1

            lCurStringLine.BeginAdd()

            Call prgSxd4.CheckColorEtc(iClr(i), iWidth(i), iStyle(i), iKind, iLayer(i), lResolution)

            If Len(prvMyStr) = 0 Or Not (prvXXX = XXX And prvLayer = iLayer(i) And prvClr = iClr(i) And prvWidth = iWidth(i) And _
               prvStyle = iStyle(i) And prvGrStZ1 = GrSthZ1 And prvGrStZ2 = GrSthZ2 And prvPlaneOn = PlaneOn) Then

                ' Layout: chrS in 1-4, kind in 5, layer/colour/width/style in 6-9, GrSthZ1 in
                ' 10-13, GrSthZ2 in 14-17, PlaneOn in 18.
                prvMyStr = New String(LibMath.Chr(0), 18)
                Mid$(prvMyStr, 1, 4) = chrS
                Mid$(prvMyStr, 5, 1) = LibMath.Chr(XXX)
                Mid$(prvMyStr, 6, 1) = LibMath.Chr(iLayer(i))
                Mid$(prvMyStr, 7, 1) = LibMath.Chr(iClr(i))
                Mid$(prvMyStr, 8, 1) = LibMath.Chr(iWidth(i))
                Mid$(prvMyStr, 9, 1) = LibMath.Chr(iStyle(i))
                Mid$(prvMyStr, 10, 4) = Mks$(GrSthZ1)
                Mid$(prvMyStr, 14, 4) = Mks$(GrSthZ2)
                Mid$(prvMyStr, 18, 1) = LibMath.Chr(PlaneOn)
                prvXXX = XXX
                prvLayer = iLayer(i)
                prvClr = iClr(i)
                prvWidth = iWidth(i)
                prvStyle = iStyle(i)
                prvGrStZ1 = GrSthZ1
                prvGrStZ2 = GrSthZ2
                prvPlaneOn = PlaneOn
            End If

            lCurStringLine.AddString(prvMyStr)

            lCurStringLine.AddString(oHandle(lResolution).sHandle(oHandle(lResolution).NewHandle))
            lCurStringLine.AddString(FnMks6(x1(i), y1(i), z1(i), x2(i), y2(i), z2(i)))

            ' Without per-item properties, each line gets a one-element empty array; otherwise
            ' element i must hold a String array.
            If vItemProperties Is Nothing Then
                ReDim sProperties(0)
            Else
                sProperties = CType(vItemProperties(i), String())
            End If

            Call prgSxd4.SetProperties(lCurStringLine, sProperties, lResolution)

            ' Frames the body as length, arxcc, body, telch. For a 40-character body, xT = 44:
            ' Mki$(44) in 1-2, arxcc in 3, the body in 4-43 and telch in 44.
            lCurObjStr = lCurStringLine.CurString
            Dim xT As Short = Len(lCurObjStr) + 4
            sLine = New String(VB.Chr(0), xT) 'make place for this object
            Mid$(sLine, 1, 2) = Mki$(xT)
            Mid$(sLine, 3, 1) = LibMath.Chr(arxcc)
            Mid$(sLine, 4, xT - 4) = lCurObjStr
            Mid$(sLine, xT, 1) = LibMath.Chr(telch)

            ' The first line is written alone with asisobj = 3, so sLines starts with its exact
            ' address. With a single line, both halves of sLines point to it.
            If i = 1 Then
                oObjStr.BeginAdd()
                oObjStr.AddString(sLine)
                asisobj = 3
                Call WriteSxdObject()
                sLines = LastRec


                If i = i1 Then sLines = LastRec & LastRec

                asisobj = 0
                oObjStr.BeginAdd()
            ElseIf i = i1 Then
                asisobj = 3
                Call WriteSxdObject()
                asisobj = 0
                oObjStr.BeginAdd()
                oObjStr.AddString(sLine)
                asisobj = 3
                Call WriteSxdObject()
                asisobj = 0
                sLines = sLines + LastRec
                oObjStr.BeginAdd()
            Else
                ' AddString returns False when the buffer cannot take sLine: the buffer is flushed
                ' as-is and restarted with this line.
                If oObjStr.AddString(sLine) = False Then

                    ' Full Add Buffer Write all strings to buffer
                    asisobj = 3
                    Call WriteSxdObject()
                    asisobj = 0
                    oObjStr.BeginAdd()
                    oObjStr.AddString(sLine)

                End If
            End If

            If oProp(lResolution).AutoRedraw Then
                oDim(lResolution).WriteTohDC = True
                SxdLineEx(x1(i), y1(i), x2(i), y2(i), iClr(i), iWidth(i), iStyle(i))
                oDim(lResolution).WriteTohDC = False
            End If

            hArr(i) = oHandle(lResolution).Handle

        Next i
        lCurStringLine = Nothing

        ' Undo List to remove lines with one instruction.
        oModCyrazo(lResolution).PutUndoExplodeStr(sLines, 0)

        ' If the loop never ran, an empty sLines was passed to the undo call.
        sLines = Nothing

        Direct_SxdLines = hArr
        oObjStr.MaxBytes = iMaxBytes
        Exit Function
L0:
        Resume Next

    End Function
    ''' <summary>
    ''' Stores one line, or a point when fPoint is True (kind 1 instead of 2), with one undo entry.
    ''' Unlike Direct_SxdLines, the static header cache survives between calls, so repeated calls
    ''' with the same attributes and the same GrSthZ1, GrSthZ2 and PlaneOn reuse the previous
    ''' 18-character header.
    ''' </summary>
    Public Function Direct_SxdLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, _
                                   ByRef y2 As Single, ByRef z2 As Single, ByRef iClr As Short, ByRef iWidth As Short, _
                                       ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, _
                                           Optional ByRef fPoint As Boolean = False) As Integer

        Static prvMyStr As String
        Static prvXXX As Short
        Static prvLayer As Short
        Static prvClr As Short
        Static prvWidth As Short
        Static prvStyle As Short
        Static prvGrStZ1 As Single
        Static prvGrStZ2 As Single
        Static prvPlaneOn As Short

        Dim XXX As Short
        Dim lResults As Integer
        lResults = avIndex

        If fPoint = False Then
            XXX = 2
        Else
            XXX = 1
        End If

        ' On the first call prvMyStr is Nothing, so its length is 0 and the header is always
        ' built.
        If VB.Len(prvMyStr) = 0 Or prvXXX <> XXX Or prvLayer <> iLayer Or prvClr <> iClr Or _
            prvWidth <> iWidth Or prvStyle <> iStyle Or prvGrStZ1 <> GrSthZ1 Or prvGrStZ2 <> GrSthZ2 Or _
            prvPlaneOn <> PlaneOn Then

            prvMyStr = New String(LibMath.Chr(0), 18)
            Mid$(prvMyStr, 1, 4) = chrS
            Mid$(prvMyStr, 5, 1) = LibMath.Chr(XXX)
            Mid$(prvMyStr, 6, 1) = LibMath.Chr(iLayer)
            Mid$(prvMyStr, 7, 1) = LibMath.Chr(iClr)
            Mid$(prvMyStr, 8, 1) = LibMath.Chr(iWidth)
            Mid$(prvMyStr, 9, 1) = LibMath.Chr(iStyle)
            Mid$(prvMyStr, 10, 4) = Mks$(GrSthZ1)
            Mid$(prvMyStr, 14, 4) = Mks$(GrSthZ2)
            Mid$(prvMyStr, 18, 1) = LibMath.Chr(PlaneOn)

            prvXXX = XXX
            prvLayer = iLayer
            prvClr = iClr
            prvWidth = iWidth
            prvStyle = iStyle
            prvGrStZ1 = GrSthZ1
            prvGrStZ2 = GrSthZ2
            prvPlaneOn = PlaneOn
        End If

        ' Store it in Object String
        oObjStr.BeginAdd()

        oObjStr.AddString(prvMyStr)
        oObjStr.AddString(oHandle(lResults).sHandle(oHandle(lResults).NewHandle))
        oObjStr.AddString(FnMks6(x1, y1, z1, x2, y2, z2))

        Call prgSxd4.SetProperties(oObjStr, sProperties, lResults)

        Call WriteSxdObject()

        ' Make Undo List on position LastRec
        Call PushUndoLastRec(3)
        If oProp(lResults).AutoRedraw Then
            oDim(lResults).WriteTohDC = True
            SxdLineEx(x1, y1, x2, y2, iClr, iWidth, iStyle)
            oDim(lResults).WriteTohDC = False
        End If
        Direct_SxdLine = oHandle(lResults).Handle
    End Function
    ''' <summary>
    ''' Stores a line without a handle, undo entry or redraw. When both endpoints are equal, it
    ''' switches to kind 1 and sets GrPnt only for the AddInObjColorAndLayer call.
    ''' </summary>
    Public Sub WriteSxdLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, _
                            ByRef y2 As Single, ByRef z2 As Single, ByRef sProperties() As String)

        On Error GoTo L0
        Dim XXX As Short

        XXX = 2

        ' This has to check if the above includes a point
        If x1 = x2 And y1 = y2 And z1 = z2 Then
            XXX = 1
            GrPnt = 1 'Print code for drawing lines
        End If
        ' Store it in Object String
        oObjStr.BeginAdd()
        oObjStr.AddString(chrS & LibMath.Chr(XXX))

        AddInObjColorAndLayer(oObjStr)
        ' GrPnt is cleared whether or not it was set, so it never stays 1 after this call.
        GrPnt = 0

        oObjStr.AddString(FnMks6(x1, y1, z1, x2, y2, z2))

        Call prgSxd4.SetProperties(oObjStr, sProperties, avIndex)

        Call WriteSxdObject()
        ' Almost every object in Cyrazo Files is drawn without undo
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores a kind 3 record whose body is produced by MakeShowPolygon writing into the open
    ''' buffer, then adds properties and writes it, without undo or a handle.
    ''' </summary>
    Public Sub WriteSxdPolygon(ByRef BoxOn As Short, ByRef FirstX As Single, ByRef FirstY As Single, ByRef NewX As Single, _
                               ByRef NewY As Single, ByRef Rvt As Single, ByRef Vnber As Single, ByRef sProperties() As String)

        oObjStr.BeginAdd()
        oObjStr.AddString(chrS & LibMath.Chr(3))

        AddInObjColorAndLayer(oObjStr)

        ' temp and In_Dir are locals; their values after the call are not used here.
        Dim temp As Short = 1
        Dim In_Dir As Short
        Call oModSxd2(avIndex).MakeShowPolygon(BoxOn, temp, FirstX, FirstY, NewX, NewY, Rvt, Vnber, In_Dir, sProperties, Nothing)
        ' it is used to make body object for polygon
        Call prgSxd4.SetProperties(oObjStr, sProperties, avIndex)
        Call WriteSxdObject()
    End Sub

    ''' <summary>
    ''' Writes text through WriteSxdText and returns the new handle; empty text returns 0 and writes
    ''' nothing. The four attribute characters sit in sMySets only while the text is written, and
    ''' fExitAction, fAddDirect, refreshz and TextStyle are set only around the write and redraw,
    ''' then reset.
    ''' </summary>
    Public Function Direct_SxdText(ByRef h As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, _
                                   ByRef scalX As Single, ByRef scalY As Single, ByRef iTrns As Short, _
                                   ByRef tk2(,) As Single, ByRef TStyle As Short, ByRef iClr As Short, ByRef iWidth As Short, _
                                   ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        If VB.Len(h) = 0 Then Exit Function

        oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)

        ' All three assignments belong to the single-line If: a TStyle of -1 also replaces both
        ' scales with GrtxtScl.
        If TStyle = -1 Then TStyle = GrTxtSt : scalX = GrtxtScl : scalY = GrtxtScl

        oDim(avIndex).TextStyle = iStyle

        Call WriteSxdText(TStyle, h, X, Y, z, scalX, scalY, iTrns, tk2, sProperties, iStyle)

        oDim(avIndex).sMySets = Nothing

        'Create a new undo list record
        Call PushUndoLastRec(3)
        Direct_SxdText = oHandle(avIndex).Handle

        oDim(avIndex).fExitAction = True
        fAddDirect = True

        refreshz = 1
        ' Draw Object to screen.
        If oProp(avIndex).AutoRedraw Then
            oDim(avIndex).WriteTohDC = True
            ' Redraws from LastRec, the address of the text record just written, instead of
            ' drawing from the arguments.
            Call RedrawLastObjects(LastRec)
            oDim(avIndex).WriteTohDC = False
        End If
        refreshz = 0

        fAddDirect = False

        oDim(avIndex).fExitAction = False
        oDim(avIndex).TextStyle = 0
    End Function
    ''' <summary>
    ''' scalX, scalY and iTrns are passed ByVal, so the changes below stay local.
    ''' </summary>
    Public Sub WriteSxdText(ByRef TStyle As Short, ByRef h As String, ByRef X As Single, ByRef Y As Single, _
                            ByRef z As Single, ByVal scalX As Single, ByVal scalY As Single, ByVal iTrns As Short, ByRef tk2(,) As Single, _
                            ByRef sProperties() As String, ByRef tDrawStyle As Short)
        Dim Hgt As Single
        Dim Wdth As Single

        Dim XScript As Short

        If VB.Len(h) = 0 Then Exit Sub

        Dim tk(3, 3) As Single

        ' tk starts as a copy of tk2, so the caller's matrix is only read.
        tk = VB6.CopyArray(tk2)

        'A trick from 2D to 3D Text 
        'this trick happens in a lot of other places

        If scalX <> 1 Or scalY <> 1 Then
            ' A non-unit scale is folded into the transform, and scalX is forced to scalY. For
            ' example, scales 2 and 3 both become 3, the scale matrix is combined with tk2 into
            ' tk, iTrns becomes 1, and MakeWriteText then receives unit scales.
            scalX = scalY
            Call oMath(avIndex).Scale2dMat(scalX, scalY, X, Y, XScript, tk)
            Call oMath(avIndex).MATmul(tk2, tk, XScript)
            Call oMath(avIndex).MATputRes(tk, XScript)
            iTrns = 1
            scalX = 1
            scalY = 1
        End If

        Call oModSxd2(avIndex).InfoTextStyle(TStyle, Hgt, Wdth)
        Call oModSxd1(avIndex).MakeWriteText(oObjStr, TStyle, h, X, Y, z, scalX, scalY, Hgt, Wdth, telch, iTrns, tk, _
                                         sProperties, tDrawStyle)

        ' Maybe to add all text to a drawled strings and not only the last one.
        asisobj = 2
        Call WriteSxdObject()
        asisobj = 0
        ' Marks new text for RedrawNewText.
        NowNewText = 1
    End Sub
    ''' <summary>
    ''' Returns False and does nothing when no new text is pending; otherwise it runs ShowObjects(0)
    ''' with refreshz and RefreshText set, clears all three flags and returns True.
    ''' </summary>
    Public Function RedrawNewText() As Boolean

        If NowNewText = 0 Then Exit Function ' Only the last text is rebuilt

        ' Draw the new text.
        refreshz = 1
        RefreshText = 1
        Call ShowObjects(0)
        refreshz = 0
        RefreshText = 0
        NowNewText = 0
        RedrawNewText = True

    End Function
    Public Sub SetNewText()
        NowNewText = 1
    End Sub
    Public Sub PushUndoLastRec(ByRef ukind As Short)
        ' The undo entry is five characters: a two-character kind followed by the three-character
        ' LastRec (page character plus two-character offset).
        Dim sLastRec As New VB6.FixedLengthString(5)

        If ukind = 0 Then Exit Sub

        If oDim(avIndex).UndoPause Then Exit Sub

        Dim xScript As Short

        xScript = ukind
        ' With ContinueUndo, a positive kind is stored negated; for example, 3 becomes -3.
        If xScript > 0 Then
            If oCyrazo(avIndex).ContinueUndo = True Then xScript = -xScript
        End If

        Mid$(sLastRec.Value, 1, 2) = Mki$(xScript)
        Mid$(sLastRec.Value, 3, 3) = LastRec

        Call oModSxd1(avIndex).UndoBuffer(1, sLastRec.Value)
    End Sub

    ''' <summary>
    ''' Acts only when objects have been written (objpoi nonzero): resets the pointer, clears the
    ''' list data and reopens the files. Returns True only in that case.
    ''' </summary>
    Public Function DestroyCyrazoDrawing() As Boolean

        If objpoi <> 0 Then
            objpoi = 0

            DestroyCyrazoDrawing = True

            Call oModLb1(avIndex).ClearAllData()
            OpenSxdFiles()
        End If

    End Function
    'Call This to write strings to memory
    Public Sub WriteSxdObject()

        ' Commits the oObjStr buffer into the current sxdarr page at objpoi. asisobj selects what
        ' is stored: 0 stores the header computed by NearWriteSxdObject, 1 copies svbytes bytes
        ' from dwb at svoffset, and 3 stores the buffer text unchanged. LastRec is taken before
        ' objpoi advances, so it addresses the start of the stored record.
        Dim xScript As Single
        Dim hoi As Short, xStSf As Short, iStof As Short, istod As Short, xStSd As Short
        Dim n As Short, xSpos As Short, isx As Short, xSnp As Short
        Dim xObjStr As String
        Dim xHeader As String

        xObjStr = oObjStr.CurString()
        ' An empty buffer is skipped only in mode 0; the other modes still proceed.
        If VB.Len(xObjStr) = 0 And asisobj = 0 Then Exit Sub

        If objpoi = 0 Then ResetSxdData()

        ' While ObjInFile is 1, the text goes to SetObjPointsStr instead of sxdarr, and objpoi and
        ' LastRec are left unchanged.
        If ObjInFile = 1 Then
            Call oModCyrazo(avIndex).SetObjPointsStr(xObjStr)
            xObjStr = Nothing
            oObjStr.EndAdd()
            Exit Sub
        End If

        'Calculation for handles and all
        Call oModCyrazo(avIndex).NearWriteSxdObject(asisobj, xObjStr, arxcc, telch, xHeader, xScript, svbytes)

        Do
            'Note. The aasxdar variable is only for writing functions. The aasxlarge
            'Is for calculations and show functions.
            If objpoi + xScript - 1 <= MaxBytes Then
                If asisobj = 0 Then
                    Call StoArrString(sxdarr, objpoi, xScript, xHeader)
                ElseIf asisobj = 1 Then
                    Call SegofDynar(VarPtr(sxdarr, 0), istod, iStof)
                    Call SegofDynar(VarPtr(dwb, 0), xStSd, xStSf)
                    n = Fni(objpoi - 1)
                    Call AddToOffset(istod, iStof, n, hoi, xSpos)
                    Call AddToOffset(xStSd, xStSf, svoffset, isx, xSnp)
                    Call MoveBytes(svbytes, isx, xSnp, hoi, xSpos, 0)
                ElseIf asisobj = 3 Then
                    Call StoArrString(sxdarr, objpoi, xScript, xObjStr)
                End If

                LastRec = LibMath.Chr(aasxdar) & Mki$(Fni(objpoi))
                objpoi = objpoi + xScript

                xObjStr = Nothing
                oObjStr.EndAdd()

                xHeader = Nothing

                Exit Sub
            End If


            ' Store the sxdarr to file
            Call SaveSxddata(aasxdar, sxdarr)

            'Delete the sxdarr
            sxdarr = Nothing
            ' sxdarr holds Shorts, so Int(MaxBytes / 2) + 4 elements cover MaxBytes bytes plus a
            ' small margin.
            ReDim sxdarr(Int(MaxBytes / 2) + 4)
            aasxdar = aasxdar + 1
            objpoi = 1

            If aasxdar > 252 Then Call oModSxd1(avIndex).ShowMessage(67) ' 67=NO_MORE_FREE_SPACE

            ' The page number is held at 255; past that, the beep sounds and writing continues on
            ' page 255.
            If aasxdar > 255 Then
                LibApi.Beep()
                aasxdar = 255
            End If

            ' fill up all array empty
            sxdheader = sxdheader & New String(LibMath.Chr(0), 5)
        Loop

    End Sub
    ''' <summary>
    ''' Forwards tbytes and the module's write state to NearWriteSxdArrayObject.
    ''' </summary>
    Public Sub WriteSxdArrayObject(ByRef tbytes As Short)
        Call oModCyrazo(avIndex).NearWriteSxdArrayObject(tbytes, asisobj, objpoi, MaxBytes, svoffset, svbytes, dwb, arxcc)
    End Sub
    Public Sub SxdWindowSize()
        Call oModSxd1(avIndex).NearSxdwindowsize(wdmaxx, wdminx, wdmaxy, wdminy, wdmaxz, wdminz, dmaxx, dminx, dmaxy, dminy, dmaxz, dminz)

    End Sub
    ''' <summary>
    ''' aard is the page number; Save and Load are used as a pair by WriteSxdObject and
    ''' ResetAllZoomPos to move one page at a time between sxdarr and storage.
    ''' </summary>
    Public Sub SaveSxddata(ByRef aard As Single, ByRef sxdarr() As Short)
        Call oModCyrazo(avIndex).NearSaveSxddata(aard, sxdarr, sxdhndl, yesxms, sxdheader, MaxBytes)
    End Sub
    Public Sub LoadSxddata(ByRef aard As Single, ByRef sxdarr() As Short)
        Call oModCyrazo(avIndex).NearLoadSxddata(aard, sxdarr, sxdhndl, sxdheader, MaxBytes)
    End Sub
    ''' <summary>
    ''' Appends three coordinates to the open buffer only; the caller must call BeginAdd before and
    ''' WriteSxdObject after.
    ''' </summary>
    Public Sub WritePoints(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
        oObjStr.AddString(FnMks3(X, Y, z))
    End Sub
    ''' <summary>
    ''' Appends a six-value segment to the open buffer only, with the same call order as
    ''' WritePoints.
    ''' </summary>
    Public Sub WriteLines(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        oObjStr.AddString(FnMks6(x1, y1, z1, x2, y2, z2))
    End Sub
    ''' <summary>
    ''' Does nothing unless wasopen is set. It closes the store, then drops the layer arrays,
    ''' handles, page array, memory stores, controls and shape recorder. When fClear is False, it
    ''' also resets the drawing extents and turns Properties_On off.
    ''' </summary>
    Public Sub CloseSxdFiles(Optional ByRef fClear As Boolean = False)

        Dim thecurfile As String

        If wasopen <> 0 Then
            Dim mx As Single
            thecurfile = oDim(avIndex).sCyrazoFile
            ' sCyrazoFile is swapped to nowfile only for the close call and restored afterwards.
            oDim(avIndex).sCyrazoFile = nowfile

            Call oModCyrazo(avIndex).NearCloseSxdFiles(sxdhndl, sxdfile, maxHandle, sxdarr, yesxms, objpoi, sxdheader, _
                    wasopen, ContRedo, ContUndo, BFKill, LVSel, aaChange, MaxLayer, LayerNo, LayerOff, _
                    LayerLock, LayerNonPrintable, filelabel, SelectAllPoi)

            ' mx is set to 0 before being passed to SetDrawMaxMin.
            If fClear = False Then
                mx = 0
                Call PrgRest.SetDrawMaxMin(dmaxx, dminx, dmaxy, dminy, dmaxz, dminz, mx)
            End If

            LayerOff = Nothing
            LayerLock = Nothing
            LayerNonPrintable = Nothing

            sxdhndl = Nothing
            sxdfile = Nothing
            sxdarr = Nothing

            oDim(avIndex).sCyrazoFile = thecurfile
            thecurfile = Nothing

            Call oMemBLK(avIndex).DeleteAllData()
            Call oMemCoordinate(avIndex).DeleteAllData()
            Call oMemWMF(avIndex).DeleteAllData()
            Call oMemBMP(avIndex).DeleteAllData()

            Call oModSxd2(avIndex).KillAllFastMem()

            Call oAvControls(avIndex).KillControls()
            Call oDim(avIndex).KillShapeRecorder()

            If fClear = False Then oDim(avIndex).Properties_On = False

        End If
    End Sub
    ''' <summary>
    ''' Walks the objects with ShowObjects(0) while noshow is 1 and the progress type is set, then
    ''' derives the window and drawing extents with LineMinMaxXYZ.
    ''' </summary>
    Public Sub FindSxdMaxMinXYZ()

        noshow = 1
        ProgressType = CyrazoProgress.FindMinMax_p
        Call ShowObjects(0)
        noshow = 0

        PrgRest.LineMinMaxXYZ(wdminx, wdmaxx, wdminy, wdmaxy, wdminz, wdmaxz, dminx, dminy, dminz, dmaxx, dmaxy, dmaxz)
    End Sub
    ''' <summary>
    ''' Runs ResetDrawPos on every page from 1 to aasxdar, loading each page, resetting it and
    ''' saving it back. Does nothing when no page exists. The current page is saved first so its
    ''' latest writes are not lost. With aasxdar = 3, pages 1, 2 and 3 are loaded in turn, and
    ''' sxdarr ends holding page 3.
    ''' </summary>
    Public Sub ResetAllZoomPos()

        Dim i As Single
        Dim istod As Short, iStof As Short
        Dim n As Short, n2 As Short

        If aasxdar = 0 Then Exit Sub
        n = 1
        n2 = 2

        Dim tsxdar As Single
        tsxdar = aasxdar
        Call SaveSxddata(tsxdar, sxdarr)

        For i = 1 To aasxdar

            ' A page already in sxdarr is not reloaded, so with a single page it is reset in
            ' place.
            If i <> tsxdar Then
                Call LoadSxddata(i, sxdarr)
                tsxdar = i
            End If

            Call SegofDynar(VarPtr(sxdarr, 0), istod, iStof)
            Call ResetDrawPos(istod, iStof, n2, n)

            Call SaveSxddata(i, sxdarr)
        Next i

        If tsxdar <> aasxdar Then
            Call LoadSxddata(aasxdar, sxdarr)
        End If
    End Sub

End Class

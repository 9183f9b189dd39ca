' Reads a drawing file into the drawing slot selected by avIndex, and writes new arc, ellipse,
' polyline, curve and block-instance records into that drawing. Loading opens the file and reads
' one token at a time from a byte position. The first token is the header, which gives the format
' version, optional palette, font and layer tables, the label and two sets of extents. Each later
' section marker is handed to its own loader, and two-byte length tokens carry object records that
' go to WriteSxdArrayObject. Writing builds each record in the shared builder oObjStr, sets
' asisobj, calls WriteSxdObject and then pushes an undo entry. The Direct_ entry points pass their
' layer, colour, width and style bytes through oDim.sMySets, and flag on-screen drawing through
' WriteTohDC; they clear both when done.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class cModSxd

    ''' <summary>
    ''' LOADsxdFile declares its own local lk, so loading a file never reads or changes this field.
    ''' </summary>
    Private lk As Short

    ''' <summary>
    ''' Walks the file once, front to back: i is the byte offset that each InputStreamX read starts
    ''' from. Section loaders read straight from filhdl, so after a successful load i is set again
    ''' from Seek. Seek is 1-based and i is 0-based, which is why 1 is subtracted.
    ''' </summary>
    Public Sub LOADsxdFile(ByRef sxdfl As String)
        Dim StartHdEnd As String
        Dim i As Int32
        Dim lnoffset As Int32
        Dim filhdl As Short
        Dim fileStat As Short
        Dim ThatPath As String
        Dim DF As String
        Dim sTables As String

        Dim avxPal() As Int32

        Dim avxFntNames() As String
        Dim avxFntIndexes() As Int32

        Dim avxLayers() As String
        Dim avxLyNoStatus() As Short
        Dim avxLyStatus() As Short

        Dim bytes() As Byte
        Dim fInHd As Boolean
        Dim ndx As Int32

        Dim hdr As Short
        Dim endr As Single
        Dim sX As Single

        Dim propValue As Single

        Dim cc As Single
        Dim hdid As Single
        Dim dptr As Single
        Dim lk As Short

        Dim ctr As Single

        ' An empty name returns here, before fHasKey and fHasExtraData are reset, so both keep
        ' their values from the previous load.
        If Len(sxdfl) = 0 Then Exit Sub

        ' 3.2.5 set keys = false
        fHasKey = False
        ' 3.3.0
        fHasExtraData = False

        ' The extents are reset with cc at zero and the window size is recomputed before the
        ' header supplies the file's own extents.
        cc = 0
        PrgRest.SetDrawMaxMin(dmaxx, dminx, dmaxy, dminy, dmaxz, dminz, cc)
        SxdWindowSize()

        prgGlobals.oModSxd1(avIndex).GiveMeFile(sxdfl, ThatPath)

        ' When FnExist returns 1 nothing is opened or read; the only effect is that Properties_On
        ' is set.
        If LibFileIO.FnExist(ThatPath) = 1 Then
            prgGlobals.oDim(avIndex).Properties_On = True
            Exit Sub
        End If

        ' The file size becomes the loop bound, so the loop ends once the offset reaches the end
        ' of the file or a header check fails.
        LibFileIO.FileSizeX(ThatPath, lnoffset)

        LibFileIO.Openf(0, 2, ThatPath, filhdl, fileStat, 1, True)

        i = 0

        ' Clears the shared record builder before any record is rebuilt from the file.
        oObjStr.BeginAdd()

        ctr = 0
        prgGlobals.oDim(avIndex).IsChanged = False

        Do While i < lnoffset

            LibFileIO.InputStreamX(filhdl, i, StartHdEnd)

            ' An empty first token triggers one scan of the whole file for the end of the header.
            ' fInHd keeps this from happening more than once. A nonzero index moves the offset
            ' there and reads again from that point.
            If StartHdEnd = vbNullString And Not fInHd Then
                If LibMemory.InputAllFileBytes(ThatPath, bytes) Then
                    fInHd = True
                    ndx = prgSxd4.FindEndHeader(bytes)

                    If ndx Then
                        i = ndx
                        LibFileIO.InputStreamX(filhdl, i, StartHdEnd)
                    End If
                End If
            End If

            ctr += 1

            ' Only the first token is treated as the header. If it does not start with AVX, the
            ' loop stops before any section is read.
            If ctr = 1 Then
                If Mid(StartHdEnd, 1, 3) <> UCase("AVX") Then
                    Exit Do

                Else
                    prgGlobals.oDim(avIndex).DrawVersion = prgSxd4.sxdVer(StartHdEnd)

                    ' Version 1 files have no property data, so Properties_On is cleared and the
                    ' label is found by position alone.
                    If prgGlobals.oDim(avIndex).DrawVersion = 1 Then
                        ' format version <= 1.00
                        prgGlobals.oDim(avIndex).Properties_On = False

                        ' The label follows the "]" + Chr(0) pair. For example, with the pair at
                        ' position 40, lk is 42 and sX is 41. If the pair is missing, InStr gives
                        ' 0, so lk becomes 2.
                        lk = modUpgradeFunctions.InStr(StartHdEnd, "]" & LibMath.Chr(0)) + 2

                        sX = lk - 1
                        prgGlobals.oModCyrazo(avIndex).GiveMeLabel(StartHdEnd, sX, filelabel)

                    Else
                        ' Any version other than 1 is stored as 2.
                        prgGlobals.oDim(avIndex).DrawVersion = 2
                        prgGlobals.oDim(avIndex).Properties_On = True

                        DF = "Weldelia Software(C)"
                        hdid = modUpgradeFunctions.InStr(StartHdEnd, DF)

                        ' A header without the marker text at all stops the load. A header that
                        ' has the text but not the full "(C)" form takes the fallback branch
                        ' further down.
                        If modUpgradeFunctions.InStr(StartHdEnd, "Weldelia Software") = 0 Then
                            LibApi.Beep()
                            Exit Do
                        ElseIf hdid Then
                            hdid = hdid + Len(DF)
                            ' The two bytes after the marker give the length of the tables block.
                            ' For example, with the marker at 10, hdid becomes 30 and bytes 30–31
                            ' hold the length. With a length of 100, the tables are read from 32
                            ' and lk becomes 133. A length of zero or less stops the load.
                            dptr = LibMath.cvi(Mid(StartHdEnd, hdid, 2))
                            If dptr <= 0 Then
                                LibApi.Beep()
                                Exit Do
                            End If

                            sTables = Mid(StartHdEnd, hdid + 2, dptr)

                            lk = hdid + dptr + 3
                            sX = lk
                            prgGlobals.oModCyrazo(avIndex).GiveMeLabel(StartHdEnd, sX, filelabel)

                            ' Palette table
                            If prgSxd4.GiveMeFilePalette(sTables, avxPal) Then
                                'update table
                                If Not prgGlobals.oProp(avIndex).SetPalette(avxPal) Then prgGlobals.oProp(avIndex).InitPalette()
                            Else
                                ' Each table follows the same rule: if it parses and the setter
                                ' accepts it, it is kept; otherwise the property object
                                ' reinitialises that table.
                                prgGlobals.oProp(avIndex).InitPalette()
                            End If

                            ' Fonts table
                            If prgSxd4.GiveMeFileFonts(sTables, avxFntNames, avxFntIndexes) Then
                                'reset font table.
                                If Not prgGlobals.oProp(avIndex).SetFonts(avxFntNames, avxFntIndexes) Then
                                    prgGlobals.oProp(avIndex).InitFonts()
                                End If
                            Else
                                prgGlobals.oProp(avIndex).InitFonts()
                            End If

                            ' Layers table
                            If prgSxd4.GiveMeFileLayers(sTables, avxLayers) Then
                                ' The status array handed to SetLayers is filled only when the
                                ' status table also parses.
                                If prgSxd4.GiveMeFileLayersStatus(sTables, avxLyStatus) Then avxLyNoStatus = VB6.CopyArray(avxLyStatus)
                                If Not prgGlobals.oProp(avIndex).SetLayers(avxLayers, avxLyNoStatus) Then
                                    prgGlobals.oProp(avIndex).InitLayers()
                                End If
                            Else
                                prgGlobals.oProp(avIndex).InitLayers()
                            End If

                        Else

                            ' Without the full marker the label is located as in version 1.
                            ' Palette and fonts go back to their defaults, and the layer table is
                            ' not touched.
                            lk = modUpgradeFunctions.InStr(StartHdEnd, "]" & LibMath.Chr(0)) + 2

                            sX = lk - 1
                            prgGlobals.oModCyrazo(avIndex).GiveMeLabel(StartHdEnd, sX, filelabel)

                            prgGlobals.oProp(avIndex).InitPalette()
                            prgGlobals.oProp(avIndex).InitFonts()

                        End If

                    End If

                    ' Reads six values starting at lk, first the drawing extents and then the
                    ' window extents. Each set is passed through CheckDrawMinMax.
                    LibMath.SixRcvs(StartHdEnd, lk, dmaxx, dminx, dmaxy, dminy, dmaxz, dminz)
                    prgSxd4.CheckDrawMinMax(dmaxx, dminx, dmaxy, dminy, dmaxz, dminz)

                    LibMath.SixRcvs(StartHdEnd, lk, wdmaxx, wdminx, wdmaxy, wdminy, wdmaxz, wdminz)
                    prgSxd4.CheckDrawMinMax(wdmaxx, wdminx, wdmaxy, wdminy, wdmaxz, wdminz)
                End If

            ElseIf StartHdEnd = "\COORDINATES" & LibMath.Chr(1) Then

                ' Section markers read here end in Chr(1). When a loader fails, i is left as it
                ' was and the loop carries on from there.
                If prgGlobals.oMemCoordinate(avIndex).LoadData(filhdl) Then i = Seek(filhdl) - 1

            ElseIf StartHdEnd = "\BLOCKS" & LibMath.Chr(1) Then 'LEN 8 <<<<<<<<

                If prgGlobals.oMemBLK(avIndex).LoadData(filhdl) Then
                    i = Seek(filhdl) - 1
                End If

            ElseIf StartHdEnd = "\WMF" & LibMath.Chr(1) Then 'LEN 5 <<<<<<<<

                If prgGlobals.oMemWMF(avIndex).LoadData(filhdl) Then
                    i = Seek(filhdl) - 1
                End If

            ElseIf StartHdEnd = "\BMP" & LibMath.Chr(1) Then 'LEN 5 <<<<<<<<

                If prgGlobals.oMemBMP(avIndex).LoadData(filhdl) Then i = Seek(filhdl) - 1

            ElseIf StartHdEnd = "\KEYS" & LibMath.Chr(1) Then 'LEN 6 <<<<<<<<

                If prgGlobals.oHandle(avIndex).oKeys.LoadData(filhdl) Then
                    ' fHasKey is set only when the keys section loads successfully; a metarecords
                    ' section sets the same flag.
                    fHasKey = True ' <<<<<<<<<
                    i = Seek(filhdl) - 1
                End If

            ElseIf StartHdEnd = "\EXTRADATA" & LibMath.Chr(1) Then

                ' 3.2.0 Read as string.
                If prgGlobals.oHandle(avIndex).oExtraData.LoadData(filhdl) Then
                    ' fHasExtraData follows the same rule as fHasKey: it is set only after a
                    ' successful load.
                    fHasExtraData = True
                    i = Seek(filhdl) - 1
                End If

            ElseIf StartHdEnd = "\LINESTYLES" & LibMath.Chr(1) Then

                If prgGlobals.oProp(avIndex).LoadLineStyles(filhdl) Then i = Seek(filhdl) - 1

            ElseIf StartHdEnd = "\PROPERTIES" & LibMath.Chr(1) Then

                If prgGlobals.oProp(avIndex).LoadProperties(filhdl) Then i = Seek(filhdl) - 1

            ElseIf StartHdEnd = "\METARECORDS" & LibMath.Chr(1) Then

                If prgGlobals.oHandle(avIndex).oMetafile.LoadData(filhdl) Then
                    fHasKey = True ' <<<<<<<<<
                    i = Seek(filhdl) - 1
                End If

            ElseIf StartHdEnd = "\AVAXPROPERTIES" & LibMath.Chr(1) Then

                Dim cSize As Int32
                Dim l As Int32
                Dim propType As Int32

                ' The section holds a count followed by pairs of a type and a Single value. Type 1
                ' sets the line-style scale and type 2 sets the point radius. Any other type reads
                ' no value. Reaching end of file ends the section early.
                FileGet(filhdl, cSize)

                For l = 1 To cSize

                    If EOF(filhdl) Then Exit For

                    FileGet(filhdl, propType)
                    Select Case propType

                        Case 1 ' 3.1.0
                            FileGet(filhdl, propValue)
                            prgGlobals.oProp(avIndex).LineStyleScale = propValue

                        Case 2
                            FileGet(filhdl, propValue)
                            prgGlobals.oProp(avIndex).PointRadius = propValue

                        Case Else
                    End Select

                Next l
                i = Seek(filhdl) - 1

            ElseIf Not (StartHdEnd = "\STARTHEADER" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "BLOCKS" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "COORDINATES" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "WMF" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "BMP" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "KEYS" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "EXTRADATA" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "PROPERTIES" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "LINESTYLES" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "METARECORDS" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "AVAXPROPERTIES" & LibMath.Chr(0) Or _
              StartHdEnd = "\" & "ENDHEADER" & LibMath.Chr(0)) AndAlso Len(StartHdEnd) = 2 Then

                ' A two-byte token that is not one of the Chr(0) section names is an object record
                ' length; tokens of any other length are skipped. A length of 0 marks the end of
                ' the header and reads nothing.
                hdr = LibMath.cvi(StartHdEnd)
                If hdr = 0 Then
                    ' it was the endheader, forget about it.
                Else
                    ' The record is read into dwb as Shorts. For example, if Fnr(hdr) is 50, endr
                    ' is 24, giving 25 Shorts, and i moves ahead by 50 bytes. dwb is filled before
                    ' WriteSxdArrayObject is called and erased afterwards.
                    endr = Int(LibMath.Fnr(hdr) / 2) - 1
                    ReDim dwb(endr)

                    LibFileIO.ReadStreamXShortArray(filhdl, i, fileStat, dwb)
                    i = i + LibMath.Fnr(hdr)
                    WriteSxdArrayObject(hdr)
                    Erase dwb
                End If

            End If
        Loop

        ' The handle is closed on every path that opened it, including an early Exit Do.
        LibFileIO.Closef(filhdl, fileStat)

        DF = vbNullString
        ThatPath = vbNullString
        StartHdEnd = vbNullString

    End Sub

    ' <<<<<<<<<<<<<<<<<<<<<  WRITE/DRAW AN SXD OBJECT   >>>>>>>>>>>>>>>>>>>>>>>>>>>>

    Public Sub AddInObjColorAndLayer(ByRef sObjStr As cAddString)
        ' xxxxxxxxxxxxxxxx styles or index pattern xxxxxxxxxxxxxxxxxxxxxx
        Dim xstyle As Short
        ' Points store their point type in the style byte; every other object stores its line
        ' style there.
        If GrPnt = 0 Then
            xstyle = GrStyle
        Else
            xstyle = GrPtype
        End If

        ' A non-empty sMySets replaces the four layer, colour, width and style bytes. The Direct_
        ' methods set it in that same order.
        If Len(prgGlobals.oDim(avIndex).sMySets) Then
            sObjStr.AddString(prgGlobals.oDim(avIndex).sMySets)
        Else
            sObjStr.Add4Strings(LibMath.Chr(LayerNo), LibMath.Chr(GrClr), LibMath.Chr(GrPax), LibMath.Chr(xstyle))
        End If

        'restore sketch on solids
        sObjStr.Add3Strings(LibMath.Mks(GrSthZ1), LibMath.Mks(GrSthZ2), LibMath.Chr(PlaneOn))

        ' Each call allocates a new handle and writes it into the record after the sketch Z values
        ' and plane flag.
        sObjStr.AddString(prgGlobals.oHandle(avIndex).sHandle(prgGlobals.oHandle(avIndex).NewHandle))

    End Sub

    ''' <summary>
    ''' Returns 0 when the name is empty or FnExist returns 1; otherwise it returns the result of
    ''' NearInsertBLOCK. A sibling file ending in "~lk" is preferred when it exists; for example,
    ''' part.sxd becomes part.~lk.
    ''' </summary>
    Public Function InsertBlock(ByRef newblk As Short, ByRef sxdfl As String, ByRef pbX As Single, ByRef pbY As Single, ByRef pbZ As Single, ByRef iTrns As Short, ByRef t2(,) As Single, ByRef sProperties() As String) As Integer
        'This function writes an instance of a block in the file
        Dim BLK As String
        Dim oldfl As String

        If Len(sxdfl) = 0 Then Exit Function

        prgGlobals.oModSxd1(avIndex).GiveMeBlock(sxdfl, oldfl)
        If LibFileIO.FnExist(oldfl) <> 1 Then
            ' check for lk version.
            Dim lkpath As String = Mid(oldfl, 1, Len(oldfl) - 3) & "~lk"
            If LibFileIO.IsFile(lkpath) Then oldfl = lkpath
            ' 3.1.0 added properties parameter.
            InsertBlock = prgGlobals.oModCyrazo(avIndex).NearInsertBLOCK(oldfl, sxdfl, pbX, pbY, pbZ, telch, oObjStr, BLKlen, BLK, iTrns, t2, sProperties)

            ' asisobj is set to 2 before the record built by NearInsertBLOCK is written through
            ' WriteSxdObject.
            asisobj = 2
            WriteSxdObject()

            Dim sUndoRec As String
            Dim lastD As Short
            ' The undo code depends on newblk: 1 gives -14, 2 gives 14 and any other value gives
            ' 3. For any nonzero newblk, the block text is appended after the last record.
            If newblk = 1 Then
                lastD = -14
            Else
                lastD = 3
            End If
            If newblk = 2 Then lastD = 14
            sUndoRec = LibMath.Mki(lastD) & LastRec
            If newblk <> 0 Then sUndoRec = sUndoRec & BLK
            prgGlobals.oModSxd1(avIndex).UndoBuffer(CShort(1), sUndoRec)
            sUndoRec = Nothing
            BLK = Nothing

        End If
    End Function

    'This writes the ARC into the file..................................
    Public Sub WriteSxdArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
    ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, _
    ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef xr1 As Single, _
    ByRef yr1 As Single, ByRef zr1 As Single, ByRef sProperties() As String, Optional ByVal mat(,) As Single = Nothing)

        ' NearWriteSxdArc fills oObjStr and the record is written with asisobj at 2. asisobj is
        ' reset to 0 afterwards.
        prgGlobals.oModCyrazo(avIndex).NearWriteSxdArc(x1, y1, z1, _
                                                     x2, y2, z2, xc1, yc1, zc1, _
                                                     xr1, yr1, zr1, _
                                                     telch, oObjStr, BLKlen, _
                                                     sProperties, mat)

        asisobj = 2

        WriteSxdObject()
        asisobj = 0

    End Sub

    ''' <summary>
    ''' Writes the ellipse with the given attribute bytes, pushes undo code 3, redraws it when
    ''' AutoRedraw is on, and returns the handle current after the write. sMySets and WriteTohDC are
    ''' cleared before returning.
    ''' </summary>
    Public Function Direct_SxdEllipse(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                                     ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, _
                                     ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, _
                                     ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single, _
                                     ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                     ByRef iLayer As Short, ByRef sProperties() As String, Optional ByVal mat(,) As Single = Nothing) As Integer

        prgGlobals.oDim(avIndex).WriteTohDC = True

        prgGlobals.oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)

        WriteSxdArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xr1, yr1, zr1, _
                    sProperties, mat)

        prgGlobals.oDim(avIndex).sMySets = vbNullString

        PushUndoLastRec(3)

        'redraw of the ellipse on screen
        If prgGlobals.oProp(avIndex).AutoRedraw Then prgGlobals.oModSxd2(avIndex).ShowUnTransfEllipse(xc1, yc1, zc1, xr1, yr1, x1, y1, x2, y2, iClr, iWidth, iStyle, 0, sProperties)

        Direct_SxdEllipse = prgGlobals.oHandle(avIndex).Handle
        prgGlobals.oDim(avIndex).WriteTohDC = False

    End Function

    Public Function Direct_SxdArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, _
                                 ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, _
                                 ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, _
                                 ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single, _
                                 ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                 ByRef iLayer As Short, ByRef sProperties() As String, _
                                 ByVal CurveType As Integer, ByVal iTrns As Short, ByVal mat3x3(,) As Single) As Integer

        ' Only curve types 0 and 2 write anything; any other value returns 0.
        If CurveType = 0 Then ' POLYLINE
            Dim adjustedR As Single
            Dim PolyStr As String
            Dim iType As Short
            ArcCenter = 0

            prgGlobals.oDim(avIndex).WriteTohDC = True

            PolyStr = vbNullString

            ' The radius is measured in XY only, from the start point to the centre.
            prgGlobals.oMath(avIndex).Distance(x1, y1, xc1, yc1, adjustedR)

            ' A sector count of zero from the properties falls back to 72 sectors.
            ArcPoints = prgGlobals.oProp(avIndex).CircleSectors
            If ArcPoints = 0 Then ArcPoints = 72

            ' 3.2.5 Optimize sectors to match the desired sector length in inches.
            If prgGlobals.oProp(avIndex).ArcSegmentsLength Then
                ' use sector length instead of sectors number.

                Dim circ As Single
                ' For example, a radius of 10 and a segment length of 0.5 give circ ≈ 62.83 and
                ' 125 sectors, before clamping to the minimum and maximum.
                circ = 6.28318531# * adjustedR

                ' 3.2.5 check if sectors number reached maximum or minimum.
                ArcPoints = Int(circ / prgGlobals.oProp(avIndex).ArcSegmentsLength)

                ' set MIN sectors
                If ArcPoints < prgGlobals.oProp(avIndex).MinCircleSectors Then ArcPoints = prgGlobals.oProp(avIndex).MinCircleSectors
                ' set MAX sectors
                If ArcPoints > prgGlobals.oProp(avIndex).MaxCircleSectors Then ArcPoints = prgGlobals.oProp(avIndex).MaxCircleSectors
            End If

            ' MakeArc3Points is called with iType -4 and then with -2. PolyStr is cleared between
            ' the calls, so only the second result reaches WriteSxdPolyLine.
            iType = -4

            prgGlobals.oModSxd1(avIndex).MakeArc3Points(xc1, yc1, zc1, adjustedR, x1, y1, x2, y2, _
                                                        xr1, yr1, ArcPoints, PolyStr, iType, iClr, ArcCenter, _
                                                        sProperties)

            iType = -2

            PolyStr = vbNullString

            prgGlobals.oModSxd1(avIndex).MakeArc3Points(xc1, yc1, zc1, adjustedR, x1, y1, x2, y2, _
                                                      xr1, yr1, ArcPoints, PolyStr, iType, iClr, ArcCenter, _
                                                      sProperties)

            prgGlobals.oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)
            'WRITE THE SXD POLY LINE HERE

            WriteSxdPolyLine(PolyStr, sProperties)

            prgGlobals.oDim(avIndex).sMySets = vbNullString

            PushUndoLastRec(3)

            ' direct circle type 0
            Direct_SxdArc = prgGlobals.oHandle(avIndex).Handle
            prgGlobals.oDim(avIndex).WriteTohDC = False

        ElseIf CurveType = 2 Then ' NURBS
            ' NURBS CURVE
            Dim MulX(3, 3) As Single
            ' With iTrns equal to 1 the caller's matrix is stored; any other value stores the
            ' identity matrix. Only indices 1 to 3 of MulX are written.
            If iTrns = 1 Then ' save transformation
                MulX = mat3x3
            Else
                ' transformation set to identity.
                LibMath.MATidn(MulX)
            End If

            ' The curve payload is the curve type, then the start, end and centre points, then the
            ' matrix row by row. Each value is packed with Mks, and the whole payload is passed to
            ' Direct_SxdCurve.
            Dim cAS As New cAddString
            'reset
            cAS.BeginAdd()

            Dim sk As String

            ' add data.

            sk = LibMath.Mki(CurveType)
            cAS.AddString(sk)

            sk = LibMath.Mks(x1)
            cAS.Add3Strings(sk, LibMath.Mks(y1), LibMath.Mks(z1))

            sk = LibMath.Mks(x2)
            cAS.Add3Strings(sk, LibMath.Mks(y2), LibMath.Mks(z2))
            sk = LibMath.Mks(xc1)
            cAS.Add3Strings(sk, LibMath.Mks(yc1), LibMath.Mks(zc1))

            sk = LibMath.Mks(MulX(1, 1))
            cAS.Add3Strings(sk, LibMath.Mks(MulX(1, 2)), LibMath.Mks(MulX(1, 3)))

            sk = LibMath.Mks(MulX(2, 1))
            cAS.Add3Strings(sk, LibMath.Mks(MulX(2, 2)), LibMath.Mks(MulX(2, 3)))

            sk = LibMath.Mks(MulX(3, 1))
            cAS.Add3Strings(sk, LibMath.Mks(MulX(3, 2)), LibMath.Mks(MulX(3, 3)))

            sk = cAS.CurString()

            Direct_SxdArc = Direct_SxdCurve(sk, iClr, iWidth, iStyle, iLayer, sProperties)

        End If

    End Function

    ''' <summary>
    ''' Builds one type-3 record in oObjStr. The parts are the length and arxcc, then chrS and the
    ''' code, then the attributes, the geometry, the properties and finally the telch terminator.
    ''' </summary>
    Public Sub WriteSxdPolyLine(ByRef polyStr As String, ByRef sProperties() As String)
        ' CODE = 3
        Dim knd As Short
        Dim reclen As Single
        Dim psthrecx As Short
        Dim tCode As String

        Dim wpn As Single

        ' The length counts 2, plus StartPos, plus the geometry, plus 1 terminator byte. When
        ' properties are on, it also adds their length and 2 more bytes. For example, StartPos 20
        ' with 48 geometry bytes and no properties gives 71.
        If prgGlobals.oDim(avIndex).Properties_On Then
            wpn = prgSxd4.PropLen(sProperties, avIndex)
            psthrecx = LibMath.Fni(wpn)
            reclen = 2 + LibMath.Fnr(StartPos) + Len(polyStr) + 1 + _
            LibMath.Fnr(psthrecx) + 2
        Else
            reclen = 2 + StartPos + Len(polyStr) + 1
        End If

        oObjStr.BeginAdd()

        oObjStr.AddString(LibMath.Mki(LibMath.Fni(reclen)) & LibMath.Chr(arxcc))

        knd = 3 ' relevant code
        oObjStr.AddString(chrS & LibMath.Chr(knd))

        AddInObjColorAndLayer(oObjStr)

        oObjStr.AddString(polyStr)
        ' polyStr is passed ByRef, so the caller's string is emptied here.
        polyStr = vbNullString

        'Secret properties.
        prgSxd4.SetProperties(oObjStr, sProperties, avIndex)

        tCode = LibMath.Chr(telch)

        oObjStr.AddString(tCode) '<<<<< '7
        tCode = vbNullString
        ' asisobj is 3 only for the duration of the write.
        asisobj = 3

        WriteSxdObject()
        asisobj = 0

    End Sub

    ''' <summary>
    ''' Arrays are read from index 1 to the upper bound of x1. More than 600 segments, or the
    ''' extended-polyline option, goes to Direct_SxdXBlockPolyLine instead.
    ''' </summary>
    Public Function Direct_SxdBlockLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, _
                                    ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, _
                                    ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                                    ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        '>>>>>>>>>>>>>sxd format >>>>>>>>>>>>>>>>>>>>>
        ' <<<<< ADD THE POLYLINE RECORD BLOCK OF 0 COORDINATES IN THE FILE >>>>>>>>>

        Dim ilo As Integer
        Dim i As Short
        Dim reclen As Single
        Dim xmem As Short
        Dim psthrecx As Short
        Dim kti As Short
        Dim uxy As String

        ' >>>>>>>>>>>>>>>>>>>>>>>>>>>>>
        ilo = UBound(x1)
        If ilo > 600 Or prgGlobals.oProp(avIndex).b_XPolylineOn Then
            Direct_SxdBlockLines = Direct_SxdXBlockPolyLine(x1, y1, z1, x2, y2, z2, _
                                             iClr, iWidth, iStyle, iLayer, sProperties)
        Else
            xmem = CShort(ilo)

            ' Only y1 and z1 are checked against the size of x1. If either differs, or there are
            ' no segments, the function returns 0.
            If xmem <> UBound(y1) Or xmem <> UBound(z1) Or xmem = 0 Then Exit Function

            ' A single segment is written as a plain line rather than a block record.
            If xmem = 1 Then
                Direct_SxdBlockLines = Direct_SxdLine(x1(1), y1(1), z1(1), x2(1), _
                                                      y2(1), z2(1), iClr, iWidth, _
                                                      iStyle, iLayer, sProperties, False)
            Else
                ' Each segment takes six Singles of 4 bytes, so 24 bytes; for example, 10 segments
                ' give 240 bytes.
                xmem = (xmem * 4 * 3 * 2)

                If xmem > 28800 Then Exit Function

                kti = 3 'TYPE OF THE OBJECT BEING CREATED

                If prgGlobals.oDim(avIndex).Properties_On Then
                    psthrecx = LibMath.Fni(prgSxd4.PropLen(sProperties, avIndex))
                    reclen = 2 + LibMath.Fnr(StartPos) + LibMath.Fnr(xmem) + 1 + _
                    LibMath.Fnr(psthrecx) + 2
                Else
                    reclen = 2 + LibMath.Fnr(StartPos) + LibMath.Fnr(xmem) + 1
                End If

                prgGlobals.oDim(avIndex).WriteTohDC = True
                uxy = vbNullString

                'write the polyline record.
                For i = 1 To ilo
                    uxy = uxy & LibMath.FnMks6(x1(i), y1(i), z1(i), x2(i), y2(i), z2(i))
                    ' With AutoRedraw on, each segment is also drawn on screen in XY as it is
                    ' packed.
                    If prgGlobals.oProp(avIndex).AutoRedraw Then SxdLine(x1(i), y1(i), x2(i), y2(i), iClr)
                Next i

                prgGlobals.oDim(avIndex).WriteTohDC = False

                ' The byte length was computed before packing, so it has to match the 24 bytes per
                ' segment packed into uxy.
                NearDirectPolyLine(oObjStr, uxy, reclen, chrS, kti, iLayer, iClr, _
                                   iWidth, iStyle, GrSthZ1, GrSthZ2, PlaneOn, sProperties)

                Direct_SxdBlockLines = prgGlobals.oHandle(avIndex).Handle

            End If
        End If

        ' >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>

    End Function

    ''' <summary>
    ''' Writes the same record layout as WriteSxdPolyLine, but takes the attribute bytes from its
    ''' parameters instead of sMySets or the current settings. The reclen given by the caller is
    ''' written unchanged. It allocates a new handle, writes the record with asisobj at 3, and
    ''' pushes undo code 3.
    ''' </summary>
    Public Sub NearDirectPolyLine(ByRef sObjStr As cAddString, ByRef polyStr As String, ByRef reclen As Single, ByRef chrS As String, ByRef knd As Short, ByRef iLayer As Short, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef GrSthZ1 As Single, ByRef GrSthZ2 As Single, ByRef PlaneOn As Short, ByRef sProperties() As String)
        Dim tCode As String
        Dim psthrecx As Short

        sObjStr.BeginAdd()

        sObjStr.Add2Strings(LibMath.Mki(LibMath.Fni(reclen)), LibMath.Chr(arxcc))

        sObjStr.Add2Strings(chrS, LibMath.Chr(knd))

        sObjStr.Add4Strings(LibMath.Chr(iLayer), LibMath.Chr(iClr), LibMath.Chr(iWidth), LibMath.Chr(iStyle))

        sObjStr.Add3Strings(LibMath.Mks(GrSthZ1), LibMath.Mks(GrSthZ2), LibMath.Chr(PlaneOn))

        sObjStr.AddString(prgGlobals.oHandle(avIndex).sHandle(prgGlobals.oHandle(avIndex).NewHandle))

        sObjStr.AddString(polyStr)

        'Secret properties.
        prgSxd4.SetProperties(sObjStr, sProperties, avIndex)

        tCode = LibMath.Chr(telch)

        sObjStr.AddString(tCode)
        tCode = vbNullString
        asisobj = 3

        WriteSxdObject()
        asisobj = 0

        psthrecx = 3 'the circle code = type
        PushUndoLastRec(psthrecx)

    End Sub
End Class

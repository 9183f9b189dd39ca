Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cCyrazoNav
    ''' <summary>
    ''' Returns 0 on every early exit, because iRet is set only by Add_Shape. For types 4 and 5 the
    ''' pattern may be replaced by a temporary file path before Add_Shape sees it.
    ''' </summary>
    Private Function AddThisShape(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef mShape1 As CyrazoFill_t, ByRef sProperties() As String, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef ShapeType As CyrazoShapeType) As Integer

        ' Formal: returns 0 on error, otherwise the new handle of the
        ' shape definition. If above parameters are in error AddShape
        ' should assume defaults, such as Clr=0, etc....
        ' Note: line code fails in SXD
        'shape w/ transparency and solid fill. After this update SXD
        'shapes with fill < 100 create a card. (see CUT and PASTE as
        'metafile to paste as SXD).
        'hacks add_shape (needed by Nav.add_picture... Sxd16 can not do
        'texture/transparency correctly, leaves the shape w/ a blank solid fill...

        Dim mShape As CyrazoFill_t
        mShape = mShape1

        ' Any opacity other than 100 drops the zoom bitmap and marks it as holding transparent
        ' polygons before the shape is added.
        If prgSxd4.GetPatternOpacity(mShape.sPattern) <> 100 Then
            oBmpScreen(avIndex).DeleteZoomBitmap()
            oBmpScreen(avIndex).oZoomBitmap.LockBitmapDraw = True
            oBmpScreen(avIndex).oZoomBitmap.fHasTransparentPolygons = True
        End If

        '=========================
        Dim iRet As Integer
        Dim sDirOut As String
        Dim sTmpBmpFile As String
        Dim sTmpAmlFile As String
        Dim iBmpMaxCol As Integer
        Dim IsItAML As Boolean
        If mShape.iType = 4 Or mShape.iType = 5 Then '4 Animate ,5 Animate Links
            ' Temporary files go under TMP\ in the work directory. If that directory cannot be
            ' created, no shape is added.
            sDirOut = oDim(avIndex).sWorkDir & "TMP\"
            If Not LibFileIO.isDirectory(sDirOut) Then
                If Not LibFileIO.MakeDirectory(sDirOut) Then GoTo errExit
            End If
            Dim sToken As String
            sToken = ","
            Dim sGrPic As String : sGrPic = mShape.sPattern
            ' An empty file list ends the add with 0.
            If Len(sGrPic) = 0 Then GoTo errExit
            Dim sFiles() As String
            ' The pattern is a comma-separated file list. GetToken returns the count and fills
            ' sFiles from index 1.
            Dim iEleMents As Integer : iEleMents = GetToken(sGrPic, sFiles, sToken)
            Dim i As Integer
            Dim sDestName As String
            If iEleMents > 1 Then
                For i = 1 To iEleMents
                    sFiles(i) = RTrim(sFiles(i))
                Next
                ' With more than one file the list must pass IsManyFiles, or nothing is added.
                If Not LibFileIO.IsManyFiles(sFiles) Then GoTo errExit
                IsItAML = True
                If mShape.iType = 4 Then 'Animate
                    Dim iLenEle As Integer
                    iLenEle = UboundStrX(sFiles)
                    Dim sAML() As String
                    ReDim sAML(iLenEle)
                    For i = 1 To iLenEle
                        Dim ste As String
                        ste = sTrimFileName(sFiles(i))
                        LibGen.AllagiCha(ste, ".", "_")
                        ' Each source gets its own temporary copy, named after the trimmed file
                        ' name with a "~" prefix and a .TMP suffix.
                        sAML(i) = sDirOut & "~" & ste & ".TMP"
                        ' IncludePictureFile accepts only AVI and WMF sources, so any other file
                        ' ends the add with 0.
                        If Not IncludePictureFile(sFiles(i), sAML(i), iBmpMaxCol) Then
                            DeleteTmpFiles(sAML)
                            GoTo errExit
                        End If
                    Next i
                    sDestName = sDirOut & sCreateNameFromManyFiles(sFiles) & ".AAF"
                    If Not CreateCyrazoAnimateFile(sAML, sDestName) Then
                        DeleteTmpFiles(sAML)
                        GoTo errExit
                    End If
                    For i = 1 To iLenEle
                        LibFileIO.DeleteFile(sAML(i))
                    Next
                    mShape.sPattern = sDestName
                ElseIf mShape.iType = 5 Then 'animate link
                    ' Links build the .AAF straight from the source files, with no temporary
                    ' copies.
                    sTmpAmlFile = sDirOut & sCreateNameFromManyFiles(sFiles) & ".AAF"
                    If Not CreateCyrazoAnimateFile(sFiles, sTmpAmlFile) Then GoTo errExit
                    mShape.sPattern = sTmpAmlFile
                End If

            Else 'only one file
                ' A single file of type 5 keeps its pattern unchanged; only type 4 is copied to a
                ' temporary file.
                If mShape.iType = 4 Then 'animate
                    iBmpMaxCol = 8
                    sDestName = mShape.sPattern ' just to simplify copied code.
                    Dim ste2 As String
                    ste2 = sTrimFileName(sDestName)
                    LibGen.AllagiCha(ste2, ".", "_")
                    sTmpBmpFile = sDirOut & "~" & ste2 & ".TMP"
                    If Not IncludePictureFile(sDestName, sTmpBmpFile, iBmpMaxCol) Then GoTo errExit
                    mShape.sPattern = sTmpBmpFile
                End If
            End If
        End If
        ' Type 7 takes an extra vertex whose x and y are read from the first eight characters of
        ' the pattern as two 4-byte Singles. Its z stays 0.
        If mShape.iType = 7 Then '7 for matrix (6)
            ' The copies are extended, so the caller's ByRef vertex arrays keep their length.
            Dim xV1() As Single = VB6.CopyArray(xV)
            Dim yV1() As Single = VB6.CopyArray(yV)
            Dim zV1() As Single = VB6.CopyArray(zV)
            Dim sGrPic2 As String : sGrPic2 = mShape.sPattern
            Dim i As Integer

            i = UboundSngX(xV1)
            i = i + 1
            ReDim Preserve xV1(i)
            ReDim Preserve yV1(i)
            ReDim Preserve zV1(i)
            xV1(i) = cvs(Mid(sGrPic2, 1, 4))
            yV1(i) = cvs(Mid(sGrPic2, 5, 4))
            iRet = oCyrazo(avIndex).Add_Shape( _
                               xV1, _
                               yV1, _
                               zV1, _
                               mShape, _
                               sProperties, _
                               iClr, _
                               iWidth, _
                               iStyle, _
                               iLayer, _
                               ShapeType _
                               )
        Else
            iRet = oCyrazo(avIndex).Add_Shape( _
                               xV, _
                               yV, _
                               zV, _
                               mShape, _
                               sProperties, _
                               iClr, _
                               iWidth, _
                               iStyle, _
                               iLayer, _
                               ShapeType _
                               )
        End If

        ' After Add_Shape, the single-file copy (type 4) or the built link .AAF (type 5) is
        ' deleted and removal of the TMP directory is attempted.
        If mShape.iType = 4 Then '4 for Animate
            If Not IsItAML Then LibFileIO.DeleteFile(sTmpBmpFile)
            LibFileIO.RemoveDirectory(sDirOut)
        ElseIf mShape.iType = 5 Then 'animate links
            If IsItAML Then
                LibFileIO.DeleteFile(sTmpAmlFile)
                LibFileIO.RemoveDirectory(sDirOut)
            End If
        End If
        '=========================

errExit:

        AddThisShape = iRet

    End Function
    Private Sub DeleteTmpFiles(ByRef sTmpFiles() As String)
        Dim k As Integer
        For k = 1 To UBound(sTmpFiles)
            If Len(sTmpFiles(k)) > 0 Then LibFileIO.DeleteFile(sTmpFiles(k))
        Next k
    End Sub
    ''' <summary>
    ''' Copies an AVI or WMF source to the temporary path and returns True if the copy exists. Other
    ''' formats, or any runtime error, return False.
    ''' </summary>
    Private Function IncludePictureFile(ByRef sBmpFile As String, _
                                           ByRef sTmpBmpFile As String, _
                                               ByRef nMapMode As Integer) As Boolean
        On Error GoTo errIncludePictureFile
        If LibMetafile.IsAVIFile(sBmpFile) Then
            LibFileIO.DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            Return LibFileIO.IsFile(sTmpBmpFile)
        End If
        If LibMetafile.IsWMFFile(sBmpFile) Then
            LibFileIO.DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = LibFileIO.IsFile(sTmpBmpFile)
        End If
errIncludePictureFile:
    End Function
    ''' <summary>
    ''' Returns 0 when the control is disabled, no control index is set, or the text is blank. A
    ''' DocumentWidth of 0 means the text is measured, and the measured width is written back to the
    ''' caller.
    ''' </summary>
    Public Function Add_ShapeDocument( _
                          ByVal sDocumentText As String, _
                          ByVal x As Single, _
                          ByVal y As Single, _
                          ByVal z As Single, _
                          ByRef DocumentWidth As Single, _
                          ByVal DocumentTextHeight As Single, _
                          ByVal Angle As Single, _
                          ByRef vItemProperties As Object, _
                          ByVal iFontNumber As Short, _
                          ByVal iClr As Short, _
                          ByVal iWidth As Short, _
                          ByVal iStyle As Short, _
                          ByVal iLayer As Short, _
                          ByVal zOrder As Integer) As Integer

        ' Lets implement Document Shape through add shape and not through direct write (sxddocument). This
        ' is not a real way of doing this work and it has many limitation and bugs. (for example if you
        ' select scale that is < 1, the text will not be visible). Also we wnat to implement real time changes
        ' to the element (such as angle, scale with predefined size (else we have to destroy and rewrite
        ' everything).

        If Not Enabled Then
            Exit Function
        End If

        If avIndex = 0 Then Exit Function


        Dim sDocTxt As String, TStyle As Short

        sDocTxt = RTrim(sDocumentText)
        ' RTrim removes trailing spaces only, so text that is just a CR after them counts as
        ' empty.
        If (Len(sDocTxt) = 0 Or sDocTxt = Chr(13)) Then GoTo ExitDoc
        ' The text always ends in CrLf before it is measured and stored.
        If (Right(sDocTxt, 2) <> vbCrLf) Then
            sDocTxt = sDocTxt + vbCrLf
        End If
        If Not oProp(avIndex).WinFontsEnabled Then
            ' This function does not work for WIN fonts, only SXD. !!
            If oProp(avIndex).Language = 30 Then DosGreek(sDocTxt) ' DOS Greek
        End If
        sDocumentText = sDocTxt
        If Len(sDocumentText) = 0 Then GoTo ExitDoc
        Dim sProperties() As String

        ' Only a String array is taken as properties; anything else leaves sProperties unassigned.
        If Not IsNothing(vItemProperties) Then
            If VarType(vItemProperties) = vbArray + vbString Then
                sProperties = vItemProperties
            End If
        End If

        CheckColorEtc(iClr, iWidth, iStyle, TStyle, iLayer, avIndex)
        Dim trnsf(3, 3) As Single
        oMath(avIndex).MATidn(trnsf)

        Dim ShapeType As CyrazoShapeType
        ShapeType = CyrazoShapeType.Document_s

        Dim oText As cRichText
        oText = New cRichText

        oText.TheText = sDocumentText
        oText.Text_X = x
        oText.Text_Y = y
        oText.avIndex = avIndex


        Dim trns3(,) As Single, bHasTrans As Boolean, iMapMode As Short
        trns3 = VB6.CopyArray(trnsf)
        ' MakeTransformationString runs on a copy of the identity matrix, and bHasTrans is set
        ' only when it reports map mode 1.
        MakeTransformationString(trns3, iMapMode)
        If iMapMode = 1 Then bHasTrans = True
        ' These flags apply to the DrawTheText call below. xMax, xMin and Height are read from it
        ' afterwards.
        oText.bDraw = False : oText.bCalcBorder = True
        oText.bHasTrans = bHasTrans
        oText.avIndex = avIndex
        ' Single.MaxValue stands for an unlimited width while measuring, and it is replaced by the
        ' measured width below.
        If DocumentWidth = 0 Then DocumentWidth = Single.MaxValue
        oText.DrawTheText(DocumentTextHeight, DocumentWidth, Nothing)
        If DocumentWidth = Single.MaxValue Then
            ' This adds a 10% margin to the measured extent. For example, text from xMin 2 to xMax
            ' 12 gives a width of 11.
            DocumentWidth = 1.1 * Math.Abs(oText.xMax - oText.xMin)
        End If
        Dim bheight As Single
        ' Height is read before oText is released.
        bheight = oText.Height

        oText.bCalcBorder = False : oText = Nothing


        ' In AUTOCADBLOCK and drawing just ignore those 4 points.
        Dim x1() As Single
        Dim y1() As Single
        Dim z1() As Single


        ' Index 0 is unused. Corners 1 to 4 run from (x, y) down by the text height and across by
        ' the width. With x 10, y 50, height 5 and width 20 they are (10,50), (10,45), (30,45),
        ' (30,50).
        ReDim x1(4)
        ReDim y1(4)
        ReDim z1(4)

        x1(1) = x : y1(1) = y : z1(1) = z
        x1(2) = x : y1(2) = y - bheight : z1(2) = z
        x1(3) = x + DocumentWidth : y1(3) = y - bheight : z1(3) = z
        x1(4) = x + DocumentWidth : y1(4) = y : z1(4) = z

        If Angle <> 0 Then
            ' The matrix is reset to identity, and the box is rotated by Angle about the insertion
            ' point (x, y).
            oMath(avIndex).MATidn(trnsf)
            Dim nErr As Short
            oMath(avIndex).Rot2dMat(Angle, x, y, nErr, trnsf)
            oMath(avIndex).TransformVertices(trnsf, x1, y1)
        End If

        ' End ignore
        Dim mShape1 As New CyrazoFill_t
        mShape1.iType = 11 'Document
        mShape1.zOrder = zOrder
        ' The pattern carries the text together with its height, width and angle.
        Dim todoDoc As String = CreateShapeDocumentData(sDocumentText, DocumentTextHeight, DocumentWidth, Angle)
        mShape1.sPattern = todoDoc

        Dim fBit0 As Boolean 'AutoSizing
        Dim fBit1 As Boolean 'fWallPaper
        Dim fBit2 As Boolean 'fFromFile
        Dim fBit3 As Boolean 'fDisControls
        Dim fBit4 As Boolean 'fRotateTexture
        ' All flag locals stay False, so only the fourth flag argument is True.
        mShape1.lFlags = CreatePatternFlags(fBit0, fBit1, fBit2, Not fBit3, fBit4)
        Dim retVal As Integer
        retVal = AddThisShape( _
                     x1, _
                     y1, _
                     z1, _
                     mShape1, _
                     sProperties, _
                     iClr, _
                     iWidth, _
                     iStyle, _
                     iLayer, _
                     ShapeType _
                     )
        Add_ShapeDocument = retVal
ExitDoc:
    End Function
    ''' <summary>
    ''' Returns 0 for blank text; otherwise it returns the result of Direct_SxdDocument.
    ''' </summary>
    Public Function Add_Document(ByVal sText As String, _
                                 ByRef x As Single, _
                                 ByRef y As Single, _
                                 ByRef z As Single, _
                                 ByRef bHasTrans As Boolean, _
                                 ByRef trns33(,) As Single, _
                                 ByRef PageWidth As Single, _
                                 ByRef FontSize As Single, _
                                 ByRef TStyle As Short, _
                                 ByRef iClr As Short, _
                                 ByRef iWidth As Short, _
                                 ByRef iStyle As Short, _
                                 ByRef iLayer As Short, _
                                 ByRef sProperties() As String _
                                 ) As Integer
        ' This is obsolete. It was using the Effects.Document as CyrazoDocument. However,
        ' there are some problems with TTF font when using zoom, thus we like to use SXD.
        ' If you want to add_document you should substitus it with add_sxddocument.. I
        ' still I keep it active for the time being so to see the problems that remain.
        Dim VL2 As String
        'The following Statement deletes any nulls found appended to strings read in from files with Binary attribute.
        VL2 = RTrim(sText) 'without this function there is problem. Dont know why.
        If (Len(VL2) = 0 Or VL2 = Chr(13)) Then GoTo ExitDOCT
        If (Right(VL2, 2) <> vbCrLf) Then VL2 = VL2 + vbCrLf
        If Not oProp(avIndex).WinFontsEnabled Then
            ' This function does not work for WIN fonts, only SXD. (The neg
            ' spacing creates a fault when using add_line and exits.
            If oProp(avIndex).Language = 30 Then DosGreek(VL2) ' DOS Greek
        End If
        SmallCancel()
        Add_Document = oModSxd(avIndex).Direct_SxdDocument(VL2, x, y, z, bHasTrans, trns33, PageWidth, FontSize, TStyle, iClr, iWidth, iStyle, iLayer, sProperties)
ExitDOCT:
    End Function
    ''' <summary>
    ''' Returns False when the file is missing or no handle was added; RetHandles is then left as
    ''' given.
    ''' </summary>
    Public Function Add_DXF(ByRef sDxfFile As String, _
                            ByRef sDxfLayers As String, _
                            ByRef X As Single, ByRef Y As Single, ByRef z As Single, _
                            ByRef sProperties() As String, _
                            ByRef fNoText As Boolean, ByRef fNoBlock As Boolean, _
                            ByRef fNoDimension As Boolean, _
                            ByRef iType As Short, _
                            ByRef RetHandles() As Integer) As Boolean
        ' sDxfFile: Filename to dxf file in disk (filename in cyrazo readable)
        ' sDxfLayers: Layers to use, based on DXF layer name and comma
        '             separated or blank to get all layers.
        ' X,Y,Z base point of import
        ' sProperties: This is a string array that holds properties for
        '              block insertion. They are:
        '          0 = Color of block (Byte)
        '          1 = LineWidth of block (Real)
        '          2 = LineStyle of block (Byte)
        '          3 = Layer (Byte)
        If Not IsFile(sDxfFile) Then Exit Function
        Dim L1 As Integer : L1 = oHandle(avIndex).Handle
        oDim(avIndex).AutoAction = True
        oDirect(avIndex).Set_DxfInData(sDxfFile, sDxfLayers, X, Y, z, sProperties, fNoText, fNoBlock, fNoDimension)
        ' An iType other than 0 or 1 sets no command, so no new handles appear and the result is
        ' False.
        If iType = 0 Then
            Command = CyrazoCommand.Dxf_In_c
        ElseIf iType = 1 Then
            Command = CyrazoCommand.Dwg_In_c
        End If
        Dim L2 As Integer : L2 = oHandle(avIndex).Handle
        ' Handles issued between the two reads of the counter are returned in RetHandles from
        ' index 1. With L1 = 100 and L2 = 103, the array holds 101, 102 and 103.
        If L1 < L2 Then
            ReDim RetHandles(L2 - L1)
            Dim i3 As Integer
            For i3 = L1 + 1 To L2
                RetHandles(i3 - L1) = i3
            Next i3
            Add_DXF = True
        End If
        ' The import data, AutoAction and the command are cleared whether or not anything was
        ' imported.
        oDirect(avIndex).Erase_DxfInData()
        oDim(avIndex).AutoAction = False
        Cancel()
    End Function
    Public Function Add_SVG(ByRef sSVGFile As String, _
                            ByRef X As Single, _
                            ByRef Y As Single, _
                            ByRef z As Single, _
                            ByRef sProperties() As String, _
                            ByRef RetHandles() As Integer) As Boolean
        ' sSVGFile: Filename to SVG file in disk (filename in cyrazo readable)
        ' X,Y,Z base point of import
        ' sProperties: This is a string array that holds properties for
        '              block insertion. They are:
        '          0 = Color of block (Byte)
        '          1 = LineWidth of block (Real)
        '          2 = LineStyle of block (Byte)
        '          3 = Layer (Byte)
        If Not IsFile(sSVGFile) Then Exit Function
        Dim L1 As Integer : L1 = oHandle(avIndex).Handle
        oDim(avIndex).AutoAction = True
        Dim i As Integer
        'redraw got a chance of doing the drawing on first page before
        'the AddSvg had the chance to ... end therefore we
        'shut the redraw until we finish.
        Dim fRedraw As Boolean : fRedraw = oDim(avIndex).UndoPause
        ' UndoPause and AutoRedraw are saved, overridden during the import and put back
        ' afterwards.
        oDim(avIndex).UndoPause = True
        If oSVG IsNot Nothing Then
            oSVG = Nothing
        End If
        ' A fresh cSVG is built for every import and released afterwards, so no state carries over
        ' between calls.
        oSVG = New cSVG()
        oSVG.OriginTopLeft = oProp(avIndex).OriginTopLeft
        Dim ffAutoRedraw As Boolean : ffAutoRedraw = oProp(avIndex).AutoRedraw
        oProp(avIndex).AutoRedraw = False
        oSVG.ImportSVGFile(sSVGFile, X, Y, z, sProperties)
        oProp(avIndex).AutoRedraw = ffAutoRedraw
        oSVG = Nothing
        oDim(avIndex).UndoPause = fRedraw
        Dim L2 As Integer : L2 = oHandle(avIndex).Handle
        ' The same handle range rule as Add_DXF applies: RetHandles gets L1 + 1 to L2 from index
        ' 1.
        If L1 < L2 Then
            ReDim RetHandles(L2 - L1)
            For i = L1 + 1 To L2
                RetHandles(i - L1) = i
            Next i
            Add_SVG = True
            ' The added objects are pushed to undo only when at least one handle was created.
            oModSxd(avIndex).PushToUndoLastObjects()
        End If
        oDim(avIndex).AutoAction = False
        Cancel()
    End Function

    Public Function GetProperties(ByRef avMyHandles() As Integer, _
                                  ByRef iType() As CyrazoItemType, _
                                  ByRef sProperies() As Object, _
                                  ByRef vData() As Object) As Boolean
        ' Purpose: To be used in ActiveX controls not to
        '          transfer oSxd objects to end user, but
        '          to transfer properties of those obects.
        '          After this call, user should use
        '          GetShapeProperties, GetBlockProperties,
        '          GetBlockDefinitionProperties and
        '          GetLayerProperties to get called
        '          sProperies() and vData().
        'Parameters:
        'avMyHandles() As Integer -> Array of indexes to be
        '                            read.
        'iType() As AVAXTYPE -> Array of item type for each
        '                       avMyHandles item.
        '                       (Not an input parameter)
        'sProperies() As String -> Array of properties. This
        '                          is tokinized by GetToken
        '                          with "," being the token.
        '                          (Not an input parameters)
        'vData() As Object -> Array of values, that combined with
        '                     sPropierties gives the main object's
        '                     properties. Its type varies. You
        '                     can empty the array if you want.
        '                     (Not an input parameters)
        'return: True if all of them were read. False if in error.
        On Error GoTo ExitNow
        Dim lHandles As Integer : lHandles = UboundLngX(avMyHandles)
        ' An empty handle list returns False. The output arrays are resized to the handle count
        ' and filled from index 1.
        If lHandles <= 0 Then Exit Function
        ReDim sProperies(lHandles)
        ReDim iType(lHandles)
        ReDim vData(lHandles)
        Dim lLimit As Integer : lLimit = 10000
        ' Up to 10000 handles are read in one call.
        If lHandles <= lLimit Then Return oModSxd(avIndex).GetSxdProperties(avMyHandles, iType, sProperies, vData)

        ' The batch buffers are used from index 1, and lLimit shrinks to the count left for the
        ' last batch. For example, 25000 handles are read as batches of 10000, 10000 and 5000.
        Dim avGetHandles(lLimit) As Integer
        Dim iGetType(lLimit) As CyrazoItemType
        Dim sGetProperies(lLimit) As Object
        Dim vGetData(lLimit) As Object
        Dim lLoop As Integer : lLoop = 0
        Dim lTotal As Integer : lTotal = 0
        Dim fOut As Boolean
        Dim lGetLoop As Integer
        While Not fOut
            ' It reads item by item, that's ok because most are graphic
            ' so setting has to be one by one because we have to append data per item.
            ' Avoid doing properties in examined places such as block libraries etc...
            For lGetLoop = 1 To lLimit
                lLoop = lLoop + 1
                If lLoop > lHandles Then
                    ' Shrinking lLimit also bounds the copy-back loop below, so only the filled
                    ' part of the last batch is copied.
                    lLimit = lGetLoop - 1
                    ReDim Preserve avGetHandles(lLimit)
                    ReDim Preserve iGetType(lLimit)
                    ReDim Preserve sGetProperies(lLimit)
                    ReDim Preserve vGetData(lLimit)
                    fOut = True
                    Exit For
                End If
                avGetHandles(lGetLoop) = avMyHandles(lLoop)
            Next
            If Not oModSxd(avIndex).GetSxdProperties(avGetHandles, iGetType, sGetProperies, vGetData) Then GoTo ExitNow
            For lGetLoop = 1 To lLimit
                lTotal = lTotal + 1
                ' GetSxdProperties results are copied back only where the returned handle still
                ' matches the caller's handle at the same position. On a mismatch that slot keeps
                ' its default value.
                If avMyHandles(lTotal) = avGetHandles(lGetLoop) Then
                    iType(lTotal) = iGetType(lGetLoop)
                    sProperies(lTotal) = sGetProperies(lGetLoop)
                    vData(lTotal) = vGetData(lGetLoop)
                End If
            Next
        End While
        ' Returns True only after every batch succeeds. A failing batch returns False and leaves
        ' earlier results in place.
        Return True
ExitNow:
    End Function

    Public Function SetProperties1(ByRef avMyHandles() As Integer, _
                        ByRef iType() As CyrazoItemType, _
                        ByRef sProperies() As Object, _
                        ByRef vData() As Object, _
                        ByRef fAvSelect As Boolean) As Boolean
        ' Purpose: To be used in ActiveX controls to transfer
        '          properties from Client to Cyrazo without really
        '          setting up all the properties, just those
        '          supported by Cyrazo. Affects only those items
        '          that have been changed. A new handle is
        '          assigned if property has changed thus enabling
        '          Undo/redo.
        'Parameters:
        'avMyHandles() As Integer -> Array of indexes to be
        '                    read
        'iType() As CyrazoItemType -> Array of user's prefered item
        '                           type for each avMyHandle
        'sProperies() As String -> Array of properties. This
        '                          is tokinized by GetToken
        '                          with "," being the token.
        'vData() As Object -> array of values, that combined with
        '                     sPropierties gives the main object's
        '                     properties. Its type varies.
        'return: True os successful
        On Error GoTo errXit
        Dim iUboundAV As Integer
        Dim i As Integer
        Dim avNewHandles() As Integer
        iUboundAV = UboundLngX(avMyHandles)
        ' All four arrays must share one upper bound between 1 and 500. Otherwise nothing is set
        ' and False is returned.
        If UBound(sProperies) <> iUboundAV OrElse _
           UBound(iType) <> iUboundAV OrElse _
           UBound(vData) <> iUboundAV OrElse _
           (iUboundAV <= 0 Or _
           iUboundAV > 500) Then Exit Function
        Dim ok As Boolean
        Dim GetStatus As CyrazoStatus_t
        ' With fAvSelect the current status is saved, the running command is cancelled and the
        ' items are selected by handle. The status is restored at the end of this call.
        If fAvSelect Then
            oModSxd(avIndex).GetCyrazoStatus(GetStatus)
            Command = CyrazoCommand.Cancel_c
            ok = oModSxd(avIndex).MakeHandleSelectStr(avMyHandles)
        Else
            ok = True
        End If
        Dim bHaveKeyIDs As Boolean 'keys
        Dim sKeys() As String    'keys
        If ok Then
            ' Keys are read by the old handles before SetSxdProperties runs, because changed items
            ' receive new handles. The keys are then reattached to the new handles, position by
            ' position.
            bHaveKeyIDs = oHandle(avIndex).oKeys.GetKeyArrByHandlesArr(avMyHandles, sKeys) 'keys
            SetProperties1 = oModSxd(avIndex).SetSxdProperties(avMyHandles, iType, sProperies, vData)
            If SetProperties1 Then
                SetProperties1 = oHandle(avIndex).GetNewHandles(avNewHandles)
                If SetProperties1 Then
                    iUboundAV = UboundLngX(avMyHandles)
                    ' The caller's array is overwritten in place, so on success avMyHandles holds
                    ' the new handles in the same order.
                    For i = 1 To iUboundAV
                        avMyHandles(i) = avNewHandles(i)
                    Next i
                    If bHaveKeyIDs Then 'keys
                        For i = 1 To iUboundAV   'keys
                            oHandle(avIndex).oKeys.SetHandleKey(avMyHandles(i), sKeys(i))
                        Next   'keys
                    End If '  'keys
                End If
                Erase avNewHandles
            End If
        End If
        If fAvSelect Then oModSxd(avIndex).SetCyrazoStatus(GetStatus)
        Exit Function
errXit:
        SetProperties1 = False
    End Function
    Public Function SetProperties(ByRef avMyHandles() As Integer, _
                        ByRef iType() As CyrazoItemType, _
                        ByRef sProperies() As Object, _
                        ByRef vData() As Object, _
                        ByRef fAvSelect As Boolean) As Boolean
        ' Purpose: To be used in ActiveX controls to transfer
        '          properties from Client to Cyrazo without really
        '          setting up all the properties, just those
        '          supported by Cyrazo. Affects only those items
        '          that have been changed. A new handle is
        '          assigned if property has changed thus enabling
        '          Undo/redo.
        'Parameters:
        'avMyHandles() As Integer -> Array of indexes to be
        '                    read
        'iType() As CyrazoItemType -> Array of user's prefered item
        '                           type for each avMyHandle
        'sProperies() As String -> Array of properties. This
        '                          is tokinized by GetToken
        '                          with "," being the token.
        'vData() As Object -> array of values, that combined with
        '                     sPropierties gives the main object's
        '                     properties. Its type varies.
        'return: True os successful
        On Error GoTo errXit
        Dim iUboundAV As Integer
        iUboundAV = UboundLngX(avMyHandles)
        If UBound(sProperies) <> iUboundAV OrElse _
           UBound(iType) <> iUboundAV OrElse _
           UBound(vData) <> iUboundAV OrElse _
           iUboundAV <= 0 Then Exit Function
        ' SetProperties1 refuses more than 500 items, so larger lists go through in chunks. For
        ' example, 1200 items become calls of 500, 500 and 200.
        Dim lLimit As Integer : lLimit = 500
        If iUboundAV <= lLimit Then Return SetProperties1(avMyHandles, iType, sProperies, vData, fAvSelect)

        Dim avNewHandlesArr(lLimit) As Integer
        Dim iTypeNewArr(lLimit) As CyrazoItemType
        Dim sProperiesArr(lLimit) As Object
        Dim vDataArr(lLimit) As Object
        Dim fOut As Boolean
        Dim lGetLoop As Integer
        Dim lHandlesLoop As Integer : lHandlesLoop = 0
        Dim lDone As Integer : lDone = 0
        While Not fOut
            ' It reads item by item, that's ok because most are graphic
            ' so setting has to be one by one because we have to append data per item.
            ' Avoid doing properties in examined places such as block libraries etc...
            For lGetLoop = 1 To lLimit
                lHandlesLoop = lHandlesLoop + 1
                If lHandlesLoop > iUboundAV Then
                    ' The last chunk's arrays are cut to the number of items actually copied, so
                    ' their upper bounds pass the check in SetProperties1.
                    ReDim Preserve avNewHandlesArr(lGetLoop - 1)
                    ReDim Preserve iTypeNewArr(lGetLoop - 1)
                    ReDim Preserve sProperiesArr(lGetLoop - 1)
                    ReDim Preserve vDataArr(lGetLoop - 1)
                    fOut = True
                    Exit For
                End If
                avNewHandlesArr(lGetLoop) = avMyHandles(lHandlesLoop)
                iTypeNewArr(lGetLoop) = iType(lHandlesLoop)
                sProperiesArr(lGetLoop) = sProperies(lHandlesLoop)
                vDataArr(lGetLoop) = vData(lHandlesLoop)
            Next
            ' When the count is an exact multiple of 500, the last pass copies nothing and the
            ' loop ends without another call.
            If fOut AndAlso lGetLoop = 1 Then Exit While
            ' A failing chunk stops the loop and returns False. Earlier chunks stay applied.
            If Not SetProperties1(avNewHandlesArr, iTypeNewArr, sProperiesArr, vDataArr, fAvSelect) Then GoTo errXit
            For lGetLoop = 1 To UBound(avNewHandlesArr)
                lDone = lDone + 1
                avMyHandles(lDone) = avNewHandlesArr(lGetLoop)
            Next
        End While
        Return True
errXit:
    End Function
    Public Function SnapToStepSet(ByRef stepX As Single, _
                                  ByRef stepY As Single) As Boolean
        SnapToStepSet = oModSxd(avIndex).SetSnapDxy(stepX, stepY)
    End Function
    ' Mouse Highlighting. Useful for Widgets. No need for code.
    Public Function GetHandlesUnderSelectCursor(ByRef avMyHandles() As Integer, _
                                                ByRef fzSort As Boolean) As Integer
        ' Returns -1 while an action runs, when the select cursor is hidden, or when the mouse is
        ' not over the control.
        If ActionInProgress() Or _
           Not oDim(avIndex).SelectIsVisible Or _
           Not MouseIsOver() Then Return -1
        GetHandlesUnderSelectCursor = CyrazoHandlesUnderSelect(avMyHandles, fzSort, avIndex)
    End Function
    Public Function GetHandlesUnderArea(ByRef avMyHandles() As Integer, _
                                         ByRef xMin As Single, ByRef yMin As Single, _
                                         ByRef xMax As Single, ByRef yMax As Single, _
                                         ByRef fzSort As Boolean) As Integer
        ' Here only a running action gives -1.
        If ActionInProgress() Then Return -1
        GetHandlesUnderArea = CyrazoHandlesUnderBox(avMyHandles, xMin, yMin, xMax, yMax, fzSort, avIndex)
    End Function
    Public Function RedrawItems(ByRef avMyHandles() As Integer, _
                                ByRef iClr As Short, _
                                ByRef ItemType As CyrazoItemType) As Boolean
        RedrawItems = CyrazoRedrawHandles(avMyHandles, iClr, ItemType, avIndex)
    End Function
    Public Function GetBoundsSelectBox(ByRef xMinSel As Single, _
                                       ByRef yMinSel As Single, _
                                       ByRef xMaxSel As Single, _
                                       ByRef yMaxSel As Single) As Boolean
        Return GetNowSelectBoxBounds(xMinSel, yMinSel, xMaxSel, yMaxSel, avIndex)
    End Function
    Public Sub BoundsStretch_Set(ByRef xMin As Single, _
                                 ByRef yMin As Single, _
                                 ByRef xMax As Single, _
                                 ByRef yMax As Single)
        oModSxd(avIndex).SetStretchBounds(xMin, yMin, xMax, yMax)
    End Sub
    Public Function SelectItems(ByRef avMyHandles() As Integer, _
                                ByRef myItemType As CyrazoItemType) As Boolean
        ' Purpose: Allows selecting of items based on CyrazoItemType. If myItemType is
        '          0 then selects all items of avMyHandles(). If avMyhandles is
        '          empty then all items are taken.
        '          This function needs Properties to be given to avMyHandles() thus
        '          can not be use at certain senarios.
        'Parameters:
        ' -avMyHandles() As Integer -> array of handles to be tested. If it is not
        '                          dimensioned or if it's empty all items are tested.
        ' -myItemType As CyrazoItemType -> Item type based on cyrazo.
        '                          if 0 then all types
        'retrun: True if successful
        Dim lHandles As Integer
        Dim avAction As CyrazoCommand : avAction = CyrazoCommand.None_c
        Dim avNewHandles() As Integer
        Dim ShapeFillChange As Object
        Dim bHasDataChange As Boolean
        Dim iUndoRedo As Integer
        Dim pStretchParam As Object
        Dim lCount As Integer
        Dim i As Integer
        lHandles = UboundLngX(avMyHandles)
        ' An empty list means all items are taken.
        If lHandles = 0 Then
            lHandles = oModSxd(avIndex).GetAllHandles(avMyHandles, 0, False)
        End If
        If lHandles = 0 Then GoTo errXit

        ' Select Group of Items based on type.
        If myItemType <> 0 Then
            ' Select by filter.
            Dim avTypeHandles() As Integer
            ReDim avTypeHandles(lHandles)
            Dim ItemTypes() As CyrazoItemType
            ReDim ItemTypes(lHandles)
            Dim sProperties() As Object
            ReDim sProperties(lHandles)
            Dim vData() As Object
            ReDim vData(lHandles)
            ' If reading the properties fails, the filter is skipped and every handle in the list
            ' is passed on.
            If GetProperties(avMyHandles, ItemTypes, sProperties, vData) Then
                For i = 1 To lHandles
                    If ItemTypes(i) = myItemType Then
                        lCount = lCount + 1
                        avTypeHandles(lCount) = avMyHandles(i)
                    End If
                Next i
                ReDim Preserve avTypeHandles(lCount)
                ' No matching item returns False.
                If lCount = 0 Then GoTo errXit
                SelectItems = DoCyrazoAction(avTypeHandles, _
                                        ShapeFillChange, _
                                        avAction, _
                                        bHasDataChange, _
                                        avNewHandles, _
                                        pStretchParam, _
                                        iUndoRedo)
                Erase avTypeHandles
                ' This jump skips the unfiltered call below.
                GoTo errXit
            End If
        End If
        SelectItems = DoCyrazoAction(avMyHandles, _
                                ShapeFillChange, _
                                avAction, _
                                bHasDataChange, _
                                avNewHandles, _
                                pStretchParam, _
                                iUndoRedo)
errXit:
    End Function
    'End of highlighting.
    Public Function SelectAllShapeControls() As Boolean
        With oModSxd(avIndex)
            '=========================================================
            Dim lHandles As Integer
            Dim avHandles() As Integer  '7.1.2011
            Dim avMyHandles() As Integer
            Dim ItemTypes() As CyrazoItemType    'cyrazo all types status
            Dim sProperies() As Object
            Dim vData() As Object
            Dim avAttributes() As Integer
            ' Get Only ShapeFill Types.
            lHandles = .GetAllHandles(avHandles, 0, False)
            If lHandles = 0 Then Exit Function
            ReDim avMyHandles(lHandles)
            ReDim ItemTypes(lHandles)
            ReDim sProperies(lHandles)
            ReDim vData(lHandles)
            ReDim avAttributes(lHandles)
            '=========================================================
            Dim myAttributes() As CyrazoAttributes_t
            GetAttributes(avHandles, myAttributes)
            If Not GetProperties(avHandles, ItemTypes, sProperies, vData) Then GoTo errXit
            Dim lCount As Integer
            Dim iLoop As Integer
            ' This relies on myAttributes and ItemTypes being in avHandles order.
            For iLoop = 1 To lHandles
                If ItemTypes(iLoop) = CyrazoItemType.Shape_i AndAlso _
                  myAttributes(iLoop).Fill_a.iType = 9 Then ' control dialog fill
                    lCount = lCount + 1
                    avAttributes(lCount) = avHandles(iLoop)
                End If
            Next iLoop
            If lCount <= 0 Then GoTo errXit
            ReDim Preserve avAttributes(lCount)

            '==============================================================================
            Dim ItemType As CyrazoItemType
            ItemType = CyrazoItemType.Any_i
            Return SelectItems(avAttributes, ItemType)
        End With
errXit:
    End Function
    Public Function StretchItems(ByRef avMyHandles() As Integer, _
                                 ByRef StretchParam As CyrazoStretch_t) As Boolean
        StretchItems = CyrazoStretchItems(avMyHandles, StretchParam, avIndex)
    End Function
    Public Function MoveItems(ByRef avMyHandles() As Integer, _
                            ByRef MoveParam As CyrazoMove_t) As Boolean

        ' Purpose: Just moves the items selected by avMyHandles() based on
        '          MoveParam
        Dim avAction As CyrazoCommand
        Dim avNewHandles() As Integer
        Dim ShapeFillChange As Object
        Dim bHasDataChange As Boolean
        Dim iUndoRedo As Integer
        avAction = CyrazoCommand.Move_c
        MoveItems = DoCyrazoAction(avMyHandles, MoveParam, avAction, bHasDataChange, avNewHandles, ShapeFillChange, iUndoRedo)
        ' SmallCancel runs after the move whether or not it succeeded.
        SmallCancel()
    End Function
    Public Function RotateItems(ByRef avMyHandles() As Integer, _
                         ByRef RotateParam As CyrazoRotate_t, _
                         ByRef fRotateStay As Boolean) As Boolean

        ' Purpose: Just Rotates the items selected by avMyHandles() based on
        '          RotateParam
        Dim avAction As CyrazoCommand
        Dim avNewHandles() As Integer
        Dim ShapeFillChange As Object
        Dim bHasDataChange As Boolean
        Dim iUndoRedo As Integer
        Dim RotateStay As Boolean

        avAction = CyrazoCommand.Rotate_c
        ' Added at Apr 26, 1999, to support multiples :: Cyrazo CyrazoMultiples_Prop option
        RotateStay = oProp(avIndex).RotateStay
        ' RotateStay is set for this call only and restored afterwards.
        oProp(avIndex).RotateStay = fRotateStay
        Dim iRes As Boolean
        iRes = DoCyrazoAction(avMyHandles, RotateParam, avAction, bHasDataChange, avNewHandles, ShapeFillChange, iUndoRedo)
        ' With fRotateStay, success and new handles reported, the caller's array is replaced with them.
        If fRotateStay And iRes And bHasDataChange Then avMyHandles = VB6.CopyArray(avNewHandles)
        oProp(avIndex).RotateStay = RotateStay : RotateItems = iRes
        SmallCancel()
    End Function
    Public Function MirrorItems(ByRef avMyHandles() As Integer, _
                         ByRef MirrorParam As CyrazoMirror_t, _
                         ByRef fMirrorStay As Boolean) As Boolean

        ' Purpose: Just Mirrors the items selected by avMyHandles() based on
        '          MirrorParam
        Dim avAction As CyrazoCommand
        Dim avNewHandles() As Integer
        Dim ShapeFillChange As Object
        Dim bHasDataChange As Boolean
        Dim iUndoRedo As Integer
        Dim MirrorStay As Boolean

        avAction = CyrazoCommand.Mirror_c
        ' Added at Apr 26, 1999, to support multiples :: Cyrazo CyrazoMultiples_Prop option
        MirrorStay = oProp(avIndex).MirrorStay
        ' MirrorStay is set for this call only and restored afterwards.
        oProp(avIndex).MirrorStay = fMirrorStay
        Dim iRes As Boolean
        iRes = DoCyrazoAction(avMyHandles, MirrorParam, avAction, bHasDataChange, avNewHandles, ShapeFillChange, iUndoRedo)
        ' With fMirrorStay, success and new handles reported, the caller's array is replaced with them.
        If fMirrorStay And iRes And bHasDataChange Then avMyHandles = VB6.CopyArray(avNewHandles)
        oProp(avIndex).MirrorStay = MirrorStay : MirrorItems = iRes
        SmallCancel()
    End Function
    Public Function TransformItems(ByRef avMyHandles() As Integer, _
                            ByRef TransArr33(,) As Single, _
                            ByRef fTransformStay As Boolean) As Boolean

        Dim avAction As mCyrazo
        Dim avNewHandles() As Integer
        Dim ShapeFillChange As Object
        Dim bHasDataChange As Boolean
        Dim iUndoRedo As Integer
        Dim TransformStay As Boolean

        avAction = mCyrazo.Transform_m
        ' TransformStay is kept on oDim, not on oProp as for rotate and mirror, and it is restored
        ' after the call.
        TransformStay = oDim(avIndex).TransformStay
        oDim(avIndex).TransformStay = fTransformStay
        Dim iRes As Boolean
        iRes = DoCyrazoAction(avMyHandles, TransArr33, avAction, bHasDataChange, avNewHandles, ShapeFillChange, iUndoRedo)
        ' With fTransformStay, success and new handles reported, the caller's array is replaced with them.
        If fTransformStay And iRes And bHasDataChange Then avMyHandles = VB6.CopyArray(avNewHandles)
        oDim(avIndex).TransformStay = TransformStay : TransformItems = iRes
        SmallCancel()
    End Function
End Class

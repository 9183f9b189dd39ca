' Adds drawing items, builds blocks and reads or writes bounds for the drawing at slot avIndex.
' Each call forwards to the per-slot objects held in prgGlobals arrays such as oModSxd, oHandle,
' oDim, oMemWMF and oMemBMP. Most Add_ functions first call SmallCancel, which sets Command and
' runs EraseArrays when something is selected, so pending selection state is cleared before the
' item is made. Some geometry is normalised before the hand-off: arcs get a computed midpoint,
' circles become equal-radius ellipses, and text gets a trailing carriage return. Fill patterns
' are loaded into in-memory byte stores keyed by file id. Curves, culbes and inserted blocks
' detect success by comparing the handle counter before and after the call.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.math
Imports Cyrazo.Main
Imports Cyrazo.mPublic
Imports Cyrazo.LibGen
Imports Cyrazo.LibFileIO
Imports Cyrazo.LibMath
Imports Cyrazo.LibMemory
Imports Cyrazo.LibString
Imports Cyrazo.PrgSxd3

Imports Cyrazo.PrgRest
Partial Friend Class cCyrazoNav

    ''' <summary>
    ''' Returns False and leaves the ByRef extents exactly as passed when isSelected is False;
    ''' otherwise both the result and the six extents come from GetSelectBounds on this slot's
    ''' oModSxd.
    ''' </summary>
    Function BoundsSelectedItems_Get(Optional ByRef xMin As Single = 0, Optional ByRef yMin As Single = 0, Optional ByRef zMin As Single = 0, Optional ByRef xMax As Single = 0, Optional ByRef yMax As Single = 0, Optional ByRef zMax As Single = 0) As Boolean

        If Me.isSelected Then BoundsSelectedItems_Get = prgGlobals.oModSxd(avIndex).GetSelectBounds(xMin, yMin, zMin, xMax, yMax, zMax)

    End Function
    ''' <summary>
    ''' The Get/Set pairs below share the m_ fields: a Get fills them from oModSxd, and a Set writes
    ''' back whatever they hold at that moment, so adjust the fields between the two calls.
    ''' </summary>
    Sub GetDrawingZoomBounds()

        prgGlobals.oModSxd(avIndex).GetZoomBounds(m_xMinZoom, m_xMaxZoom, m_yMinZoom, m_yMaxZoom)

    End Sub
    Sub SetDrawingZoomBounds()

        prgGlobals.oModSxd(avIndex).SetZoomBounds(m_xMinZoom, m_xMaxZoom, m_yMinZoom, m_yMaxZoom, False)

    End Sub
    ''' <summary>
    ''' Same read/write pairing for the m_*Avx fields, which carry z extents as well as x and y.
    ''' </summary>
    Sub GetDrawingCyrazoBounds()

        prgGlobals.oModSxd(avIndex).GetCyrazoBounds(m_xMinAvx, m_xMaxAvx, m_yMinAvx, m_yMaxAvx, m_zMinAvx, m_zMaxAvx)

    End Sub
    Sub SetDrawingCyrazoBounds()

        prgGlobals.oModSxd(avIndex).SetCyrazoBounds(m_xMinAvx, m_xMaxAvx, m_yMinAvx, m_yMaxAvx, m_zMinAvx, m_zMaxAvx)

    End Sub
    ''' <summary>
    ''' Private, so only code of this class can use this round trip through the plain m_x, m_y and
    ''' m_z Min/Max fields.
    ''' </summary>
    Private Sub GetDrawingBounds()

        prgGlobals.oModSxd(avIndex).GetBounds(m_xMin, m_xMax, m_yMin, m_yMax, m_zMin, m_zMax)

    End Sub
    Private Sub SetDrawingBounds()

        prgGlobals.oModSxd(avIndex).SetBounds(m_xMin, m_xMax, m_yMin, m_yMax, m_zMin, m_zMax)

    End Sub
    Function ActionInProgress() As Boolean

        ActionInProgress = prgGlobals.oModSxd(avIndex).fActionInProgress

    End Function
    ''' <summary>
    ''' Selection is judged only by HasSelectStr on the slot's oModSxd; IsSelectedItem,
    ''' BoundsSelectedItems_Get and SmallCancel all depend on this one flag.
    ''' </summary>
    Function isSelected() As Boolean

        isSelected = prgGlobals.oModSxd(avIndex).HasSelectStr

    End Function
    ''' <summary>
    ''' Returns False without a lookup when nothing is selected or the handle is zero or negative,
    ''' so only positive handles reach CyrazoIsSelectedItem.
    ''' </summary>
    Function IsSelectedItem(ByRef Handle As Integer) As Boolean

        If isSelected() = False Or Handle <= 0 Then Exit Function
        IsSelectedItem = prgSxd4.CyrazoIsSelectedItem(Handle, avIndex)

    End Function
    ''' <summary>
    ''' Unlike SmallCancel, this sets Command to Cancel_c and erases the arrays whatever the
    ''' selection state is; Add_CyrazoBlock ends with this stronger form.
    ''' </summary>
    Sub Cancel()

        Command = CyrazoCommand.Cancel_c
        prgGlobals.oModSxd(avIndex).EraseArrays()

    End Sub
    ''' <summary>
    ''' Does nothing when HasSelectStr is False. With a selection, a running action is cancelled
    ''' with Cancel_c, and otherwise the selection is dropped with Unselect_c; both branches then
    ''' call EraseArrays.
    ''' </summary>
    Sub SmallCancel()

        If prgGlobals.oModSxd(avIndex).HasSelectStr And Me.ActionInProgress Then
            Command = CyrazoCommand.Cancel_c
            prgGlobals.oModSxd(avIndex).EraseArrays()
        ElseIf prgGlobals.oModSxd(avIndex).HasSelectStr And Not Me.ActionInProgress Then
            Command = CyrazoCommand.Unselect_c
            prgGlobals.oModSxd(avIndex).EraseArrays()
        End If

    End Sub
    ''' <summary>
    ''' Builds a block named sBlockName from the items in lHandles, inserted at xIns,yIns. It
    ''' returns the handle counter if the block file exists afterwards, else 0. Names that are empty
    ''' or longer than 8 characters are rejected at once, and an upper bound of 0 for lHandles does
    ''' nothing.
    ''' </summary>
    Function CreateBlock(ByRef lHandles() As Integer, ByRef sBlockName As String, ByRef xIns As Single, ByRef yIns As Single) As Integer

        Dim mData, mKey As Object
        Dim sDirOpt, sDataDir, sLibDir, sComDir, sBlkFile, sId As String
        Dim RetHandles(), i, lBound, lBound1, lBound2 As Integer
        Dim mSxdKey() As String
        Dim mProp(1) As String
        Dim iFlag As Boolean
        Dim mType() As CyrazoItemType
        Dim mPropArr() As Object
        Dim mPropArrV() As Object
        If VB.Len(sBlockName) = 0 Then Exit Function
        If VB.Len(sBlockName) > 8 Then Exit Function
        '--------------
        lBound = UboundLngX(lHandles)
        If lBound <> 0 Then
            ' mSxdKey is filled position by position for the handles, and the loop only asks
            ' whether at least one of those keys is non-empty.
            prgGlobals.oHandle(avIndex).oKeys.GetKeyArrByHandlesArr(lHandles, mSxdKey)
            For lBound1 = 1 To lBound
                If mSxdKey(lBound1) <> Nothing Then
                    iFlag = True
                    Exit For
                End If
            Next
            If iFlag Then
                ' When any key exists, each item's property list gets one extra last entry,
                ' "@SVGKEY=" plus its key, including items whose key is empty. For example, a list
                ' of two properties grows to three. All lists are written back together through
                ' SetProperties.
                prgGlobals.oCyrazo(avIndex).GetProperties(lHandles, mType, mPropArr, mPropArrV)
                For lBound2 = 1 To lBound
                    mProp = mPropArr(lBound2)
                    ReDim Preserve mProp(UboundStrX(mProp) + 1)
                    mProp(UboundStrX(mProp)) = "@SVGKEY=" & mSxdKey(lBound2)
                    mPropArr(lBound2) = mProp
                Next
                prgGlobals.oCyrazo(avIndex).SetProperties(lHandles, mType, mPropArr, mPropArrV, True)
            End If
            'Export
            sDirOpt = prgGlobals.oDim(avIndex).sDirOpt
            sDataDir = prgGlobals.oDim(avIndex).sDataDir
            sLibDir = prgGlobals.oDim(avIndex).sLibDir
            sComDir = prgGlobals.oDim(avIndex).sComDir
            ' The path is sLibDir plus the upper-cased name plus .BLK, so "door" and "DOOR" name
            ' the same block file.
            sBlkFile = sLibDir & UCase(sBlockName) & ".BLK"
            ' An existing file's cached copy in oMemBLK, keyed by sBlockId of the path, is
            ' removed. The file is then deleted so that the existence test after DoCyrazoAction
            ' can only see a file written by this export.
            If IsFile(sBlkFile) Then
                sId = prgSxd4.sBlockId(sLibDir & UCase(sBlockName) & ".BLK")
                If prgGlobals.oMemBLK(avIndex).ExistData(sId, i) Then prgGlobals.oMemBLK(avIndex).DeleteData(sId)
            End If
            sBlkFile = sLibDir & UCase(sBlockName) & ".BLK"
            DeleteFile(sBlkFile)
            ' The action data has four elements: an empty first slot, the name as given (not
            ' upper-cased), and the insertion point converted by Str, which puts a leading space
            ' before non-negative numbers.
            mData = VB6.CopyArray(New String() {Nothing, sBlockName, Str(xIns), Str(yIns)})
            DoCyrazoAction(lHandles, mData, CyrazoCommand.Block_c, False, RetHandles, mKey, 0)
            ' SmallCancel runs after the Block_c action, so the slot's arrays are erased before
            ' the result is checked.
            Call SmallCancel()
            ' Success is judged only by the .BLK file existing afterwards; otherwise 0 is
            ' returned.
            sBlkFile = sLibDir & UCase(sBlockName) & ".BLK"
            ' The value returned is the handle counter at this moment, not an entry from
            ' RetHandles.
            If IsFile(sBlkFile) Then CreateBlock = prgGlobals.oHandle(avIndex).Handle
        End If

    End Function
    ''' <summary>
    ''' Like the other thin Add_ wrappers that follow, this clears selection state through
    ''' SmallCancel and returns whatever handle the matching Direct_Sxd call gives, with the
    ''' arguments passed through in order.
    ''' </summary>
    Function Add_Point(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iPointStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Call SmallCancel()
        Add_Point = prgGlobals.oModSxd(avIndex).Direct_SxdPoint(x1, y1, z1, iClr, iWidth, iPointStyle, iLayer, sProperties)

    End Function
    Function Add_ExternalLines(ByRef sKey As String, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Call SmallCancel()
        Add_ExternalLines = prgGlobals.oModSxd(avIndex).Direct_SxdExternalItem(sKey, iClr, iWidth, iStyle, iLayer, sProperties)

    End Function
    Function Add_Line(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Call SmallCancel()
        ' The trailing False is passed to Direct_SxdLine unchanged; Add_Lines passes the same
        ' flag.
        Add_Line = prgGlobals.oModSxd(avIndex).Direct_SxdLine(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, sProperties, False)

    End Function
    ''' <summary>
    ''' Each style setting here is an array parallel to the coordinates, unlike Add_BlockLines,
    ''' where one colour, width, style and layer cover all segments. The result is the handle array
    ''' from Direct_SxdLines.
    ''' </summary>
    Function Add_Lines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef iClr() As Short, ByRef iWidth() As Short, ByRef iStyle() As Short, ByRef iLayer() As Short, ByRef vItemProperties() As Object) As Integer()

        Call SmallCancel()
        Add_Lines = prgGlobals.oModSxd(avIndex).Direct_SxdLines(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, vItemProperties, False)

    End Function
    Function Add_Data(ByRef sProperties() As String) As Integer

        Call SmallCancel()
        Add_Data = prgGlobals.oModSxd(avIndex).Direct_SxdData(sProperties)

    End Function
    ''' <summary>
    ''' Returns Boolean success, with the created handles in RetHandles. The colour, width, style
    ''' and layer come last in this signature but are passed to Direct_SxdDim before sProperties.
    ''' </summary>
    Function Add_Dim(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef OffsetD As Single, ByRef xDir As Single, ByRef yDir As Single, ByRef sProperties() As String, ByRef RetHandles() As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Boolean

        Call SmallCancel()
        Add_Dim = prgGlobals.oModSxd(avIndex).Direct_SxdDim(x1, y1, x2, y2, OffsetD, xDir, yDir, iClr, iWidth, iStyle, iLayer, sProperties, RetHandles)

    End Function
    ''' <summary>
    ''' Same argument reordering as Add_Dim; the two lines a and b and the position xDim,yDim go
    ''' straight through.
    ''' </summary>
    Function Add_AngularDim(ByRef ax1 As Single, ByRef ay1 As Single, ByRef ax2 As Single, ByRef ay2 As Single, ByRef bx1 As Single, ByRef by1 As Single, ByRef bx2 As Single, ByRef by2 As Single, ByRef xDim As Single, ByRef yDim As Single, ByRef sProperties() As String, ByRef RetHandles() As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Boolean

        Call SmallCancel()
        Add_AngularDim = prgGlobals.oModSxd(avIndex).Direct_SxdAngularDim(ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, xDim, yDim, iClr, iWidth, iStyle, iLayer, sProperties, RetHandles)

    End Function
    Function Add_BlockLines(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Call SmallCancel()
        Add_BlockLines = prgGlobals.oModSxd(avIndex).Direct_SxdBlockLines(x1, y1, z1, x2, y2, z2, iClr, iWidth, iStyle, iLayer, sProperties)

    End Function
    ''' <summary>
    ''' Exits only when the file is missing and the block name is also empty; either one alone lets
    ''' the insert go ahead.
    ''' </summary>
    Function Add_CyrazoBlock(ByRef sAvxFile As String, ByRef sBlockName As String, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef sProperties() As String, ByRef sScale As Single, ByRef sAngle As Single) As Integer

        Dim iHndl, iPos As Integer
        If IsFile(sAvxFile) = False And Len(sBlockName) = 0 Then Exit Function
        ' AutoAction and the staged Set_AvxInData are both in place when Command becomes
        ' Insert_Avx_c, and both are reset right after it. Keep this order when changing the
        ' sequence.
        prgGlobals.oDim(avIndex).AutoAction = True
        prgGlobals.oDirect(avIndex).Set_AvxInData(sAvxFile, sBlockName, x1, y1, z1, sScale, sAngle, sProperties)
        iHndl = prgGlobals.oHandle(avIndex).Handle
        Command = CyrazoCommand.Insert_Avx_c
        ' A new item is recognised only by the handle counter changing across the command; if it
        ' is unchanged, 0 is returned.
        If iHndl <> prgGlobals.oHandle(avIndex).Handle Then iPos = prgGlobals.oHandle(avIndex).Handle
        prgGlobals.oDirect(avIndex).Erase_AvxInData()
        prgGlobals.oDim(avIndex).AutoAction = False
        ' Cancel rather than SmallCancel, so Command is set to Cancel_c unconditionally after the
        ' insert.
        Call Cancel()
        Add_CyrazoBlock = iPos

    End Function
    ''' <summary>
    ''' Shapes other than Point_s need an upper bound above 1 in xV, and any shape with an upper
    ''' bound over 3850 is refused. Both cases return 0 before any state changes.
    ''' </summary>
    Function Add_Shape(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef mShape As CyrazoFill_t, ByRef sProperties() As String, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef ShapeType As CyrazoShapeType) As Integer
        Dim iPos As Integer
        If ShapeType <> CyrazoShapeType.Point_s Then
            If UboundSngX(xV) <= 1 Then Exit Function
        End If
        If UboundSngX(xV) > 3850 Then Exit Function
        ' Any runtime error from here jumps to ErrFailed at the end, so the function returns 0
        ' instead of raising.
        On Error GoTo ErrFailed
        Call SmallCancel()
        ' Pattern types 255 and 5 resolve their pattern through oMemWMF keyed by sWMFId. Types 254
        ' and 4 mirror this with oMemBMP and sBMPId. Every other type reaches Direct_SxdShape with
        ' sPattern untouched.
        If mShape.iType = 255 Or mShape.iType = 5 Then
            Dim idMem As String
            Dim iCount As Integer
            Dim sFile As String
            Dim lpData() As Byte
            Dim xFormInfo As Win.XFORM
            ' For 255, GetShapePatternData splits sPattern into a file name and an XFORM. When it
            ' fails, the raw pattern is taken as the file name, and an empty one ends the function
            ' with 0.
            If mShape.iType = 255 Then
                If prgSxd4.GetShapePatternData(mShape.sPattern, sFile, xFormInfo) = False Then
                    sFile = mShape.sPattern
                    If sFile = Nothing Then Exit Function
                End If
            Else
                sFile = mShape.sPattern
            End If
            ' When the file is on disk, its bytes are read and pushed into the store only if that
            ' id is not already there. sPattern is then rewritten to the trimmed file name,
            ' combined again with the XFORM for type 255. mShape is ByRef, so the caller sees the
            ' rewritten pattern.
            If IsFile(sFile) = True Then
                idMem = prgSxd4.sWMFId(sFile)
                If InputAllFileBytes(sFile, lpData) = False Then Exit Function
                If prgGlobals.oMemWMF(avIndex).ExistData(idMem, iCount) = False Then
                    If prgGlobals.oMemWMF(avIndex).PushData(idMem, lpData) = False Then Exit Function
                End If
                If mShape.iType = 255 Then
                    mShape.sPattern = prgSxd4.SetShapePatternData(sTrimFileName(sFile), xFormInfo)
                Else
                    mShape.sPattern = sTrimFileName(sFile)
                End If
            Else
                ' When the file is not on disk, the store must already hold data under the id of
                ' sFile or, failing that, of the current sPattern; otherwise 0 is returned.
                ' sPattern is then set to whichever name was found.
                idMem = prgSxd4.sWMFId(sFile)
                If prgGlobals.oMemWMF(avIndex).ExistData(idMem, iCount) = False Then
                    idMem = prgSxd4.sWMFId(mShape.sPattern)
                    If prgGlobals.oMemWMF(avIndex).ExistData(idMem, iCount) = False Then Exit Function
                    sFile = mShape.sPattern
                End If
                mShape.sPattern = sFile
            End If
        ElseIf mShape.iType = 254 Or mShape.iType = 4 Then
            Dim idMem As String
            Dim iCount As Integer
            Dim sFile As String
            Dim lpData() As Byte
            Dim xFormInfo As Win.XFORM
            ' Same steps as the 255/5 branch, using sBMPId and oMemBMP.
            If mShape.iType = 254 Then
                If prgSxd4.GetShapePatternData(mShape.sPattern, sFile, xFormInfo) = False Then
                    sFile = mShape.sPattern
                    If sFile = Nothing Then Exit Function
                End If
            Else
                sFile = mShape.sPattern
            End If
            If IsFile(sFile) = True Then
                idMem = prgSxd4.sBMPId(sFile)
                If InputAllFileBytes(sFile, lpData) = False Then Exit Function
                If prgGlobals.oMemBMP(avIndex).ExistData(idMem, iCount) = False Then
                    If prgGlobals.oMemBMP(avIndex).PushData(idMem, lpData) = False Then Exit Function
                End If
                If mShape.iType = 254 Then
                    mShape.sPattern = prgSxd4.SetShapePatternData(sTrimFileName(sFile), xFormInfo)
                Else
                    mShape.sPattern = sTrimFileName(sFile)
                End If
            Else
                idMem = prgSxd4.sBMPId(sFile)
                If prgGlobals.oMemBMP(avIndex).ExistData(idMem, iCount) = False Then
                    idMem = prgSxd4.sBMPId(mShape.sPattern)
                    If prgGlobals.oMemBMP(avIndex).ExistData(idMem, iCount) = False Then Exit Function
                    sFile = mShape.sPattern
                End If
                mShape.sPattern = sFile
            End If
        End If
        ' mShape, possibly with a rewritten sPattern, goes to Direct_SxdShape together with
        ' ShapeType and a final True flag.
        Add_Shape = prgGlobals.oModSxd(avIndex).Direct_SxdShape(xV, yV, zV, iClr, iWidth, iStyle, iLayer, sProperties, mShape, ShapeType, True)
        Exit Function
ErrFailed:
    End Function
    Function Add_PolyLine(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Call SmallCancel()
        Add_PolyLine = prgGlobals.oModSxd(avIndex).Direct_SxdPolyLine(x1, y1, z1, iClr, iWidth, iStyle, iLayer, sProperties)

    End Function
    ''' <summary>
    ''' The handle counter is recorded before SmallCancel and the build, so a later increase
    ''' identifies the new item. Only x1 and y1 feed the vertex string, and CulbeType is passed as
    ''' VertexEnergeia's first argument.
    ''' </summary>
    Function Add_Culbe(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, ByVal CulbeType As Short) As Integer

        Dim sBlk, sVertexString As String
        Dim lHandl As Integer
        Dim RetHandles(1) As Integer
        Dim CdElemSz As Short
        Dim Hndl As Integer
        CdElemSz = 8
        Hndl = prgGlobals.oHandle(avIndex).Handle
        Call SmallCancel()
        sVertexString = prgSxd4.VertexString(x1, y1)
        ' sMySets holds layer, colour, width and style as four LibMath.Chr characters only for the
        ' duration of VertexEnergeia, and it is cleared right after; keep the set and clear around
        ' that call.
        prgGlobals.oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)
        prgGlobals.oModCyrazo(avIndex).VertexEnergeia(CulbeType, sBlk, sVertexString, CdElemSz, iClr, sProperties)
        prgGlobals.oDim(avIndex).sMySets = Nothing
        lHandl = prgGlobals.oHandle(avIndex).Handle
        ' Success is recognised only when the counter grew. The new handle is then returned and
        ' redrawn through RetHandles(1) with iClr; otherwise 0 is returned.
        If Hndl < lHandl Then
            Add_Culbe = lHandl
            RetHandles(1) = lHandl
            RedrawItems(RetHandles, iClr, CyrazoItemType.Any_i)
        End If

    End Function
    ''' <summary>
    ''' The radius is the distance from the start point to the centre, and a zero radius returns 0.
    ''' </summary>
    Function Add_Arc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, ByVal CurveType As Integer, ByVal iTrns As Short, ByVal mat3x3(,) As Single) As Integer

        Dim xx, yy, zz, R As Single
        Dim Angle1, Angle2 As Single
        Dim ArcAngle As Single
        prgGlobals.oMath(avIndex).Distance(x1, y1, xc1, yc1, R)
        If R = 0 Then Exit Function
        prgGlobals.oModSxd1(avIndex).FindRealAngle(x1, y1, xc1, yc1, Angle1)
        prgGlobals.oModSxd1(avIndex).FindRealAngle(x2, y2, xc1, yc1, Angle2)
        ' Equal start and end angles make a full circle. The centre is transformed by mat3x3 and
        ' Add_Circle draws it instead; because xc1 and yc1 are ByRef, the caller's centre changes
        ' too.
        If Angle1 = Angle2 Then
            Call LibMath.Transform2xy(xc1, yc1, mat3x3)
            Add_Arc = Add_Circle(xc1, yc1, zc1, R, iClr, iWidth, iStyle, iLayer, sProperties)
            Exit Function
        End If
        ' A third point on the arc is placed halfway between the end angles. Angles 30 and 90 give
        ' 60. Angles 300 and 60 take the other branch: 60 + 120 + 180 = 360, the middle of the
        ' span that wraps past zero.
        If Angle1 < Angle2 Then
            ArcAngle = Angle1 + (Angle2 - Angle1) / 2
        Else
            ArcAngle = Angle2 + (Angle1 - Angle2) / 2 + 180
        End If
        xx = xc1 + FnCos(ArcAngle) * R
        yy = yc1 + FnSin(ArcAngle) * R
        ' The midpoint's z is fixed at 0 rather than taken from z1, z2 or zc1.
        zz = 0
        Call SmallCancel()
        Add_Arc = prgGlobals.oModSxd(avIndex).Direct_SxdArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xx, yy, zz, iClr, iWidth, iStyle, iLayer, sProperties, CurveType, iTrns, mat3x3)

    End Function
    ''' <summary>
    ''' aR and bR are added to the centre to form the offset point X1,Y1 for MakeEllipse, and icode
    ''' is 1 only when the two radii are equal.
    ''' </summary>
    Function Add_Ellipse(ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef aR As Single, ByRef bR As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Dim xMin As Single
        Dim yMin As Single
        Dim Xc As Single
        Dim Yc As Single
        Dim xMaj As Single
        Dim yMaj As Single
        Dim ux As Single
        Dim uy As Single
        Dim xcbb As Single
        Dim ycbb As Single
        Dim icode As Short
        Dim X1 As Single
        Dim Y1 As Single
        Dim Z1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim z2 As Single
        Dim z3 As Single
        Dim z4 As Single
        ' All four z values passed to Direct_SxdEllipse are the centre's z.
        z1 = zc1
        z2 = zc1
        z3 = zc1
        z4 = zc1
        icode = 0
        If aR = bR Then icode = 1
        Xc = xc1
        X1 = Xc + (aR)
        Yc = yc1
        Y1 = Yc + (bR)
        Call prgGlobals.oModSxd1(avIndex).MakeEllipse(icode, Xc, Yc, X1, Y1, xMin, yMin, xcbb, ycbb, xMaj, yMaj, ux, uy)
        ' Nothing is created, and 0 is returned, when MakeEllipse gives zero for either xcbb or
        ' ycbb; SmallCancel runs only on the path that creates the item.
        If xcbb <> 0 And ycbb <> 0 Then
            Call SmallCancel()
            Add_Ellipse = prgGlobals.oModSxd(avIndex).Direct_SxdEllipse(xMaj, yMaj, z1, ux, uy, z2, xMin, yMin, z3, xcbb, ycbb, z4, iClr, iWidth, iStyle, iLayer, sProperties)
        End If

    End Function
    ''' <summary>
    ''' Follows the same pattern as Add_Culbe: handle counter before and after, sMySets set around
    ''' VertexEnergeia, and CurveType passed as its first argument.
    ''' </summary>
    Function Add_Curve(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String, ByVal CurveType As Short) As Integer

        Dim sBlk, sVertexString As String
        Dim lHandl As Integer
        Dim RetHandles(1) As Integer
        Dim CdElemSz As Short
        Dim Hndl As Integer
        CdElemSz = 8
        Hndl = prgGlobals.oHandle(avIndex).Handle
        Call SmallCancel()
        sVertexString = prgSxd4.VertexString(x1, y1)
        prgGlobals.oDim(avIndex).sMySets = LibMath.Chr(iLayer) & LibMath.Chr(iClr) & LibMath.Chr(iWidth) & LibMath.Chr(iStyle)
        prgGlobals.oModCyrazo(avIndex).VertexEnergeia(CurveType, sBlk, sVertexString, CdElemSz, iClr, sProperties)
        prgGlobals.oDim(avIndex).sMySets = Nothing
        lHandl = prgGlobals.oHandle(avIndex).Handle
        If Hndl < lHandl Then
            Add_Curve = lHandl
            RetHandles(1) = lHandl
            RedrawItems(RetHandles, iClr, CyrazoItemType.Any_i)
        End If

    End Function
    Function Add_Circle(ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, ByRef aR As Single, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Dim Rad As Single
        Dim bRad As Single
        ' Both ellipse radii are set to aR divided by the square root of 2. A radius of 10 becomes
        ' about 7.07, and Add_Ellipse adds that on each axis, so the offset point lies 10 from the
        ' centre along the diagonal.
        Rad = aR / System.Math.Sqrt(2)
        bRad = Rad
        ' SmallCancel runs here and again inside Add_Ellipse when the ellipse is valid.
        Call SmallCancel()
        Add_Circle = Add_Ellipse(xc1, yc1, zc1, Rad, bRad, iClr, iWidth, iStyle, iLayer, sProperties)

    End Function
    Function Add_Text(ByRef sText As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef iTrns As Short, ByRef trns33(,) As Single, ByRef TStyle As Short, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef sProperties() As String) As Integer

        Dim sTxt As String
        ' Trailing spaces are trimmed, and text that is then empty or only a carriage return
        ' returns 0.
        sTxt = VB.RTrim(sText)
        If VB.Len(sTxt) = 0 Or sTxt = LibMath.Chr(13) Then Exit Function
        ' Dosgreek is applied only when WinFontsEnabled is False and Language equals 30.
        If prgGlobals.oProp(avIndex).WinFontsEnabled = False And prgGlobals.oProp(avIndex).Language = 30 Then Call LibGen.Dosgreek(sTxt)
        ' A carriage return is appended when the text lacks one at the end, so Direct_SxdText
        ' always gets a CR-terminated string; "AB" becomes "AB" plus Chr(13).
        If VB.Right(sTxt, 1) <> LibMath.Chr(13) Then sTxt = sTxt & LibMath.Chr(13)
        Call SmallCancel()
        Add_Text = prgGlobals.oModSxd(avIndex).Direct_SxdText(sTxt, X, Y, z, scalX, scalY, iTrns, trns33, TStyle, iClr, iWidth, iStyle, iLayer, sProperties)

    End Function
    ''' <summary>
    ''' Cuts the long pattern at the first VIEWPORT#/ or, failing that, at whichever of CULBE# and
    ''' ARC# comes first, keeping the marker and everything after it. With none of them, the result
    ''' is empty. For example, "xxARC#a|b" becomes "ARC#a|b".
    ''' </summary>
    Private Sub ConvertPatternToShortString(ByVal sBlockLongPattern As String, ByRef sBlockSmallPattern As String)

        Dim sPtrn, sString As String
        Dim sLines As String
        Dim j As Integer
        Dim i As Integer
        ' small string
        sPtrn = sBlockLongPattern
        sString = "VIEWPORT#/"
        j = InStr(sPtrn, sString)
        If j <> 0 Then
            sBlockSmallPattern = Right$(sPtrn, Len(sPtrn) - j + 1)
        Else
            i = InStr(sPtrn, "CULBE#")
            j = InStr(sPtrn, "ARC#")
            If i <> 0 And j <> 0 Then
                If i < j Then
                    sBlockSmallPattern = Right$(sPtrn, Len(sPtrn) - i + 1)
                Else
                    sBlockSmallPattern = Right$(sPtrn, Len(sPtrn) - j + 1)
                End If
            Else
                If i <> 0 Then
                    sBlockSmallPattern = Right$(sPtrn, Len(sPtrn) - i + 1)
                ElseIf j <> 0 Then
                    sBlockSmallPattern = Right$(sPtrn, Len(sPtrn) - j + 1)
                Else
                    sBlockSmallPattern = vbNullString
                End If
            End If
        End If
        ' string with pipes "|"
        sString = "|"
        sLines = sBlockSmallPattern
        Do While True
            i = InStr(sLines, sString)
            If i <> 0 Then
                sLines = Mid$(sLines, i + 1)
            Else
                ' The joining loop below depends on sLines being reset here to the full short
                ' pattern.
                sLines = sBlockSmallPattern
                Exit Do
            End If
        Loop
        ' final string with Chr(10) instead pipes "|"
        sBlockSmallPattern = vbNullString
        ' Splits at each pipe and joins the pieces with Chr(10), so "ARC#a|b" becomes "ARC#a", a
        ' line feed, and then "b"; an empty pattern stays empty.
        Do While True
            i = InStr(sLines, sString)
            If i <> 0 Then
                If Len(sBlockSmallPattern) > 0 Then sBlockSmallPattern = sBlockSmallPattern & Chr(10)
                sBlockSmallPattern = sBlockSmallPattern & VB.Left(sLines, i - 1)
                sLines = Mid$(sLines, i + 1)
            Else
                If Len(sBlockSmallPattern) > 0 Then sBlockSmallPattern = sBlockSmallPattern & Chr(10)
                sBlockSmallPattern = sBlockSmallPattern & sLines
                Exit Do
            End If
        Loop

    End Sub
    ''' <summary>
    ''' Fills in defaults and calls the full overload. The defaults are font 1, angle 0, -1 for
    ''' colour, width, style, layer and charset, no bold, italic, underline or strike-out, z-order
    ''' 0, and no border. A charset still at -1 after GetFontName becomes the slot's FontCharset.
    ''' </summary>
    Function Add_ShapeText(ByRef sText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef Height As Single) As Integer

        Dim vItemProperties As Object = Nothing
        Dim sAngle As Single = 0
        Dim iFontNumber As Short = 1
        Dim iClr As Short = -1
        Dim iWidth As Short = -1
        Dim iStyle As Short = -1
        Dim iLayer As Short = -1
        Dim fBold As Boolean = False
        Dim fItalic As Boolean = False
        Dim fUnderline As Boolean = False
        Dim fStrikeOut As Boolean = False
        Dim lCharSet As Integer = -1
        Dim zOrder As Integer = 0
        Dim fBorder As Boolean = False
        Return Add_ShapeText(sText, x, y, z, Height, vItemProperties, sAngle, iFontNumber, iClr, iWidth, iStyle, iLayer, fBold, fItalic, fUnderline, fStrikeOut, lCharSet, zOrder, fBorder)
    End Function
    ''' <summary>
    ''' Draws text as a shape of pattern type 8. It measures the text, builds a pattern string,
    ''' computes a four-corner box around it, rotates the box about the insertion point for a
    ''' non-zero angle, and adds the shape through AddThisShape.
    ''' </summary>
    Function Add_ShapeText(ByRef sText As String, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef Height As Single, ByRef vItemProperties As Object, ByRef sAngle As Single, ByRef iFontNumber As Short, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef zOrder As Integer, ByRef fBorder As Boolean) As Integer
        Dim sTxt, sChr As String
        Dim iMyClr As Integer
        Dim sFontName As String
        Dim iAng As Single
        Dim iWeight As Integer
        Dim yAdv As Single
        Dim xAdv As Single
        Dim Rt As Integer
        Dim sPt As CyrazoFill_t
        Dim sPtrn As String
        Dim iShpType As CyrazoShapeType
        Dim sProperties() As String
        Dim ar1(3, 3) As Single
        Dim hx As Single
        Dim wx As Single
        Dim H1 As Single
        Dim w As Single
        Dim xV() As Single
        Dim yV() As Single
        Dim zV() As Single
        Dim WxSpc As Single
        Dim HxSpc As Single
        Dim hxSpcShp As Single
        Dim wxSpcShp As Single
        ' Returns 0 before any work when Enabled is False or avIndex is 0.
        If Not Enabled OrElse avIndex = 0 Then Exit Function
        sTxt = VB.RTrim(sText)
        If VB.Len(sTxt) = 0 Then Exit Function
        sChr = LibMath.Chr(13)
        ' CR LF pairs become a single Chr(13), so each line break in the text is one character.
        LibGen.Replacement(sTxt, vbCrLf, sChr)
        ' Properties are used only when vItemProperties holds a string array; anything else leaves
        ' sProperties unset.
        If IsNothing(vItemProperties) = False Then
            If VarType(vItemProperties) = vbArray + vbString Then sProperties = vItemProperties
        End If
        Call prgSxd4.CheckColorEtc(iClr, iWidth, iStyle, 0, iLayer, avIndex)
        iAng = sAngle
        ' With OriginTopLeft set, a non-zero angle is negated before it is used for the shape and
        ' the rotation.
        If prgGlobals.oProp(avIndex).OriginTopLeft = True Then
            If iAng <> 0 Then iAng = -iAng
        End If
        ' Font numbers outside 1 to 255 fall back to 1. If GetFontName returns no name, the slot's
        ' FontName and FontCharset are used instead.
        If iFontNumber < 1 Or iFontNumber > 255 Then iFontNumber = 1
        Call prgGlobals.oProp(avIndex).GetFontName(iFontNumber, sFontName, lCharSet)
        If sFontName = Nothing Then
            sFontName = prgGlobals.oProp(avIndex).FontName
            lCharSet = prgGlobals.oProp(avIndex).FontCharset
        End If
        If lCharSet = -1 Then lCharSet = prgGlobals.oProp(avIndex).FontCharset
        iMyClr = CInt(iAng * 10)
        If iMyClr >= 3600 Then iMyClr = iMyClr - 3600
        ' Bold maps to weight 800, and anything else to 600, for the pattern string.
        If fBold = True Then
            iWeight = 800
        Else
            iWeight = 600
        End If

        sChr = Nothing
        ' GetTextExt fills sChr and Rt from the text; Rt is the multiplier of yAdv in the box
        ' corners below.
        Call prgSxd4.GetTextExt(sTxt, sChr, Rt)

        'Measure the text height
        Call prgRest.GetTextHeightLength(sChr, sFontName, Height, fBold, fItalic, fUnderline, fStrikeOut, WxSpc, HxSpc, avIndex)
        xAdv = WxSpc
        w = xAdv
        ' The pattern height is Height divided by 0.9 twice, so a Height of 8.1 gives 10;
        ' GetShapeTextDxDy receives the same scaled height.
        H1 = Height / 0.9F / 0.9F
        sPtrn = prgGlobals.oModSxd2(avIndex).CreateTextPatternString(sTxt, sFontName, lCharSet, iWeight, fItalic, fUnderline, fStrikeOut, H1, w)
        sPt.iType = 8
        sPt.zOrder = zOrder
        sPt.sPattern = sPtrn
        ' The fourth flag receives Not fBorder, so it is True when no border is wanted.
        sPt.lFlags = CreatePatternFlags(False, False, False, Not fBorder, False)
        iShpType = CyrazoShapeType.Text_s
        Call prgSxd4.GetShapeTextDxDy(sChr, sFontName, Height / 0.9F / 0.9F, iAng, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, xAdv, yAdv, hx, wx, hxSpcShp, wxSpcShp, avIndex)
        ReDim xV(4)
        ReDim yV(4)
        ReDim zV(4)
        ' Corners are numbered 1 to 4 from the insertion point. With y 100, yAdv 10 and Rt 3, the
        ' top-left origin gives y from 100 to 130; otherwise corner 1 is at 110 and corner 2 at
        ' 100 - 20 = 80.
        If prgGlobals.oProp(avIndex).OriginTopLeft = True Then
            xV(1) = x
            yV(1) = y
            zV(1) = z
            xV(2) = x
            yV(2) = y + (yAdv * Rt)
            zV(2) = z
            xV(3) = x + xAdv
            yV(3) = y + (yAdv * Rt)
            zV(3) = z
            xV(4) = x + xAdv
            yV(4) = y
            zV(4) = z
        Else
            xV(1) = x
            yV(1) = y + yAdv
            zV(1) = z
            xV(2) = x
            zV(2) = z
            yV(2) = y - (yAdv * (Rt - 1))
            xV(3) = x + xAdv
            yV(3) = y - (yAdv * (Rt - 1))
            zV(3) = z
            xV(4) = x + xAdv
            yV(4) = y + yAdv
            zV(4) = z
        End If
        ' Rotation about x,y is built by Rot2dMat and applied to each corner in place, only when
        ' the angle is non-zero.
        If iAng Then
            Call LibMath.Rot2dMat(iAng, x, y, 0, ar1)
            Call LibMath.FastTransForm2xy(xV(1), yV(1), ar1)
            Call LibMath.FastTransForm2xy(xV(2), yV(2), ar1)
            Call LibMath.FastTransForm2xy(xV(3), yV(3), ar1)
            Call LibMath.FastTransForm2xy(xV(4), yV(4), ar1)
        End If
        ' The corners and sPt pass through CorrectTextShape and then SmallCancel, and the shape is
        ' added through AddThisShape rather than Add_Shape.
        Call prgSxd4.CorrectTextShape(xV, yV, sPt, avIndex)
        Call SmallCancel()
        Add_ShapeText = AddThisShape(xV, yV, zV, sPt, sProperties, iClr, iWidth, iStyle, iLayer, iShpType)
    End Function
End Class

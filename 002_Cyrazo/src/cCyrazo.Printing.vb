' Exposes the drawing control's public surface for redrawing, saving, point selection, hatch
' patterns, handle keys, and output to a printer, PDF, device context or metafile. Most methods
' call SetIndex first. They then return their default value (False, 0 or Nothing) when fStart is
' False, and usually also when the control is disabled. Real work is forwarded to the inner
' objects oCyrazoC, oModSxdC, oHandleC, oDimC and oPropC. Output methods pause zoom events and
' temporarily override display settings such as the select cursor and background bitmap, restoring
' them afterwards. PrintToPDF drives PrintToPrinter twice, first to count pages and then once per
' page to render a bitmap that becomes a JPEG page of the PDF.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Data.OleDb
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Redraws the given handles with the colour argument -1 and CyrazoItemType.Any_i; the meaning
    ''' of these defaults is left to oCyrazoC.RedrawItems.
    ''' </summary>
    Function RedrawItems(ByRef avMyHandles() As Integer) As Boolean
       Return Me.RedrawItems(avMyHandles, -1, CyrazoItemType.Any_i)
    End Function
    ''' <summary>
    ''' Wraps oCyrazoC.RedrawItems so the redraw runs with RePaintOn set and paint events
    ''' suppressed, then puts the control back exactly as it was. A magnifier in use is ended and
    ''' zoom files are erased first, so the redraw starts from the normal view.
    ''' </summary>
    Function RedrawItems(ByRef avMyHandles() As Integer, ByRef iClr As Short, ByRef ItemType As CyrazoItemType) As Boolean
        Dim bRes As Boolean
        Dim fPaint As Boolean
        Dim AvSt As CyrazoStatus_t
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        If (oDimC.MagnifyOn = True) Then Call EndMagnify()
        Call EraseZoomFiles()
        
        ' The status snapshot is taken before the redraw and written back after it, so modes
        ' switched by the redraw do not leak out to the user.
        oModSxdC.GetCyrazoStatus(AvSt)
        oDimC.RePaintOn = True
        ' The previous fNoPaintEvents value is kept rather than assumed False. A caller that had
        ' already suppressed paint events keeps that suppression once this method returns.
        fPaint = oDimC.fNoPaintEvents
        oDimC.fNoPaintEvents = True
        
        bRes = oCyrazoC.RedrawItems(avMyHandles, iClr, ItemType)
        
        ' Restoration runs only after RedrawItems returns. Moving these lines above the call would
        ' let paint events fire in the middle of the redraw.
        oDimC.RePaintOn = False
        oModSxdC.SetCyrazoStatus(AvSt)
        oDimC.fNoPaintEvents = fPaint
        
        Return bRes
    End Function

    ''' <summary>
    ''' Adds nothing beyond the base UserControl refresh.
    ''' </summary>
    Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Normalises the target name before saving: trailing blanks and the drawing extension are
    ''' removed, and the data directory is added. If the result then lies inside the data directory,
    ''' that prefix is stripped so FileSaveAs receives a path relative to sDataPath. Example: with
    ''' sDataPath "D:\Work\" and a name that becomes "d:\work\plan", the comparison is upper-cased,
    ''' matches at position 1, and "plan" is passed on. A name outside the data directory is passed
    ''' unchanged.
    ''' </summary>
    Function SaveAs(ByVal sNewFile As String) As Boolean
        Dim sDataPath As String
        
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        
        sNewFile = prgSxd4.TrimCyrazoExt(RTrim(sNewFile))
        sNewFile = prgSxd4.AddDataDir(sNewFile, avIndex)
        sDataPath = oDimC.sDataDir
        
        If (CShort(modUpgradeFunctions.InStr(UCase(sNewFile), UCase(sDataPath))) = 1) Then _
           sNewFile = VB.Right(sNewFile, Len(sNewFile) - Len(sDataPath))
        
        SaveAs = oCyrazoC.FileSaveAs(sDataPath, sNewFile)
        
    End Function

    ''' <summary>
    ''' Fills x, y and z through oCyrazoC and returns its count; returns 0 when the control is not
    ''' started or is disabled.
    ''' </summary>
    Function GetSelectedPoints(ByRef x() As Single, ByRef y() As Single, ByRef z() As Single) As Integer
        
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        
        GetSelectedPoints = oCyrazoC.GetSelectedPoints(x, y, z)
    End Function
    ''' <summary>
    ''' Starts point selection without box mode and with fNoSnapAndOrtho True.
    ''' </summary>
    Public Function SelectPoints(ByRef sSelectId As String, _
                        ByRef lPointsToSelect As Integer, _
                        ByRef ExistX() As Single, _
                        ByRef ExistY() As Single, _
                        ByRef ExistZ() As Single) As Boolean
        Return Me.SelectPoints(sSelectId, lPointsToSelect, ExistX, ExistY, ExistZ, False, True)
    End Function
    ''' <summary>
    ''' Switches the control into point-selection mode for lPointsToSelect points, tagged with
    ''' sSelectId. It returns True only when existing points were handed over successfully;
    ''' otherwise the selection command is cancelled again.
    ''' </summary>
    Public Function SelectPoints(ByRef sSelectId As String, _
                        ByRef lPointsToSelect As Integer, _
                        ByRef ExistX() As Single, _
                        ByRef ExistY() As Single, _
                        ByRef ExistZ() As Single, _
                        ByRef fBoxOn As Boolean, _
                        ByRef fNoSnapAndOrtho As Boolean) As Boolean
        Dim fSet As Boolean
        
        SelectPoints = False
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        ' A zero or negative count leaves the control untouched and returns False.
        If (lPointsToSelect <= 0) Then Exit Function
        
        ' Box selection is honoured only for exactly two points, which can span a rectangle. Any
        ' other count forces it off.
        If (lPointsToSelect = 2) Then
           oDimC.SelectPointsBoxOn = fBoxOn
        Else
           oDimC.SelectPointsBoxOn = False
        End If
       
       ' The command is started before the selection parameters are stored, so these settings are
       ' in place for the running command.
       ExecCommand(CyrazoCommand.SelectPoints_c)
       
       oDimC.PointsToSelect = lPointsToSelect
       oDimC.SelectPointsId = sSelectId
       oDimC.SelectPointsFree = fNoSnapAndOrtho
       
       ' Existing points are passed on only when ExistX holds fewer than lPointsToSelect entries.
       ' When it holds that many or more, fSet stays False and the command is cancelled below.
       ' Example: lPointsToSelect 2 with one existing point calls SetSelectedPoints; with two
       ' existing points it does not.
       If ((LibGen.UboundSngX(ExistX)) < lPointsToSelect) Then
          fSet = oCyrazoC.SetSelectedPoints(ExistX, ExistY, ExistZ)
       End If
       
       If (fSet = False) Then
          ExecCommand(CyrazoCommand.Cancel_c)
       Else
          SelectPoints = True
       End If
       
    End Function
    
    ''' <summary>
    ''' Builds a vector hatch with no offset, no rotation and scale 1.
    ''' </summary>
    Public Function CreateVectorHatchPattern(ByRef x1() As Single, _
                                             ByRef y1() As Single, _
                                             ByRef x2() As Single, _
                                             ByRef y2() As Single) As String
       Return Me.CreateVectorHatchPattern(x1, y1, x2, y2, 0, 0, 0, 1)
    End Function
    ''' <summary>
    ''' Encodes a vector hatch as a string. The rotation/scale matrix text comes first, then the
    ''' scaled offset, then four values per line segment. Segments are read from index 1 to the
    ''' upper bound of x1; y1, x2 and y2 must have exactly the same upper bound, or Nothing is
    ''' returned.
    ''' </summary>
    Public Function CreateVectorHatchPattern(ByRef x1() As Single, _
                    ByRef y1() As Single, _
                    ByRef x2() As Single, _
                    ByRef y2() As Single, _
                    ByRef dx As Single, _
                    ByRef dy As Single, _
                    ByRef RotAngle As Single, _
                    ByRef sScale As Single) As String
        Dim u As Integer
        Dim n As Integer
        Dim m(3, 3) As Single
        Dim sText As String
        Dim sNewText As String
        
        SetIndex()
        If (fStart = False) Then Exit Function
       
        u = LibGen.UboundSngX(x1)
        ' Between 1 and 1024 segments are accepted; an empty array or more than 1024 segments
        ' returns Nothing.
        If (u = 0 Or u > 1024) Then Exit Function

        If ((LibGen.UboundSngX(y1)) <> u) Then Exit Function
        If ((LibGen.UboundSngX(x2)) <> u) Then Exit Function
        If ((LibGen.UboundSngX(y2)) <> u) Then Exit Function
        
        ' These clamps write back to the caller's variables because the parameters are ByRef. A
        ' scale of 0 or less becomes 1, and negative offsets become 0.
        If (sScale <= 0) Then sScale = 1
        If (dx < 0) Then dx = 0
        If (dy < 0) Then dy = 0
        
        Call prgSxd4.CreateMat2d(RotAngle, sScale, m, avIndex)
        sText = prgSxd4.sMatrixString(m)
                
        ' The offset is multiplied by the same scale as the matrix. Example: dx 2, dy 0.5 and
        ' sScale 3 encode as 6 and 1.5.
        sNewText = sText + _
                  LibMath.FnMks2(dx * sScale, dy * sScale)
        
        For n = 1 To u
            sNewText = sNewText + LibMath.FnMks4(x1(n), y1(n), x2(n), y2(n))
        Next
        
        CreateVectorHatchPattern = sNewText
        
    End Function
    ''' <summary>
    ''' Delegates to modSVG. Unlike the other pattern builders, it has no fStart check.
    ''' </summary>
    Public Function CreateSVGHatchPattern(ByVal sPatternName As String, _
                                          ByVal x As Single, _
                                          ByVal y As Single, _
                                          ByVal pWidth As Single, _
                                          ByVal pHeight As Single, _
                                          ByVal SvgPattern As String) As String
                                          
        SetIndex()
        CreateSVGHatchPattern = modSVG.CreateSVGPatternHatchString(sPatternName, x, y, pWidth, pHeight, SvgPattern)
    End Function
    
    ''' <summary>
    ''' Reads pattern sPatternName from sPatFile with no rotation and scale 1.
    ''' </summary>
    Function CreateACADHatchPattern(ByRef sPatFile As String, ByRef sPatternName As String) As String
        Return Me.CreateACADHatchPattern(sPatFile, sPatternName, 0, 1)
    End Function
    ''' <summary>
    ''' Converts a named pattern from the given pattern file into the control's hatch string via
    ''' prgSxd4, using the supplied rotation and scale.
    ''' </summary>
    Function CreateACADHatchPattern(ByRef sPatFile As String, _
                                    ByRef sPatternName As String, _
                                    ByRef RotAngle As Single, _
                                    ByRef sScale As Single) As String
                                    
        SetIndex()
        CreateACADHatchPattern = prgSxd4.CreateACADPatternHatchString(sPatFile, sPatternName, RotAngle, sScale)
    End Function
    
    ''' <summary>
    ''' Same as the full overload, with rotation 0 and scale 1.
    ''' </summary>
    Function CreateExVectorHatchPattern(ByRef sPatFile As String,
                                        ByRef sPatternName As String _
                                        , ByRef xStart As Single _
                                        , ByRef yStart As Single) As String
        Return Me.CreateExVectorHatchPattern(sPatFile, sPatternName, xStart, yStart, 0, 1)
    End Function
    ''' <summary>
    ''' Builds a hatch string from the control's own pattern file format, anchored at xStart,
    ''' yStart, with rotation and scale applied by prgSxd4.
    ''' </summary>
    Function CreateExVectorHatchPattern(ByRef sPatFile As String, _
                        ByRef sPatternName As String _
                        , ByRef xStart As Single _
                        , ByRef yStart As Single _
                        , ByRef RotAngle As Single _
                        , ByRef sScale As Single) As String
                        
        
        SetIndex()
        CreateExVectorHatchPattern = prgSxd4.CreateCYRAZOPatternHatchString(sPatFile, sPatternName, xStart, yStart, _
                                      RotAngle, sScale)
        
    End Function
    
    ''' <summary>
    ''' Returns the flag value for a pattern with every option off.
    ''' </summary>
    Public Function CreatePatternFlags() As Integer
        Return Me.CreatePatternFlags(False, False, False, False, False)
    End Function
    ''' <summary>
    ''' Combines the stretch, background, border and polyline options into one integer through
    ''' oCyrazoC. Returns 0 before start-up.
    ''' </summary>
    Public Function CreatePatternFlags(ByRef fStretchXOn As Boolean _
                     , ByRef fStretchYOn As Boolean _
                     , ByRef fBackgroundOn As Boolean _
                     , ByRef fBorderOff As Boolean _
                     , ByRef fPolylineOn As Boolean) As Integer

        SetIndex()
        If (fStart = False) Then Exit Function
        
        CreatePatternFlags = oCyrazoC.CreatePatternFlags(fStretchXOn, fStretchYOn, _
                                      fBackgroundOn, fBorderOff, fPolylineOn)
        
    End Function
    
    
    ''' <summary>
    ''' Destroys the drawing and redraws the empty view.
    ''' </summary>
    Function DestroyDrawing() As Boolean
        Return Me.DestroyDrawing(True)
    End Function

    ''' <summary>
    ''' Clears the whole drawing. A magnifier is ended and zoom files are erased first. Any running
    ''' command is then cancelled, so nothing still refers to the items about to be destroyed. A
    ''' redraw follows only when destruction succeeded and fRedraw is True, so a failed destroy
    ''' leaves the screen as it was.
    ''' </summary>
    Function DestroyDrawing(ByRef fRedraw As Boolean) As Boolean
        Dim iCommand As CyrazoCommand
        
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        If (oDimC.MagnifyOn = True) Then Call EndMagnify()
        Call EraseZoomFiles()
        
        iCommand = CyrazoCommand.Cancel_c
        ExecCommand(iCommand)
        
        DestroyDrawing = oModSxdC.DestroyCyrazoDrawing()
        If (DestroyDrawing = True And fRedraw = True) Then
            iCommand = CyrazoCommand.Redraw_c
            ExecCommand(iCommand)
        End If
    End Function
    
    ''' <summary>
    ''' Returns oModSxdC.DrawUnitsX applied to 1, or 0 when not started or disabled.
    ''' </summary>
    Public Function UnitX() As Single
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        UnitX = oModSxdC.DrawUnitsX(1)
    End Function

    ''' <summary>
    ''' Vertical counterpart of UnitX, using DrawUnitsY.
    ''' </summary>
    Public Function UnitY() As Single
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        UnitY = oModSxdC.DrawUnitsY(1)
    End Function

    ''' <summary>
    ''' Reads the status but discards every mode flag, so only the success value of
    ''' oModSxdC.GetCyrazoStatus reaches the caller.
    ''' </summary>
    Public Function GetCyrazoStatus() As Boolean
        Dim zoomon As Short
        Dim selecton As Short
        Dim rotateon As Short
        Dim mirroron As Short
        Dim scaleon As Short
        Dim StretchOn As Short
        Dim moveon As Short
        Dim lineon As Short
        Dim OsnapOn As Short
        Dim intersecon As Short
        Dim SelectVerticesOn As Short
        Dim SnapOn As Short
        Dim OrthoOn As Short
        Dim GridOn As Short
        Dim SelectAddOn As Short
        Dim pointOn As Short
        Return GetCyrazoStatus(zoomon, selecton, rotateon, mirroron, _
       scaleon, StretchOn, moveon, lineon, OsnapOn, intersecon, SelectVerticesOn, SnapOn, OrthoOn, GridOn, SelectAddOn, pointOn)
    End Function
    ''' <summary>
    ''' Copies the control's status record field by field into the ByRef arguments. SelectVerticesOn
    ''' and SelectAddOn come from the fields SelectVertices and SelectAdd. On an early exit, none of
    ''' the arguments are written and False is returned.
    ''' </summary>
    Public Function GetCyrazoStatus(ByRef zoomon As Short, _
                           ByRef selecton As Short, _
                           ByRef rotateon As Short, _
                           ByRef mirroron As Short, _
                           ByRef scaleon As Short, _
                           ByRef StretchOn As Short, _
                           ByRef moveon As Short, _
                           ByRef lineon As Short, _
                           ByRef OsnapOn As Short, _
                           ByRef intersecon As Short, _
                           ByRef SelectVerticesOn As Short, _
                           ByRef SnapOn As Short, _
                           ByRef OrthoOn As Short, _
                           ByRef GridOn As Short, _
                           ByRef SelectAddOn As Short, _
                           ByRef pointOn As Short _
                           ) As Boolean
        
        Dim AvSt As CyrazoStatus_t
    
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function

        GetCyrazoStatus = oModSxdC.GetCyrazoStatus(AvSt)
        zoomon = AvSt.zoomon
        selecton = AvSt.selecton
        rotateon = AvSt.rotateon
        mirroron = AvSt.mirroron
        scaleon = AvSt.scaleon
        StretchOn = AvSt.StretchOn
        moveon = AvSt.moveon
        lineon = AvSt.lineon
        OsnapOn = AvSt.OsnapOn
        intersecon = AvSt.intersecon
        SelectVerticesOn = AvSt.SelectVertices
        SnapOn = AvSt.SnapOn
        OrthoOn = AvSt.OrthoOn
        GridOn = AvSt.GridOn
        SelectAddOn = AvSt.SelectAdd
        pointOn = AvSt.pointOn
           
    End Function

    ''' <summary>
    ''' Looks up all handles stored under sKey and drops those that ClearDisableHandles rejects. The
    ''' count returned is the count after filtering; lHandles is resized to match.
    ''' </summary>
    Public Function GetHandlesByKey(ByRef sKey As String, ByRef lHandles() As Integer) As Integer
        Dim lx As Integer
        SetIndex()
        If (fStart = False) Then Exit Function
        If (oHandleC.oKeys.GetHandlesByKey(sKey, lHandles) > 0) Then lx = ClearDisableHandles(lHandles)
        GetHandlesByKey = lx
    End Function
    ''' <summary>
    ''' Wraps the single handle in a one-element array, index 1, so it can go through
    ''' ClearDisableHandles. A handle that does not survive the filter yields Nothing instead of a
    ''' key.
    ''' </summary>
    Public Function GetHandleKey(ByRef lHandle As Integer) As String
        Dim lHandles(1) As Integer
        SetIndex()
        If (fStart = False) Then Exit Function
        lHandles(1) = lHandle
        If (ClearDisableHandles(lHandles) <> 1) Then Exit Function
        GetHandleKey = oHandleC.oKeys.GetHandleKey(lHandles(1))
    End Function
    ''' <summary>
    ''' Stores a key on a handle without filtering it. A successful store marks the drawing as
    ''' changed, so a later save or close can notice it.
    ''' </summary>
    Public Function SetHandleKey(ByRef lHandle As Integer, ByRef sKey As String) As Boolean
        SetIndex()
        If (fStart = False) Then Exit Function
        If (oHandleC.oKeys.SetHandleKey(lHandle, sKey) = False) Then Exit Function
        SetHandleKey = True
        oDimC.IsChanged = True
    End Function
    ''' <summary>
    ''' Batch form of GetHandlesByKey. Every handle found for the keys in sKeys is filtered the same
    ''' way, and the filtered count is returned.
    ''' </summary>
    Public Function GetHandlesArrByKeyArr(ByRef sKeys() As String, ByRef lHandles() As Integer) As Integer
        Dim lx As Integer
        SetIndex()
        If (fStart = False) Then Exit Function
        If (oHandleC.oKeys.GetHandlesArrByKeyArr(sKeys, lHandles) > 0) Then lx = ClearDisableHandles(lHandles)
        GetHandlesArrByKeyArr = lx
    End Function
    ''' <summary>
    ''' Delegates to oCyrazoC, which fills the item types, keys and parent keys in parallel arrays
    ''' and returns their count.
    ''' </summary>
    Public Function GetKeyArrInBlocks(ByRef MyCyrazoItemType() As CyrazoItemType, _
                                  ByRef sKeys() As String, _
                                  ByRef sParentKeys() As String) As Integer
   
        SetIndex()
        If (fStart = False) Then Exit Function
        GetKeyArrInBlocks = oCyrazoC.GetKeyArrInBlocks(MyCyrazoItemType, sKeys, sParentKeys)
        
    End Function
    ''' <summary>
    ''' Returns whatever oHandleC.oKeys reports for mapping lHandles to sKeys. These handles are not
    ''' filtered.
    ''' </summary>
    Public Function GetKeyArrByHandlesArr(ByRef lHandles() As Integer, ByRef sKeys() As String) As Boolean
        SetIndex()
        If (fStart = False) Then Exit Function
        GetKeyArrByHandlesArr = oHandleC.oKeys.GetKeyArrByHandlesArr(lHandles, sKeys)
    End Function

    
    ''' <summary>
    ''' Finds handles by key text and then loads their types, properties and data for the filtered
    ''' handles. Returns the handle count only when GetProperties also succeeds; otherwise 0, even
    ''' though Handles_Renamed has already been filled.
    ''' </summary>
    Function GetPropertiesByKey(ByRef sKey As String, ByRef Handles_Renamed() As Integer, _
                                                      ByRef iType() As CyrazoItemType, _
                                                      ByRef vItemProperies() As Object, _
                                                      ByRef vData() As Object, _
                                                      Optional ByRef fFindWholeWordOnly As Boolean = False, _
                                                      Optional ByRef fMatchCase As Boolean = False) As Integer
                                                     
        Dim lHandles As Integer
        SetIndex()
        If (fStart = False) Then Exit Function
        
        lHandles = FindHandlesArrByKey(sKey, Handles_Renamed, fFindWholeWordOnly, fMatchCase)
        If (lHandles <= 0) Then Exit Function
        
        If (GetProperties(Handles_Renamed, iType, vItemProperies, vData) <> True) Then Exit Function
        GetPropertiesByKey = lHandles
    End Function

    ''' <summary>
    ''' Searches without whole-word matching and without case sensitivity.
    ''' </summary>
    Public Function FindHandlesArrByKey(ByRef sKey As String, ByRef lHandles() As Integer) As Integer
       Return Me.FindHandlesArrByKey(sKey, lHandles, False, False)
    End Function
    ''' <summary>
    ''' Text search over handle keys, honouring whole-word and case options. Results are passed
    ''' through ClearDisableHandles, and the surviving count is returned.
    ''' </summary>
    Public Function FindHandlesArrByKey(ByRef sKey As String, ByRef lHandles() As Integer, ByRef fFindWholeWordOnly As Boolean _
                                                       , ByRef fMatchCase As Boolean) As Integer
        Dim lx As Integer
        SetIndex()
        If (fStart = False) Then Exit Function
        If (oHandleC.oKeys.FindHandlesArrByKey(sKey, lHandles, fFindWholeWordOnly, fMatchCase) > 0) Then lx = ClearDisableHandles(lHandles)
        FindHandlesArrByKey = lx
    End Function
    ''' <summary>
    ''' Filters lHandles in place, keeping only entries also found in GetAllHandlesArr and
    ''' preserving their order; returns the number kept. Example: input (5, 9, 5) against all
    ''' handles {5, 7} gives (5, 5) and returns 2. While bControlEventOn is True, the array is left
    ''' untouched and 1 is returned whatever it holds.
    ''' </summary>
    Private Function ClearDisableHandles(ByRef lHandles() As Integer) As Integer
        Dim MyHandles() As Integer
        Dim lx As Integer
        Dim nx As Integer
        Dim aFound() As Integer
        Dim px As Integer
        Dim hx As Integer
        Dim lPos As Integer
        SetIndex()
        If (fStart = False) Then Exit Function
        If (bControlEventOn = True) Then
           ClearDisableHandles = 1
           Exit Function
        End If
        nx = LibGen.UboundLngX(lHandles)
        ' An empty input returns 0 and leaves lHandles as it is.
        If (nx = 0) Then Exit Function
        
        px = GetAllHandlesArr(MyHandles)
        
        ' With no handles in the drawing, nothing can match, so the caller's array is emptied.
        If (px = 0) Then
           ReDim lHandles(0)
           ClearDisableHandles = 0
           Exit Function
        End If
        
        ReDim aFound(px)
        For lx = 1 To nx
            If (FindLongInLongArr(lHandles(lx), MyHandles, lPos, 0) = True) Then
               hx = hx + 1
               ' aFound holds at most px entries. More matches than that can only come from
               ' repeated input handles; in that case the method returns 0 with lHandles
               ' unchanged. Example: (5, 5, 5) against all handles {5, 7} exits on the third
               ' match.
               If (hx > px) Then Exit Function
               aFound(hx) = lHandles(lx)
            End If
        Next
        ' The array is shrunk to the exact match count before being copied back, so the caller's
        ' upper bound equals the return value.
        ReDim Preserve aFound(hx)
        
        ReDim lHandles(hx)
        lHandles = VB6.CopyArray(aFound)
        ClearDisableHandles = hx
        
        aFound = Nothing
        MyHandles = Nothing
        
    End Function
    
    ''' <summary>
    ''' Forwards the abort to oCyrazoC and resumes zoom events, which the print methods pause while
    ''' they run.
    ''' </summary>
    Public Function AbortPrinting() As Boolean
        SetIndex()
        If (fStart = False) Then Exit Function
       
        AbortPrinting = oCyrazoC.AbortPrinting
        oDimC.PauseZoomEvents = False
    End Function
    
    ''' <summary>
    ''' Prints with default extents and options and collects no bitmap files.
    ''' </summary>
    Public Function PrintToPrinter(ByRef sPrinterName As String, _
                                        ByRef avPaperSize As CyrazoPaperSize, _
                                        ByRef UnitMM As Single) As Boolean
                                    
        Return Me.PrintToPrinter(sPrinterName, avPaperSize, UnitMM, CType(Nothing, String()))
                                    
    End Function
    
    ''' <summary>
    ''' Passes zero extents with every flag off, so oCyrazoC.PrintToPrinter receives the same
    ''' defaults as in the three-argument form, plus sBmpFiles.
    ''' </summary>
    Public Function PrintToPrinter(ByRef sPrinterName As String, _
                                        ByRef avPaperSize As CyrazoPaperSize, _
                                        ByRef UnitMM As Single, _
                                        ByRef sBmpFiles() As String) As Boolean
        Return Me.PrintToPrinter(sPrinterName, _
                        avPaperSize, UnitMM, _
                        0, _
                        0, _
                        0, _
                        0, False, False, False, False, sBmpFiles)
                                     
    End Function
    
    
    ''' <summary>
    ''' Full print without collecting bitmap files; sBmpFiles is passed as Nothing.
    ''' </summary>
    Public Function PrintToPrinter(ByRef sPrinterName As String, _
                                        ByRef avPaperSize As CyrazoPaperSize, _
                                        ByRef UnitMM As Single, _
                                        ByRef xCyrazoMin As Single, _
                                        ByRef yCyrazoMin As Single, _
                                        ByRef xCyrazoMax As Single, _
                                        ByRef yCyrazoMax As Single, _
                                        ByRef fSelected As Boolean, _
                                        ByRef fLandScape As Boolean, _
                                        ByRef fExtends As Boolean, _
                                        ByRef fPrinterDialogOn As Boolean) As Boolean
                                        
       Return Me.PrintToPrinter(sPrinterName, avPaperSize, UnitMM, _
                        xCyrazoMin, _
                        yCyrazoMin, _
                        xCyrazoMax, _
                        yCyrazoMax, _
                        fSelected, fLandScape, fExtends, fPrinterDialogOn, CType(Nothing, String()))

    End Function
    
    
    ''' <summary>
    ''' Every printer overload ends here. Zoom events are paused, and the select cursor is hidden
    ''' and background bitmap drawing switched off so neither appears on paper. All three settings
    ''' are restored after oCyrazoC.PrintToPrinter returns, whatever its result. sPrinterName is
    ''' ByRef all the way down, so text that call writes into it reaches the caller; PrintToPDF
    ''' relies on this.
    ''' </summary>
    Public Function PrintToPrinter(ByRef sPrinterName As String, _
                                        ByRef avPaperSize As CyrazoPaperSize, _
                                        ByRef UnitMM As Single, _
                                        ByRef xCyrazoMin As Single, _
                                        ByRef yCyrazoMin As Single, _
                                        ByRef xCyrazoMax As Single, _
                                        ByRef yCyrazoMax As Single, _
                                        ByRef fSelected As Boolean, _
                                        ByRef fLandScape As Boolean, _
                                        ByRef fExtends As Boolean, _
                                        ByRef fPrinterDialogOn As Boolean, _
                                        ByRef sBmpFiles() As String) As Boolean


        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        ' This exact printer name makes the method return False before any state is changed.
        If (sPrinterName = "~@Test@Print") Then Exit Function
        
        Call EraseZoomFiles()
        oDimC.PauseZoomEvents = True
        
        Dim fSelOn As Boolean
        Dim fBack As Boolean
        
        fSelOn = oPropC.SelectCursorHideOn
        oPropC.SelectCursorHideOn = True
        fBack = oPropC.BackBitmapDrawingOn
        oPropC.BackBitmapDrawingOn = False
        
        PrintToPrinter = oCyrazoC.PrintToPrinter(sPrinterName, avPaperSize, UnitMM, _
                        xCyrazoMin, _
                        yCyrazoMin, _
                        xCyrazoMax, _
                        yCyrazoMax, _
                        fSelected, _
                        fLandScape, fExtends, fPrinterDialogOn, sBmpFiles)
        
        oPropC.BackBitmapDrawingOn = fBack
        
        ' Events are re-established before the select cursor and zoom events are restored.
        Call SetEvents()
        oPropC.SelectCursorHideOn = fSelOn
        oDimC.PauseZoomEvents = False
        
        ' Page counters are reset after every print, so a later print starts from zero.
        oDimC.PrintingMaxPage = 0
        oDimC.PrintingNowPage = 0
    End Function
    
    ''' <summary>
    ''' Exports the whole default view: zero extents, not selected, portrait, no extents flag.
    ''' </summary>
    Public Function PrintToPDF(ByRef sPDFFile As String, _
                                ByRef avPaperSize As CyrazoPaperSize, _
                                ByRef UnitMM As Single) As Boolean
        Return Me.PrintToPDF(sPDFFile, avPaperSize, UnitMM, 0, 0, 0, 0, False, False, False)
    End Function
                                
    ''' <summary>
    ''' Builds a PDF in two passes through PrintToPrinter. First it sends a command whose
    ''' printer-name text starts "COUNTPAGES:" and reads the page count back from that ByRef text.
    ''' Then, for each page, it sends a "PRINTIMAGE:" command that draws the page into the hidden
    ''' Pic_Temp bitmap. Each resulting bitmap file is converted to a JPEG at full quality and
    ''' placed as one PDF page. The result is True only if the PDF file exists at the end.
    ''' </summary>
    Public Function PrintToPDF(ByRef sPDFFile As String, _
                                ByRef avPaperSize As CyrazoPaperSize, _
                                ByRef UnitMM As Single, _
                                ByRef xCyrazoMin As Single, _
                                ByRef yCyrazoMin As Single, _
                                ByRef xCyrazoMax As Single, _
                                ByRef yCyrazoMax As Single, _
                                ByRef fSelected As Boolean, _
                                ByRef fLandScape As Boolean, _
                                ByRef fExtends As Boolean) As Boolean

        Dim o As cPDFPrinter
        Dim sText As String
        Dim i As Integer
        Dim sFile As String
        Dim xPaper As Single
        Dim yPaper As Single
        Dim sPaper As String
        Dim mycursor As Cursor = System.Windows.Forms.Cursor.Current
        Dim bitMap As System.Drawing.Graphics
        Dim sFiles() As String
        Dim lw As Integer
        Dim lh As Integer
        Dim oPrnSettings As System.Drawing.Printing.PrinterSettings

        Dim oImg As cImagex
        Dim sJpgFile As String
        Dim nQuality As Short
        Dim k As Integer
        Dim j As Integer
        
        ' From here on, any runtime error jumps to the cleanup at BREAK, and the method returns
        ' False.
        On Error GoTo BREAK
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        If (sPDFFile = vbNullString) Then Exit Function
        ' Paper sizes other than A4, A3, A5, Letter and Legal fall back to A4, since only those
        ' five map to a PDF page format below.
        If (avPaperSize <> CyrazoPaperSize.epsA4 And _
             avPaperSize <> CyrazoPaperSize.epsA3 And _
             avPaperSize <> CyrazoPaperSize.epsA5 And _
             avPaperSize <> CyrazoPaperSize.epsLetter And _
             avPaperSize <> CyrazoPaperSize.epsLegal) Then
             avPaperSize = CyrazoPaperSize.epsA4
        End If
        ' A unit of zero or less cannot give a scale, so the drawing's extents are used instead.
        If (UnitMM <= 0) Then fExtends = True
        
        If (GetCyrazoPaperSize(avPaperSize, xPaper, yPaper, sPaper) <> True) Then Exit Function
        If (fLandScape = True) Then
            Swap(xPaper, yPaper)
        End If

        With Pic_Temp
            .Visible = False
            .BackColor = BackColor
            ' 567 twips make one centimetre, so xPaper/10 centimetres are converted to twips and
            ' then to pixels. Example: xPaper 210 at 15 twips per pixel gives 567 * 21 = 11907 /
            ' 15 = 793.8, so lw is 794 and the picture box is 1588 pixels wide. Both sides are
            ' doubled for the box.
            lw = CInt((567 * (xPaper / 10)) / VB6.TwipsPerPixelX())
            .Width = lw * 2
            lh = CInt((567 * (yPaper / 10)) / VB6.TwipsPerPixelY())
            .Height = lh * 2
            
            ' The command text is the prefix, a LibMath.Chr(1) separator, and the default
            ' printer's name. The printer dialog is forced off for this counting pass.
            sText = "COUNTPAGES:" + _
                    LibMath.Chr(1)

            oPrnSettings = New System.Drawing.Printing.PrinterSettings
            sText = sText + oPrnSettings.PrinterName
            
            PrintToPrinter(sText, _
                        avPaperSize, UnitMM, _
                        xCyrazoMin, _
                        yCyrazoMin, _
                        xCyrazoMax, _
                        yCyrazoMax, _
                        fSelected, fLandScape, fExtends, False)
            ' After the call, sText holds whatever PrintToPrinter left in it. Val reads its
            ' leading number as the page count, and non-numeric text yields 0.
            i = CInt(Val(sText))
        End With
        
        ' Page counts outside 1 to 1000 abort with False before any file is touched. Above 40
        ' pages the wait cursor is shown until the end.
        If (i <= 0 Or i > 1000) Then Exit Function
        If (i > 40) Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' The old PDF is removed first, so the final IsFile test cannot succeed on a stale file.
        DeleteFile(sPDFFile)

        o = New cPDFPrinter
        o.bNoMsg = True
        o.PDFFileName = sPDFFile
        o.PDFConfirm = False
        o.PDFSetViewerPreferences = CType(2 & 1, cPDFPrinter.PDFViewerCst)
        If (avPaperSize = CyrazoPaperSize.epsA4) Then
            o.PDFFormatPage = cPDFPrinter.PDFFormatPgStr.FORMAT_A4
        ElseIf (avPaperSize = CyrazoPaperSize.epsA3) Then
            o.PDFFormatPage = cPDFPrinter.PDFFormatPgStr.FORMAT_A3
        ElseIf (avPaperSize = CyrazoPaperSize.epsA5) Then
            o.PDFFormatPage = cPDFPrinter.PDFFormatPgStr.FORMAT_A5
        ElseIf (avPaperSize = CyrazoPaperSize.epsLetter) Then
            o.PDFFormatPage = cPDFPrinter.PDFFormatPgStr.FORMAT_LETTER
        ElseIf (avPaperSize = CyrazoPaperSize.epsLegal) Then
            o.PDFFormatPage = cPDFPrinter.PDFFormatPgStr.FORMAT_LEGAL
        Else
            o.PDFFormatPage = cPDFPrinter.PDFFormatPgStr.FORMAT_A4
        End If
        If (fLandScape = False) Then
            o.PDFOrientation = cPDFPrinter.PDFOrientationStr.ORIENT_PORTRAIT
        Else
            o.PDFOrientation = cPDFPrinter.PDFOrientationStr.ORIENT_PAYSAGE
        End If
        o.PDFSetUnit = cPDFPrinter.PDFUnitStr.UNIT_PT
        o.PDFSetZoomMode = cPDFPrinter.PDFZoomMd.ZOOM_FULLWIDTH
        o.PDFSetLayoutMode = cPDFPrinter.PDFLayoutMd.LAYOUT_DEFAULT
        o.PDFUseOutlines = True
        o.PDFUseThumbs = False


        '-----------------------------
        'debut du doc pdf en cours ...
        '-----------------------------
        o.PDFBeginDoc()
       
        ' One pass per page k. Each pass asks for exactly one page image, then embeds it.
        For k = 1 To i
        
            sText = "PRINTIMAGE:" + _
                    LibMath.Chr(1)
            ' The command carries the printer name, then the bitmap size, which is the picture box
            ' size plus 1 in each direction, all joined by LibMath.Chr(1).
            sText = sText + _
                    oPrnSettings.PrinterName + _
                    LibMath.Chr(1)

            'menageage du BMP ...
            sText = sText + VB6.Format(Pic_Temp.Width + 1) + _
                        LibMath.Chr(1) + VB6.Format(Pic_Temp.Height + 1)
                        
            ' Appends i + 1 device-context fields. Only field k holds the handle of a fresh
            ' Graphics on Pic_Temp; every other field is "0". Example: i 3 and k 2 give "0",
            ' handle, "0", "0". The last field is always "0" because k never exceeds i.
            For j = 1 To i + 1
                If j = k Then
                    If (Not (bitMap Is Nothing)) Then bitMap.Dispose()
                    bitMap = GetGraphicsFromPictureBox(Pic_Temp, BackColor)
                    sText = sText + LibMath.Chr(1) + Trim(Str(bitMap.GetHdc().ToInt32()))
                Else
                    sText = sText + LibMath.Chr(1) + "0"
                End If
            Next

            ' sFiles(1) is read only when this print reports success; a failed page adds nothing
            ' to the PDF.
            If (PrintToPrinter(sText, avPaperSize, _
                            UnitMM, _
                            xCyrazoMin, _
                            yCyrazoMin, _
                            xCyrazoMax, _
                            yCyrazoMax, fSelected, _
                            fLandScape, _
                            fExtends, False, sFiles) = True) Then
                
                sFile = sFiles(1)
                
                ' A fresh temp name has its last three characters replaced by "jpg" to get the
                ' JPEG target.
                sJpgFile = GetTempFile("~gv", oDimC.sWorkDir)
                Mid$(sJpgFile, Len(sJpgFile) - 2, 3) = "jpg"
                DeleteFile(sJpgFile)
                oImg = New cImagex
                ' The user's JPEG quality setting is raised to 100 only for this conversion and
                ' then restored.
                nQuality = oPropC.JPGCompressQuality
                oPropC.JPGCompressQuality = 100
                Call oImg.BMP2JPG(sFile, sJpgFile, avIndex)
                oPropC.JPGCompressQuality = nQuality
                DeleteFile(sFile)
                oImg = Nothing
                '--- Cette image JPG est pretes a etre
                '--- rajoutee au fichier PDF ...
                            
                o.PDFImage(sJpgFile, 0, 0, lw / 1.33, lh / 1.33)
                ' The page is closed, and a new one is opened only between pages, so the document
                ' does not end with an empty page.
                o.PDFEndPage()
                If (k <> i) Then o.PDFNewPage()
                DeleteFile(sJpgFile)
                
            End If
            bitMap.ReleaseHdc()
        Next
        
        ' The last Graphics object is disposed and the temporary picture is cleared before the
        ' document is finished.
        If (Not (bitMap Is Nothing)) Then bitMap.Dispose()
        ClearTempPic()
        o.PDFEndDoc()
        o = Nothing

        PrintToPDF = IsFile(sPDFFile)

        If (i > 40) Then System.Windows.Forms.Cursor.Current = mycursor
        Exit Function

BREAK:
        ' Any error returns False, drops the PDF and image objects, and puts back the cursor
        ' captured on entry.
        PrintToPDF = False
        If Not (o Is Nothing) Then o = Nothing
        If Not (oImg Is Nothing) Then oImg = Nothing
        System.Windows.Forms.Cursor.Current = mycursor
    End Function
    
    ''' <summary>
    ''' Renders the whole drawing at scale 1 to the device context, without offsets or extents.
    ''' </summary>
    Public Function PrintTohDC(ByRef hDCToPrint As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean
        Return Me.PrintTohDC(hDCToPrint, lWidth, lHeight, _
                       False, 0, 0, 0, 0, 0, 0, 1)
    End Function
    ''' <summary>
    ''' Renders to a caller-supplied device context. Width and height first go through
    ''' CheckWidthAndHeight. Zoom events are paused and background bitmap drawing is switched off
    ''' for the call, then both are restored after it returns.
    ''' </summary>
    Public Function PrintTohDC(ByRef hDCToPrint As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer, _
                   ByRef fSelected As Boolean, ByRef lLeft As Integer, ByRef lTop As Integer, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, _
                   ByRef yMax As Single, ByRef sScale As Single) As Boolean
                   
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        
        Call EraseZoomFiles()
        oDimC.PauseZoomEvents = True
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)
                
        Dim fBack As Boolean
        fBack = oPropC.BackBitmapDrawingOn
        oPropC.BackBitmapDrawingOn = False

        PrintTohDC = oCyrazoC.PrintTohDC(hDCToPrint, lWidth, lHeight, _
                        fSelected, lLeft, lTop, xMin, yMin, xMax, _
                        yMax, sScale)
        
        oPropC.BackBitmapDrawingOn = fBack
        oDimC.PauseZoomEvents = False
    End Function
    ''' <summary>
    ''' Writes the whole drawing at scale 1, not limited to the selection.
    ''' </summary>
    Public Function PrintToWMF(ByRef sMetaFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean
        Return Me.PrintToWMF(sMetaFile, lWidth, lHeight, False, 0, 0, 0, 0, 1)
    End Function
    ''' <summary>
    ''' Writes a metafile of the given size. It returns True only when oCyrazoC reports success and
    ''' the file then exists on disk. The zero-size test follows CheckWidthAndHeight, so it sees the
    ''' values that call leaves in these ByVal copies. The select cursor is hidden during the write
    ''' and then restored.
    ''' </summary>
    Public Function PrintToWMF(ByRef sMetaFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer, _
                                ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, _
                            ByRef xMax As Single, ByRef yMax As Single, ByRef sScale As Single) As Boolean
        Dim fOn As Boolean
        
        SetIndex()
        If (fStart = False) Then Exit Function
        If (Enabled = False) Then Exit Function
        If (Len(sMetaFile) = 0) Then Exit Function
        oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)
        If (lWidth = 0 Or lHeight = 0) Then Exit Function
        
        Call EraseZoomFiles()
        
        fOn = oPropC.SelectCursorHideOn
        oPropC.SelectCursorHideOn = True
        If (oCyrazoC.PrintToWMF(sMetaFile, lWidth, lHeight, fSelected, xMin, yMin, xMax, yMax, sScale) = True) Then
            PrintToWMF = LibFileIO.IsFile(sMetaFile)
        End If
        oPropC.SelectCursorHideOn = fOn
    End Function
    
    
    
    ''' <summary>
    ''' Exports an SVG of the given size in centimetres, with extents 0 and not limited to the
    ''' selection.
    ''' </summary>
    Public Function PrintToSVG(ByRef sSVGFile As String, ByVal WidthCm As Single, ByVal HeightCm As Single) As Boolean
        Return Me.PrintToSVG(sSVGFile, WidthCm, HeightCm, False, 0, 0, 0, 0)
    End Function
    
       
End Class

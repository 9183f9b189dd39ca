' Draws owner-drawn controls (buttons, labels, text boxes, combo boxes, check boxes, option
' buttons, picture boxes and forms) into a GDI device context, and keeps each control's settings
' as a tagged text pattern. GetControlPattern writes a pattern of "<type>", "<key|text>" and
' "<keyNumber>" items. ParseControlPattern reads it back, loading per-type defaults from
' GetDefaults when asked, and PlayControl feeds the parsed values into ControlLayout, which picks
' the drawing for the type and status. ControlLayout clips its drawing to the control polygon,
' raises events through oModEvents(mIndex) before painting, and restores the device context at the
' end. The GDI helpers below it create their own pens, brushes, regions and memory DCs and release
' them before returning, and all shared state is reached through arrays indexed by mIndex.
Option Strict Off
Option Explicit On

Module modControls

    ''' <summary>
    ''' Values of iAlignment as read from a pattern's Alignment item. For labels, text boxes and
    ''' combo boxes, any value other than 1 or 2 takes the left-aligned branch of ControlLayout.
    ''' </summary>
    Private Const AlignLeft As Integer = 0
    Private Const AlignRight As Integer = 1
    Private Const AlignCenter As Integer = 2


    ''' <summary>
    ''' Passed unchanged to IncludePictureFile, which hands it to LibMetafile.SavePictureToWMF2 when
    ''' a raster picture is converted into a cached metafile.
    ''' </summary>
    Private Const nMapMode As Integer = 8

    ''' <summary>
    ''' Item names of the control pattern. GetControlPattern writes each one at the start of a
    ''' "&lt;...&gt;" item. ParseControlPattern recognises an item by comparing its start with these
    ''' names without regard to case, so a name that begins another name must be tested after that
    ''' longer name.
    ''' </summary>
    Private Const c_button As String = "button"
    ''' <summary>
    ''' Closing names such as "/button" are recognised by ParseControlPattern only so that they can
    ''' be skipped; they carry no value.
    ''' </summary>
    Private Const c_button_end As String = "/button"
    ''' <summary>
    ''' Width and height items are read by ParseControlPattern into nWidth and nHeight;
    ''' GetControlPattern writes neither of them.
    ''' </summary>
    Private Const c_width As String = "width"
    Private Const c_height As String = "height"
    Private Const c_name As String = "name"
    Private Const c_tag As String = "tag"

    Private Const c_Decimals As String = "Decimals"
    Private Const c_StartBackColor As String = "StartBackColor"
    Private Const c_EndBackColor As String = "EndBackColor"
    Private Const c_HighlightColor As String = "HighlightColor"
    Private Const c_TextFillColor As String = "TextFillColor"
    Private Const c_TextPathColor As String = "TextPathColor"
    Private Const c_style As String = "style"
    Private Const c_caption As String = "caption"

    Private Const c_FontName As String = "FontName"
    Private Const C_FontScale As String = "FontScale"
    Private Const c_FontBold As String = "FontBold"
    Private Const c_FontItalic As String = "FontItalic"
    Private Const c_FontUnderline As String = "FontUnderline"
    Private Const c_FontStrikeOut As String = "FontStrikeOut"
    Private Const c_FontCharset As String = "FontCharset"

    Private Const c_opacity As String = "opacity"
    Private Const c_enable As String = "enable"
    Private Const c_printable As String = "printable"
    Private Const c_border As String = "border"
    Private Const c_TooltipText As String = "TooltipText"
    Private Const c_visible As String = "visible"
    Private Const c_locked As String = "locked"

    Private Const c_MousePointer As String = "MousePointer"
    Private Const c_MouseIcon As String = "MouseIcon"

    Private Const c_picture As String = "picture"
    Private Const c_DisablePicture As String = "DisablePicture"
    Private Const c_DownPicture As String = "DownPicture"
    Private Const c_HighlightedPicture As String = "HighlightedPicture"

    Private Const c_LayoutStyle As String = "LayoutStyle"
    Private Const c_UseCustomColors As String = "UseCustomColors"
    Private Const c_Icon As String = "Icon"

    Private Const c_textbox As String = "textbox"
    Private Const c_textbox_end As String = "/textbox"

    Private Const c_MaxLength As String = "MaxLength"
    ''' <summary>
    ''' The item is spelled "MultiLines" and carries iMutliLines. ControlLayout uses that count both
    ''' to split the text height into lines and as the visible row count of an open combo list.
    ''' </summary>
    Private Const c_MultiLine As String = "MultiLines"
    ''' <summary>
    ''' Text has to be tested after TextFillColor and TextPathColor in ParseControlPattern, because
    ''' both of those names start with it.
    ''' </summary>
    Private Const c_Text As String = "Text"
    Private Const c_ScrollBars As String = "ScrollBars"


    Private Const c_checkbox As String = "checkbox"
    Private Const c_checkbox_end As String = "/checkbox"

    ''' <summary>
    ''' Value, List and DropDownHeight are read by ParseControlPattern, but GetControlPattern never
    ''' writes them.
    ''' </summary>
    Private Const c_Value As String = "Value"
    Private Const c_Alignment As String = "Alignment"

    Private Const c_Option As String = "Option"
    Private Const c_Option_end As String = "/Option"

    Private Const c_combobox As String = "combobox"
    Private Const c_combobox_end As String = "/combobox"

    Private Const c_List As String = "List"
    Private Const c_Sorted As String = "Sorted"
    Private Const c_DropDownHeight As String = "DropDownHeight"

    Private Const c_picturebox As String = "picturebox"
    Private Const c_picturebox_end As String = "/picturebox"

    Private Const c_label As String = "label"
    Private Const c_label_end As String = "/label"

    Private Const c_form As String = "form"
    Private Const c_form_end As String = "/form"

    ''' <summary>
    ''' Draws one control of type eType into hDC inside the polygon pPoint(0..lMax-1), clipped to
    ''' that polygon. Most drawn types return 1, and 1 is also returned when the control is
    ''' deliberately left undrawn (hidden, dragged or not printable). The result is 0 on early
    ''' exits: fewer than two points, type 0, a label not in Normal status, a flat bounding box, or
    ''' zoom bitmap building without controls. Picture boxes, forms and other types return the
    ''' painter's result. ByRef arguments such as lStatus, the picture paths, bListIsOpen and
    ''' ListCurrentLine are written back to the caller.
    ''' </summary>
    Public Function ControlLayout(ByVal hDC As Integer, ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef pPoint() As modUpgradeFunctions.POINTAPI, ByRef lMax As Integer, ByRef eType As CyrazoControlType, ByRef sPattern As String, ByRef BackColor As Integer, ByRef lStatus As CyrazoControlStatus, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef bListIsOpen As Boolean, ByRef ListFirstLine As Integer, ByRef ListCurrentLine As Integer, ByRef nWidth As Single, ByRef nHeight As Single, ByRef sName As String, ByRef sTag As String, ByRef lStartBackColor As Integer, ByRef lEndBackColor As Integer, ByRef lHighlightColor As Integer, ByRef lTextFillColor As Integer, ByRef lTextPathColor As Integer, ByRef iStyle As Short, ByRef sCaption As String, ByRef sFontName As String, ByRef nFontScale As Single, ByRef bFontBold As Boolean, ByRef bFontItalic As Boolean, ByRef bFontUnderline As Boolean, ByRef bFontStrikeOut As Boolean, ByRef lFontCharset As Integer, ByRef nOpacity As Single, ByRef bEnable As Boolean, ByRef bLocked As Boolean, ByRef bPrintable As Boolean, ByRef iBorder As Short, ByRef bVisible As Boolean, ByRef iMousePointer As Integer, ByRef sMouseIcon As String, ByRef sPicture As String, ByRef sDisablePicture As String, ByRef sDownPicture As String, ByRef sHighlightedPicture As String, ByRef iMaxLength As Short, ByRef iMutliLines As Integer, ByRef sText As String, ByRef iScrollBars As Short, ByRef iValue As Short, ByRef sList() As String, ByRef lItemData() As Integer, ByRef bSorted As Boolean, ByRef iAlignment As Short, ByVal TextX1 As Single, ByVal TextY1 As Single, ByVal TextX2 As Single, ByVal TextY2 As Single, ByRef iDecimals As Short, ByRef mIndex As Integer, ByVal ParamArray aValue() As Object) As Integer

        Dim lArrowType As Integer
        Dim rc As Win.RECT
        Dim lListWidth, lListHeight, hDCMem, hBMP, hBMPOld As Integer
        Dim lMouseY, lMouseX, lHitLine As Integer
        Dim xPoint() As Single, yPoint() As Single
        Dim hBrush, lMemSavedDC, hDCOld, lI, lClipRegion As Integer
        Dim lXMax, lXOrg, lYOrg, lYMax As Integer
        Dim lTextX, lTextY As Integer
        Dim lFontHeight, lFontRotation, lFontWeight As Integer
        Dim bIsSelected As Boolean
        Dim lBoxX1, lBoxY1, lBoxX2, lBoxY2 As Integer
        Dim rpt() As modUpgradeFunctions.POINTAPI
        Dim lBorder As Integer
        Dim lTextWidth As Single
        Dim nFontAngle As Single
        Dim bShowImage As Boolean
        Dim nValue As Double
        Dim lCharWidth, lCharHeight, lCharDX, lListCount, lMaxLength, lLines As Integer
        Dim lOldTextAlign, lDx, lDy, lArrowOffset As Integer
        Dim sOldFile, sFile, sTmpName, sFileDes, sWorkDir As String
        Dim bPlayAnimation As Boolean
        Dim bIsCursorActive As Boolean
        Dim sahBMP As Byte()
        Dim lRadiusX, lCenterX, lCenterY, lRadiusY As Integer
        Dim nXMin, nYMin, nXMax, nYMax As Single
        Dim lListClipRegion, lFlags, lPenStyle As Integer
        Dim eBtnType As CyrazoButtonStyle
        Dim eBtnState As modbutton.isEstate
        Dim bIsBtnType As Boolean
        Dim lDefaultBackColor As Integer = RGB(217, 227, 213)
        ' With Resume Next a failing call is passed over and the next statement runs, so the DC
        ' restore at the end of the function is still reached after a failure part way through.
        On Error Resume Next
        Dim lDefaultLayoutStyle As Integer
        Dim sDefaultIcon As String
        Dim lArg As Integer
        Dim nPictureWidth As Single
        Dim nPictureHeight As Single
        Dim lIconX, lIconY As Integer
        Dim nRatio As Single
        Dim lMouseRgn As Integer
        Dim nTextY As Single
        Dim bGetDefaults As Boolean
        Dim nDefaultLeft As Single
        Dim nDefaultTop As Single
        Dim lDecimals As Integer


        ' The optional arguments are positional: 0 the layout style, 1 the flag passed to
        ' DrawCyrazoButton, 2 the icon path, 3 a decimals value, 4 and 5 offsets added to the text
        ' points and to the combo list area. PlayControl passes iLayoutStyle, bUseCustomColors,
        ' sIcon, iDropDownHeight, controlDx and controlDy in that order. Any argument not given
        ' stays 0, False or empty.
        For lArg = 0 To UBound(aValue)
            Select Case lArg
                Case 0 : lDefaultLayoutStyle = CInt(aValue(lArg))
                Case 1 : bIsBtnType = CBool(aValue(lArg))
                Case 2 : sDefaultIcon = CStr(aValue(lArg))
                Case 3 : lDecimals = CInt(aValue(lArg))
                Case 4 : nDefaultLeft = CSng(aValue(lArg))
                Case 5 : nDefaultTop = CSng(aValue(lArg))
            End Select
        Next lArg

        ' A scale of 0 is treated as 1, so the font heights computed below are never multiplied by
        ' zero.
        If nFontScale = 0 Then nFontScale = 1

        ' The offsets from aValue 4 and 5 move both text points before SxdLngPoint converts them
        ' to device units. Example: TextX1 10 with an offset of 2.5 becomes 12.5.
        TextX1 = TextX1 + nDefaultLeft
        TextY1 = TextY1 + nDefaultTop
        TextX2 = TextX2 + nDefaultLeft
        TextY2 = TextY2 + nDefaultTop

        ' Pen style for the highlight outlines: 2 by default, and 0 for the control that
        ' oAvControls reports as the current one (checked below).
        lPenStyle = 2

        ' Fixed device sizes. lCharWidth is the check mark box, lCharHeight the width of the combo
        ' arrow strip, and lCharDX the arrow height. lLines chooses the check mark shape; 2 gives
        ' the crossed lines of a check box.
        lCharWidth = 14
        lCharHeight = 24
        lCharDX = 24
        lLines = 2

        ' Counts of 0 or less become 1, so the divisions of the text length by iMutliLines below
        ' never divide by zero. lMaxLength starts at this count and is later capped by the list
        ' size.
        If iMutliLines <= 0 Then iMutliLines = 1
        lMaxLength = iMutliLines


        ' While oBmpScreen builds its zoom bitmap, controls are drawn only when fDrawControls is
        ' set; otherwise the call returns 0 with nothing drawn.
        If oBmpScreen(mIndex).oZoomBitmap.fIsCreatingBitmap And Not oBmpScreen(mIndex).oZoomBitmap.fDrawControls Then Exit Function


        oBmpScreen(mIndex).CurrentZoomIsSmall()

        'Control is fine, is it big enough?
        If lMax < 2 Then Exit Function

        ' During a mouse drag that is neither a pan nor a dynamic zoom, the control is not painted
        ' and 1 is returned.
        If oDim(mIndex).MouseIsDraging And Not oDim(mIndex).PanOn And Not oDim(mIndex).ZoomDynamicOn Then
            ControlLayout = 1
            Exit Function
        End If


        ' A control whose printable flag is off is skipped when oDim reports printing or a print
        ' device is set. The call still returns 1.
        If Not bPrintable And (oDim(mIndex).IsPrinting Or oCyrazo(mIndex).PrintDevice <> 0) Then
            ControlLayout = 1
            Exit Function
        End If

        ' The pen style changes only for the control whose parent handle and index match the ones
        ' oAvControls holds as current. A parent handle of 0 there means no control is current.
        If oAvControls(mIndex).CurrentCyrazoControlParentHandle <> 0 Then
            If oAvControls(mIndex).CurrentCyrazoControlParentHandle = ParentHandle And oAvControls(mIndex).CurrentCyrazoControlIndex = Index Then
                lPenStyle = 0
            End If
        End If

        If eType = 0 Then Exit Function
        ' Labels are drawn only in the Normal status; every other status returns 0 with nothing
        ' drawn.
        If lStatus <> CyrazoControlStatus.Normal And eType = CyrazoControlType.Label Then Exit Function

        ' The behaviour event receives status, visibility, enabled and locked flags before any
        ' painting. The visibility test right after it reads bVisible as it stands once the event
        ' has returned.
        If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlBehavior(eType, ParentHandle, Index, sName, sTag, _
                                    lStatus, bVisible, bEnable, bLocked)

        If Not bVisible Then
            ControlLayout = 1
            Exit Function
        End If

        ' When printing, the fixed sizes are tripled: 14, 24 and 24 become 42, 72 and 72.
        If oDim(mIndex).IsPrinting Or oCyrazo(mIndex).PrintDevice <> 0 Then
            lCharWidth = lCharWidth * 3
            lCharHeight = lCharHeight * 3
            lCharDX = lCharDX * 3
        End If

        ' lTextWidth is the length of the segment from (TextX1,TextY1) to (TextX2,TextY2);
        ' CtrlUnitsY later turns it into the font height. nFontAngle is the segment's inclination
        ' minus 90, so a segment at 90 gives rotation 0, which is the case where captions are
        ' centred.
        oMath(mIndex).Distance(TextX1, TextY1, TextX2, TextY2, lTextWidth)
        oMath(mIndex).LineInclination(TextX1, TextY1, TextX2, TextY2, nFontAngle)
        nFontAngle = nFontAngle - 90

        lBorder = 4

        ' Device bounding box of the polygon: lXOrg and lYOrg become the smallest coordinates of
        ' the lMax points, lXMax and lYMax the largest. Example: the points (10,20), (60,20),
        ' (60,45) and (10,45) give x 10..60 and y 20..45.
        lXOrg = pPoint(0).X
        lXMax = pPoint(0).X
        lYOrg = pPoint(0).Y
        lYMax = pPoint(0).Y
        For lI = 1 To lMax - 1
            If pPoint(lI).X < lXOrg Then lXOrg = pPoint(lI).X
            If pPoint(lI).Y < lYOrg Then lYOrg = pPoint(lI).Y
            If pPoint(lI).X > lXMax Then lXMax = pPoint(lI).X
            If pPoint(lI).Y > lYMax Then lYMax = pPoint(lI).Y
        Next lI

        ' A polygon that is flat in either direction leaves nothing to draw, so the call returns 0
        ' before any DC state is changed.
        If lXOrg = lXMax Or lYOrg = lYMax Then Exit Function

        If eType = CyrazoControlType.Button And bShowImage Then
            ReDim rpt(lMax - 1)
            For lI = 0 To lMax - 1
                rpt(lI).X = pPoint(lI).X + lBorder
                rpt(lI).Y = pPoint(lI).Y + lBorder
            Next lI

            lClipRegion = LibApi.CreatePolygonRgn(rpt(0), lMax, 2)

            hDCOld = LibApi.SaveDC(hDC)

            Call LibApi.SelectClipRgn(hDC, lClipRegion)

            hBrush = CreateSolidBrush(lDefaultBackColor)
            Call SelectObject(hDC, hBrush)
            rc.Top = lYOrg + lBorder
            rc.Left = lXOrg + lBorder
            rc.Right = lXMax + lBorder
            rc.Bottom = lYMax + lBorder
            Call LibApi.FillRect(hDC, rc, hBrush)
            If hBrush <> 0 Then
                Call DeleteObject(hBrush)
                hBrush = 0
            End If
            If lClipRegion <> 0 Then
                Call DeleteObject(lClipRegion)
                lClipRegion = 0
            End If
            If hDCOld <> 0 Then
                Call LibApi.RestoreDC(hDC, hDCOld)
                hDCOld = 0
            End If
        End If

        ' From here on all drawing is clipped to the control polygon. This saved state and region
        ' are released after the Select Case. Branches that need another clip release them and
        ' save again first, so at most one saved state is pending at the end.
        hDCOld = LibApi.SaveDC(hDC)

        lClipRegion = LibApi.CreatePolygonRgn(pPoint(0), lMax, 2)

        Call LibApi.SelectClipRgn(hDC, lClipRegion)

        Select Case eType

            Case CyrazoControlType.Button

                ' A disabled button is drawn as Disabled whatever status was passed. Because
                ' lStatus is ByRef, the caller sees this change too.
                If Not bEnable Then lStatus = CyrazoControlStatus.Disabled

                ' sOldFile copies sFile before sFile is assigned, so it is empty. As a result, the
                ' comparison further down writes any resolved existing path back into the field
                ' for the current status. Example: Pressed with no DownPicture but an existing
                ' Picture makes sDownPicture equal to that Picture.
                sOldFile = sFile
                If lStatus = CyrazoControlStatus.Normal Then
                    sFile = sPicture
                ElseIf lStatus = CyrazoControlStatus.Pressed Then
                    sFile = sDownPicture
                ElseIf lStatus = CyrazoControlStatus.Highlighted Then
                    sFile = sHighlightedPicture
                ElseIf lStatus = CyrazoControlStatus.Disabled Then
                    sFile = sDisablePicture
                End If
                ' A status with no picture of its own falls back to the normal picture; the Normal
                ' status itself has no fallback.
                If Len(sFile) = 0 And lStatus <> CyrazoControlStatus.Normal And Len(sPicture) <> 0 Then sFile = sPicture

                If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlPictureFile(eType, ParentHandle, Index, sName, sTag, lStatus, sFile)

                ' A path that does not name an existing file is cleared, so the button falls
                ' through to the built-in face in the Else branch.
                If Not LibFileIO.IsFile(sFile) Then sFile = Nothing

                If sOldFile <> sFile Then
                    If lStatus = CyrazoControlStatus.Normal Then
                        sPicture = sFile
                    ElseIf lStatus = CyrazoControlStatus.Pressed Then
                        sDownPicture = sFile
                    ElseIf lStatus = CyrazoControlStatus.Highlighted Then
                        sHighlightedPicture = sFile
                    ElseIf lStatus = CyrazoControlStatus.Disabled Then
                        sDisablePicture = sFile
                    End If
                End If

                ' Each picture is converted once into a cache file in the work directory, named
                ' after its full path with '.', ':' and '\' replaced by '_'. Example:
                ' C:\pics\ok.png gives ~C__pics_ok_png.TMP. An existing cache file is reused as it
                ' is, so a changed source file keeps its old cached image until the cache file is
                ' removed.
                If LibFileIO.IsFile(sFile) Then
                    sTmpName = sFile
                    LibGen.AllagiCha(sTmpName, ".", "_")
                    LibGen.AllagiCha(sTmpName, ":", "_")
                    LibGen.AllagiCha(sTmpName, "\", "_")
                    sWorkDir = oDim(mIndex).sWorkDir
                    sFileDes = sWorkDir & "~" & sTmpName & ".TMP"
                    If Not LibFileIO.IsFile(sFileDes) Then Call IncludePictureFile(sFile, sFileDes, nMapMode, mIndex)

                    If LibFileIO.IsFile(sFileDes) Then
                        If LibMemory.InputAllFileBytes(sFileDes, sahBMP) Then
                            ' AVI data is played as animation unless oModSxd reports an action in
                            ' progress, in which case nothing is played and 1 is returned. Any
                            ' other data is played as a metafile scaled into the bounding box with
                            ' opacity nOpacity.
                            If LibMetafile.IsAVIHeader(sahBMP) Then
                                If oModSxd(mIndex).fActionInProgress() Then
                                    ControlLayout = 1
                                Else
                                    ControlLayout = oBmpScreen(mIndex).oBMPGraph.PlayByteAVI(hDC, lXOrg, lYOrg, lXMax, lYMax, Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), sahBMP, 8, lMax + 1, bPlayAnimation, bIsCursorActive, oCyrazo(mIndex).hwnd)
                                End If
                            Else
                                ControlLayout = CInt(PlayByteMetafileX(hDC, lXOrg, lYOrg, lXMax, lYMax, Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), sahBMP, 8, lMax + 1, pPoint, bPlayAnimation, bIsCursorActive, mIndex, nOpacity, False))
                            End If
                        Else
                            ' If the cache file cannot be read or was never created, only the
                            ' polygon is drawn, with the pen and brush currently selected in the
                            ' DC.
                            ControlLayout = LibApi.Polygon(hDC, pPoint(0), lMax)
                        End If
                    Else
                        ControlLayout = LibApi.Polygon(hDC, pPoint(0), lMax)
                    End If

                    ' The caption over a picture follows the same font rules as the built-in face
                    ' below. Its height comes from the segment length through CtrlUnitsY times
                    ' nFontScale, its weight is 800 when bold and 600 otherwise, and it is rotated
                    ' by the segment angle.
                    If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlCaption(eType, ParentHandle, Index, sName, sTag, lStatus, sCaption)

                    If Len(sCaption) > 0 Then
                        lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                        oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lTextX, lTextY)
                        If bFontBold Then
                            lFontWeight = 800
                        Else
                            lFontWeight = 600
                        End If
                        ' Rotation is given in tenths of a degree, so an angle of 12.5 becomes
                        ' 125. Only unrotated text is centred: the anchor moves right by half the
                        ' box width, and text alignment 6 is set for this one call, then the old
                        ' alignment is put back.
                        lFontRotation = CInt(nFontAngle * 10)
                        lOldTextAlign = LibApi.GetTextAlign(hDC)
                        If lFontRotation = 0 Then
                            LibApi.SetTextAlign(hDC, 6)
                            lTextX = CInt(lTextX + (lXMax - lXOrg) / 2)
                        End If
                        ' bShowPath True makes ApiText stroke the caption outline in
                        ' lTextPathColor and fill it in lTextFillColor. lFlags is still 0 on this
                        ' path, so the text is written at the anchor point rather than in a box.
                        ApiText(hDC, sCaption, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, BackColor, True, lFlags, mIndex)
                        LibApi.SetTextAlign(hDC, lOldTextAlign)
                    End If

                Else

                    If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlCaption(eType, ParentHandle, Index, sName, sTag, lStatus, sCaption)

                    ' The layout style from aValue 0 selects the DrawCyrazoButton style, and each
                    ' of the four statuses maps onto one drawing state. A status outside those
                    ' four leaves eBtnState at its default value.
                    eBtnType = CType(lDefaultLayoutStyle, CyrazoButtonStyle)
                    If lStatus = CyrazoControlStatus.Normal Then
                        eBtnState = modbutton.isEstate.statenormal
                    ElseIf lStatus = CyrazoControlStatus.Pressed Then
                        eBtnState = modbutton.isEstate.statePressed
                    ElseIf lStatus = CyrazoControlStatus.Highlighted Then
                        eBtnState = modbutton.isEstate.stateHot
                    ElseIf lStatus = CyrazoControlStatus.Disabled Then
                        eBtnState = modbutton.isEstate.statedisabled
                    End If

                    ' The press test reads the real mouse. If the pointer is inside the polygon
                    ' with the left button down on an enabled button, the state becomes Pressed
                    ' whatever lStatus says. The test is skipped while panning, while zooming
                    ' dynamically, or while oCyrazo reports OtherHasFocus.
                    oMouse(mIndex).Parent = oCyrazo(mIndex).hwnd
                    If Not oDim(mIndex).PanOn And Not oDim(mIndex).ZoomDynamicOn And Not oCyrazo(mIndex).OtherHasFocus() Then
                        ' This region serves only the hit test and is deleted right after it; it
                        ' is separate from the clip region.
                        lMouseRgn = LibApi.CreatePolygonRgn(pPoint(0), lMax, 2)
                        If LibApi.PtInRegion(lMouseRgn, oMouse(mIndex).ClientX, oMouse(mIndex).ClientY) <> 0 Then
                            If oMouse(mIndex).ButtonDownLeft() And bEnable Then eBtnState = modbutton.isEstate.statePressed
                        End If
                        Call DeleteObject(lMouseRgn)
                        lMouseRgn = 0
                    End If

                    ' When DrawCyrazoButton returns False, the face is painted here as two
                    ' mirrored gradient halves meeting at mid-height. Pressed reverses the colour
                    ' order of both halves, and Highlighted uses one flat colour.
                    If Not modbutton.DrawCyrazoButton(hDC, oCyrazo(mIndex).hwnd, eBtnType, eBtnState, sCaption, lXOrg, lYOrg, Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), lTextPathColor, lTextFillColor, lStartBackColor, lHighlightColor, bIsBtnType, bEnable) Then
                        ' Example of the split row: lYOrg 100 and lYMax 141 give CInt(120.5) =
                        ' 120, because VB rounds halves to even. The lower half starts on that
                        ' same row.
                        If lStatus = CyrazoControlStatus.Normal Or lStatus = CyrazoControlStatus.Disabled Then
                            FillGradientObject(hDC, lStartBackColor, lEndBackColor, lXOrg, lYOrg, lXMax, CInt(lYOrg + (lYMax - lYOrg) / 2), 0, bEnable, SRCCOPY, mIndex)
                            FillGradientObject(hDC, lEndBackColor, lStartBackColor, lXOrg, CInt(lYOrg + (lYMax - lYOrg) / 2), lXMax, lYMax, 0, bEnable, SRCCOPY, mIndex)
                        ElseIf lStatus = CyrazoControlStatus.Pressed Then
                            FillGradientObject(hDC, lEndBackColor, lStartBackColor, lXOrg, lYOrg, lXMax, CInt(lYOrg + (lYMax - lYOrg) / 2), 0, bEnable, SRCCOPY, mIndex)
                            FillGradientObject(hDC, lStartBackColor, lEndBackColor, lXOrg, CInt(lYOrg + (lYMax - lYOrg) / 2), lXMax, lYMax, 0, bEnable, SRCCOPY, mIndex)
                        ElseIf lStatus = CyrazoControlStatus.Highlighted Then
                            FillGradientObject(hDC, lStartBackColor, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax, 0, bEnable, SRCCOPY, mIndex)
                        End If
                    End If

                    ' The icon event receives the icon path from aValue 2 before the path is
                    ' checked; an empty path draws no icon.
                    If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlIconFile(eType, ParentHandle, Index, sName, sTag, lStatus, sDefaultIcon)

                    lIconY = 0
                    lIconX = 0
                    ' Icons are cached like pictures but with the ~Icon_ prefix, so a file used
                    ' both as a picture and as an icon gets two cache files.
                    If Len(sDefaultIcon) <> 0 Then
                        sTmpName = sDefaultIcon
                        LibGen.AllagiCha(sTmpName, ".", "_")
                        LibGen.AllagiCha(sTmpName, ":", "_")
                        LibGen.AllagiCha(sTmpName, "\", "_")
                        sWorkDir = oDim(mIndex).sWorkDir
                        sFileDes = sWorkDir & "~Icon_" & sTmpName & ".TMP"
                        If Not LibFileIO.IsFile(sFileDes) Then Call IncludePictureFile(sDefaultIcon, sFileDes, nMapMode, mIndex)

                        If LibFileIO.IsFile(sFileDes) Then
                            ' The icon is drawn at half the box height, with its width kept to the
                            ' file's aspect ratio as measured by GetPictureSizeMM, inset by a
                            ' quarter of the box height from the top-left corner. Example: a box
                            ' 40 high and a 2:1 icon give lIconY 20 and lIconX 40, so the icon
                            ' spans (lXOrg+10, lYOrg+10) to (lXOrg+50, lYOrg+30). A measured size
                            ' of 0 in either direction skips the icon.
                            GetPictureSizeMM(sDefaultIcon, nPictureWidth, nPictureHeight)
                            If nPictureHeight <> 0 And nPictureWidth <> 0 Then
                                nRatio = nPictureWidth / nPictureHeight
                                lIconY = CInt(Math.Abs(lYMax - lYOrg) / 2)
                                lIconX = CInt(lIconY * nRatio)
                                If LibMemory.InputAllFileBytes(sFileDes, sahBMP) Then
                                    If LibMetafile.IsAVIHeader(sahBMP) Then
                                        If oModSxd(mIndex).fActionInProgress() Then
                                            ControlLayout = 1
                                        Else
                                            ControlLayout = oBmpScreen(mIndex).oBMPGraph.PlayByteAVI(hDC, CInt(lXOrg + lIconY / 2), CInt(lYOrg + lIconY / 2), CInt(lXOrg + lIconY / 2 + lIconX), CInt(lYOrg + lIconY / 2 + lIconY), Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), sahBMP, 8, lMax + 1, bPlayAnimation, bIsCursorActive, oCyrazo(mIndex).hwnd)
                                        End If
                                    Else
                                        ControlLayout = CInt(PlayByteMetafileX(hDC, CInt(lXOrg + lIconY / 2), CInt(lYOrg + lIconY / 2), CInt(lXOrg + lIconY / 2 + lIconX), CInt(lYOrg + lIconY / 2 + lIconY), Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), sahBMP, 8, lMax + 1, pPoint, bPlayAnimation, bIsCursorActive, mIndex, nOpacity, False))
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' When the caption is scaled down, its start point moves toward TextY2 by half
                    ' the height given up, so the smaller text stays centred on the full-size
                    ' line. Example: TextY1 100, TextY2 80 and scale 0.5 give 100 - 0.5*0.5*20 =
                    ' 95.
                    lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                    If nFontScale < 1 Then
                        nTextY = CSng(TextY1 - 0.5 * (1 - nFontScale) * (TextY1 - TextY2))
                    Else
                        nTextY = TextY1
                    End If
                    oModSxd(mIndex).SxdLngPoint(TextX1, nTextY, lTextX, lTextY)
                    If bFontBold Then
                        lFontWeight = 800
                    Else
                        lFontWeight = 600
                    End If
                    lFontRotation = CInt(nFontAngle * 10)
                    lOldTextAlign = LibApi.GetTextAlign(hDC)
                    If lFontRotation = 0 Then
                        LibApi.SetTextAlign(hDC, 6)
                        lTextX = CInt(lTextX + (lXMax - lXOrg) / 2)
                    End If
                    ApiText(hDC, sCaption, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, BackColor, True, lFlags, mIndex)
                    LibApi.SetTextAlign(hDC, lOldTextAlign)
                End If

                ' Whatever the picture or icon players returned, a button reports 1.
                ControlLayout = 1

            Case CyrazoControlType.Label

                ' The polygon interior is first filled with lStartBackColor, and the caption is
                ' then written over it.
                ClearControl(hDC, pPoint, lMax, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax)

                If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlCaption(eType, ParentHandle, Index, sName, sTag, lStatus, sCaption)

                ' The segment length covers all lines, so each line's font height is the length
                ' divided by the line count. Example: a length of 60 with 3 lines gives 20 before
                ' CtrlUnitsY and the scale are applied.
                lTextWidth = lTextWidth / iMutliLines
                lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lTextX, lTextY)
                If bFontBold Then
                    lFontWeight = 800
                Else
                    lFontWeight = 600
                End If
                lFontRotation = CInt(nFontAngle * 10)
                lOldTextAlign = LibApi.GetTextAlign(hDC)
                ' Alignment chooses the GDI text alignment, a flag value for ApiText and the x
                ' anchor. Centre adds half the box width to the anchor, right adds the full width,
                ' and left keeps the start point.
                If iAlignment = AlignCenter Then
                    LibApi.SetTextAlign(hDC, 6)
                    lFlags = 17
                    lTextX = CInt(lTextX + (lXMax - lXOrg) / 2)
                ElseIf iAlignment = AlignRight Then
                    LibApi.SetTextAlign(hDC, 2)
                    lFlags = 18
                    lTextX = lTextX + lXMax - lXOrg
                Else
                    LibApi.SetTextAlign(hDC, 0)
                    lFlags = 16
                End If
                ' Only multi-line text is drawn in a box, running from the converted text start
                ' point to the bottom-right of the bounding box, with the flags chosen above. A
                ' single line sets lFlags to 0, so ApiText writes at the anchor point instead.
                If iMutliLines > 1 Then
                    oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lBoxX1, lBoxY1)
                    lBoxX2 = lXMax
                    lBoxY2 = lYMax
                Else
                    lFlags = 0
                End If
                ' The fill colour is passed as BackColor and bShowPath is False, so labels get no
                ' stroked outline.
                ApiText(hDC, sCaption, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                LibApi.SetTextAlign(hDC, lOldTextAlign)
                ControlLayout = 1

            Case CyrazoControlType.TextBox

                ' Text boxes use the label rules for lines, alignment and box, but they show sText
                ' and can have an outline.
                ClearControl(hDC, pPoint, lMax, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax)

                ' Outlines are skipped while oProp reports back-bitmap drawing. Otherwise a
                ' highlighted box gets an outline in lPenStyle, and any other box gets a solid
                ' outline only when iBorder is 1. The right and bottom edges are drawn one pixel
                ' inside lXMax and lYMax.
                If Not oProp(mIndex).BackBitmapDrawingOn Then
                    If lStatus = CyrazoControlStatus.Highlighted Then
                        APIRectagle(hDC, lXOrg, lYOrg, lXMax - 1, lYMax - 1, lTextPathColor, 1, lPenStyle)
                    ElseIf iBorder = 1 Then
                        APIRectagle(hDC, lXOrg, lYOrg, lXMax - 1, lYMax - 1, lTextPathColor, 1, 0)
                    End If
                End If

                ' The text event receives the decimals setting together with sText; the text shown
                ' is sText, not the caption.
                If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlText(eType, ParentHandle, Index, sName, sTag, lStatus, iDecimals, sText)

                lTextWidth = lTextWidth / iMutliLines
                lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lTextX, lTextY)
                If bFontBold Then
                    lFontWeight = 800
                Else
                    lFontWeight = 600
                End If
                lFontRotation = CInt(nFontAngle * 10)
                lOldTextAlign = LibApi.GetTextAlign(hDC)
                If iAlignment = AlignCenter Then
                    LibApi.SetTextAlign(hDC, 6)
                    lFlags = 17
                    lTextX = CInt(lTextX + (lXMax - lXOrg) / 2)
                ElseIf iAlignment = AlignRight Then
                    LibApi.SetTextAlign(hDC, 2)
                    lFlags = 18
                    lTextX = lTextX + lXMax - lXOrg
                Else
                    LibApi.SetTextAlign(hDC, 0)
                    lFlags = 16
                End If
                If iMutliLines > 1 Then
                    oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lBoxX1, lBoxY1)
                    lBoxX2 = lXMax
                    lBoxY2 = lYMax
                Else
                    lFlags = 0
                End If
                ApiText(hDC, sText, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                LibApi.SetTextAlign(hDC, lOldTextAlign)
                ControlLayout = 1

            Case CyrazoControlType.ComboBox

                ' When oAvControls.bMyList is set, the combo box is drawn here together with its
                ' own drop-down list. Otherwise the Else branch draws it the same way as a text
                ' box.
                If oAvControls(mIndex).bMyList Then

                    ' While the control is highlighted with its list open, the field, text, arrow
                    ' strip and arrow are left as they are, and only the list below is redrawn.
                    If Not (lStatus = CyrazoControlStatus.Highlighted And bListIsOpen) Then
                        ClearControl(hDC, pPoint, lMax, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax)
                    End If

                    ' lCharDX becomes the box height and serves as the arrow height. The arrow
                    ' strip width lCharHeight is cut to two thirds of the box width when it is
                    ' wider than the box. Example: when printing, lCharHeight is 72, and a 60-wide
                    ' box reduces it to 40.
                    lCharDX = Math.Abs(lYMax - lYOrg)
                    If lCharHeight > Math.Abs(lXMax - lXOrg) Then lCharHeight = CInt(2 / 3 * Math.Abs(lXMax - lXOrg))

                    ' The highlight outline stops short of the arrow strip at lXMax - lCharHeight
                    ' - 1, while the plain border runs the full width.
                    If lStatus = CyrazoControlStatus.Highlighted Then
                        APIRectagle(hDC, lXOrg, lYOrg, lXMax - lCharHeight - 1, lYMax - 1, lTextPathColor, 1, lPenStyle)
                    ElseIf iBorder = 1 Then
                        APIRectagle(hDC, lXOrg, lYOrg, lXMax - 1, lYMax - 1, lTextPathColor, 1, 0)
                    End If

                    ' Both events run before anything is written, the list event receiving the
                    ' whole sList array.
                    If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlText(eType, ParentHandle, Index, sName, sTag, lStatus, iDecimals, sText)
                    If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlList(eType, ParentHandle, Index, sName, sTag, lStatus, sList)

                    lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                    oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lTextX, lTextY)
                    If bFontBold Then
                        lFontWeight = 800
                    Else
                        lFontWeight = 600
                    End If
                    lFontRotation = CInt(nFontAngle * 10)
                    lOldTextAlign = LibApi.GetTextAlign(hDC)
                    ' Same alignment rules as labels, except that centred text uses the flag value
                    ' 22, and a multi-line box starts at the text anchor itself after any shift.
                    If iAlignment = AlignCenter Then
                        LibApi.SetTextAlign(hDC, 6)
                        lFlags = 22
                        lTextX = CInt(lTextX + (lXMax - lXOrg) / 2)
                    ElseIf iAlignment = AlignRight Then
                        LibApi.SetTextAlign(hDC, 2)
                        lFlags = 18
                        lTextX = lTextX + lXMax - lXOrg
                    Else
                        LibApi.SetTextAlign(hDC, 0)
                        lFlags = 16
                    End If
                    If iMutliLines > 1 Then
                        lBoxX1 = lTextX
                        lBoxY1 = lTextY
                        lBoxX2 = lXMax
                        lBoxY2 = lYMax
                    Else
                        lFlags = 0
                    End If

                    ' The polygon clip is replaced by a rectangle from the text anchor to just
                    ' left of the arrow strip, so long text is cut off before the arrow. This clip
                    ' is released again right after the text is written.
                    If lClipRegion <> 0 Then
                        Call DeleteObject(lClipRegion)
                        lClipRegion = 0
                    End If
                    If hDCOld <> 0 Then
                        Call LibApi.RestoreDC(hDC, hDCOld)
                        hDCOld = 0
                    End If
                    hDCOld = LibApi.SaveDC(hDC)
                    lClipRegion = LibApi.CreateRectRgn(lTextX, lTextY, lXMax - lCharHeight - 1, lYMax - 1)
                    Call LibApi.SelectClipRgn(hDC, lClipRegion)

                    If Not (lStatus = CyrazoControlStatus.Highlighted And bListIsOpen) Then
                        ApiText(hDC, sText, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                    End If

                    If lClipRegion <> 0 Then
                        Call DeleteObject(lClipRegion)
                        lClipRegion = 0
                    End If
                    If hDCOld <> 0 Then
                        Call LibApi.RestoreDC(hDC, hDCOld)
                        hDCOld = 0
                    End If

                    ' lDx..lXMax is the arrow strip. lArrowOffset is the strip's distance from the
                    ' left edge, and it is reused to place the scroll arrows inside the list rows.
                    lDx = lXMax - lCharHeight
                    lArrowOffset = lDx - lXOrg
                    lDy = lYOrg

                    ' A press on a closed list paints the strip in lStartBackColor with an
                    ' lEndBackColor arrow, then calls DELAYTIME(0.15). In other cases the two
                    ' colours swap roles. Neither is drawn while the list is open and the control
                    ' highlighted.
                    If lStatus = CyrazoControlStatus.Pressed And Not bListIsOpen Then
                        FillGradientObject(hDC, lStartBackColor, lStartBackColor, lDx, lDy, lXMax, lYMax, 0, bEnable, SRCCOPY, mIndex)
                    ElseIf Not (lStatus = CyrazoControlStatus.Highlighted And bListIsOpen) Then
                        FillGradientObject(hDC, lEndBackColor, lEndBackColor, lDx, lDy, lXMax, lYMax, 0, bEnable, SRCCOPY, mIndex)
                    End If

                    If lStatus = CyrazoControlStatus.Pressed And Not bListIsOpen Then
                        If Not bListIsOpen Then
                            lArrowType = 0
                        Else
                            lArrowType = 1
                        End If
                        ApiArrow(hDC, lArrowType, lEndBackColor, lDx, lDy, lXMax, lYMax, 0, bEnable, lCharHeight, lCharDX, SRCCOPY, mIndex)
                        DELAYTIME(0.15)
                    ElseIf Not (lStatus = CyrazoControlStatus.Highlighted And bListIsOpen) Then
                        If Not bListIsOpen Then
                            lArrowType = 0
                        Else
                            lArrowType = 1
                        End If
                        ApiArrow(hDC, lArrowType, lStartBackColor, lDx, lDy, lXMax, lYMax, 0, bEnable, lCharHeight, lCharDX, SRCCOPY, mIndex)
                    End If

                    LibApi.SetTextAlign(hDC, lOldTextAlign)

                    ' The visible row count is the line count capped by the list size from
                    ' LibGen.UboundStrX. A ListFirstLine of 0 is read as 1, and rows are taken
                    ' from sList starting at index ListFirstLine. Example: 5 items with
                    ' iMutliLines 3 and ListFirstLine 1 show sList(1) to sList(3).
                    lListCount = LibGen.UboundStrX(sList)
                    If lMaxLength > lListCount Then lMaxLength = lListCount
                    If ListFirstLine = 0 Then ListFirstLine = 1

                    ' When the target is oBmpScreen's memory DC, the list and the rest of this
                    ' branch are drawn on its hdc instead. hDC is ByVal, so the caller's handle is
                    ' unchanged.
                    If hDC = oBmpScreen(mIndex).MemDC Then hDC = oBmpScreen(mIndex).hdc

                    ' A press toggles the list. Pressing an open list calls KillOpenList when
                    ' RedrawBackofftheOpenList returns True, and clears bListIsOpen in either
                    ' case. Pressing a closed list registers its area with SetOpenList and sets
                    ' bListIsOpen.
                    If lStatus = CyrazoControlStatus.Pressed Then
                        If bListIsOpen Then
                            If oAvControls(mIndex).RedrawBackofftheOpenList() Then oAvControls(mIndex).KillOpenList(ParentHandle, Index)
                            bListIsOpen = False
                        Else
                            ReDim xPoint(4)
                            ReDim yPoint(4)
                            ' The list area is computed in the world coordinates of
                            ' lpPointX/lpPointY, shifted by the aValue offsets. Points 1 and 2 lie
                            ' on nYMin, and points 3 and 4 lie at nYMax - (rows+1)*height, which
                            ' equals nYMin - rows*height. Example: nYMin 10, nYMax 14 and 3 rows
                            ' give 14 - 16 = -2. Index 0 of both arrays is left unset.
                            oMath(mIndex).VerticesBorder(lpPointX, lpPointY, nXMin, nYMin, nXMax, nYMax)
                            nXMin = nXMin + nDefaultLeft
                            nYMin = nYMin + nDefaultTop
                            nXMax = nXMax + nDefaultLeft
                            nYMax = nYMax + nDefaultTop
                            xPoint(1) = nXMin
                            yPoint(1) = nYMin
                            xPoint(2) = nXMax
                            yPoint(2) = nYMin
                            xPoint(3) = nXMax
                            yPoint(3) = nYMax - (lMaxLength + 1) * (nYMax - nYMin)
                            xPoint(4) = nXMin
                            yPoint(4) = nYMax - (lMaxLength + 1) * (nYMax - nYMin)
                            bListIsOpen = True
                            oAvControls(mIndex).SetOpenList(xPoint, yPoint, ParentHandle, Index)
                        End If
                    End If

                    ' The open list is drawn in device units directly below the box: it is
                    ' lXOrg..lXMax wide and rows times the box height tall, starting at lYMax.
                    If bListIsOpen Then
                        lListWidth = lXMax - lXOrg
                        lListHeight = lMaxLength * (lYMax - lYOrg)

                        ' The list is built in an off-screen bitmap one pixel larger each way and
                        ' copied to the DC in one BitBlt. If the memory DC or bitmap cannot be
                        ' made, the list is drawn straight onto hDC instead. lDx and lDy convert
                        ' device positions into positions in whichever DC is used: 0 for hDC, and
                        ' -lXOrg and -lYMax for the bitmap.
                        hDCMem = LibApi.CreateCompatibleDC(hDC)
                        If hDCMem <> 0 Then hBMP = LibApi.CreateDIBSectionBitmap(hDCMem, lListWidth + 1, lListHeight + 1)
                        If hBMP = 0 Then
                            If hDCMem <> 0 Then LibApi.DeleteDC(hDCMem)
                            hDCMem = 0
                        End If
                        If hBMP <> 0 And hDCMem <> 0 Then hBMPOld = SelectObject(hDCMem, hBMP)

                        If hDCMem = 0 Then
                            hDCMem = hDC
                            lDx = 0
                            lDy = 0
                        Else
                            lDx = -lXOrg
                            lDy = -lYMax
                        End If

                        ' The bitmap starts as a copy of what lies under the list, and is then
                        ' cleared with BackColor and outlined.
                        If hDCMem <> hDC Then LibApi.BitBlt(hDCMem, 0, 0, lListWidth, lListHeight, hDC, lXOrg, lYMax, SRCCOPY)

                        ApiClearRect(hDCMem, BackColor, lDx + lXOrg, lDy + lYMax, lDx + lXOrg + lListWidth, lDy + lYMax + lListHeight)
                        APIRectagle(hDCMem, lDx + lXOrg, lDy + lYMax, lDx + lXMax - 1, lDy + lYMax + lMaxLength * (lYMax - lYOrg) - 1, lTextPathColor, 1, 0)

                        If hDCMem <> hDC Then
                            ' Row drawing in the bitmap is clipped to the list rectangle inside
                            ' its outline. The saved state and region are released before the
                            ' bitmap is copied back.
                            lMemSavedDC = LibApi.SaveDC(hDCMem)
                            lListClipRegion = LibApi.CreateRectRgn(lDx + lXOrg, lDy + lYMax, lDx + lXMax - 1, lDy + lYMax + lMaxLength * (lYMax - lYOrg) - 1)
                            Call LibApi.SelectClipRgn(hDCMem, lListClipRegion)
                        End If

                        ' ListCurrentLine is reset to -1 and then set to the row under the mouse,
                        ' if any, using oAvControls' client coordinates. With h the box height,
                        ' row i covers lYMax + (i-1)*h up to but not including lYMax + i*h.
                        ' Example: lYMax 100, h 20 and a mouse y of 125 hit row 2.
                        ListCurrentLine = -1
                        lMouseX = oAvControls(mIndex).ClientX
                        lMouseY = oAvControls(mIndex).ClientY
                        lFlags = 0

                        For lI = 1 To lMaxLength
                            lHitLine = 0
                            If lMouseX >= lXOrg And lMouseX <= lXMax Then
                                If lMouseY >= lYMax + (lI - 1) * (lYMax - lYOrg) And lMouseY < lYMax + lI * (lYMax - lYOrg) Then
                                    lHitLine = lI
                                End If
                            End If

                            ' The hit row is filled with lEndBackColor, inset 2 pixels at the
                            ' left, right and top, and outlined in lTextPathColor. Every row's
                            ' text is written 2 pixels below the row top, at lTextX shifted by
                            ' lDx.
                            If lHitLine <> 0 Then
                                FillGradientObject(hDCMem, lEndBackColor, lEndBackColor, lDx + lXOrg + 2, lDy + lYMax + (lI - 1) * (lYMax - lYOrg) + 2, lDx + lXMax - 2, lDy + lYMax + lI * (lYMax - lYOrg), 0, bEnable, SRCCOPY, mIndex)
                                ApiText(hDCMem, sList(lI + ListFirstLine - 1), sFontName, lDx + lTextX, lDy + lYMax + (lI - 1) * (lYMax - lYOrg) + 2, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                                APIRectagle(hDCMem, lDx + lXOrg + 2, lDy + lYMax + (lI - 1) * (lYMax - lYOrg) + 2, lDx + lXMax - 2, lDy + lYMax + lI * (lYMax - lYOrg), lTextPathColor, 1, 0)
                                ListCurrentLine = lHitLine
                            Else
                                ApiText(hDCMem, sList(lI + ListFirstLine - 1), sFontName, lDx + lTextX, lDy + lYMax + (lI - 1) * (lYMax - lYOrg) + 2, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                            End If

                            ' When there are more items than rows, the first row gets an arrow of
                            ' type 1 (pointing up) and the last row an arrow of type 0 (pointing
                            ' down), both placed at the arrow strip's offset.
                            If lListCount > lMaxLength Then
                                If lI = 1 Then
                                    lArrowType = 1
                                    ApiArrow(hDCMem, lArrowType, lEndBackColor, lDx + lXOrg + lArrowOffset, lDy + lYMax + (lI - 1) * (lYMax - lYOrg) + 2, lDx + lXMax - 2, lDy + lYMax + lI * (lYMax - lYOrg), 0, bEnable, lCharHeight, lCharDX, SRCCOPY, mIndex)
                                ElseIf lI = lMaxLength Then
                                    lArrowType = 0
                                    ApiArrow(hDCMem, lArrowType, lEndBackColor, lDx + lXOrg + lArrowOffset, lDy + lYMax + (lI - 1) * (lYMax - lYOrg) + 2, lDx + lXMax - 2, lDy + lYMax + lI * (lYMax - lYOrg), 0, bEnable, lCharHeight, lCharDX, SRCCOPY, mIndex)
                                End If
                            End If
                        Next lI

                        ' The bitmap is copied back below the box. The DC's original bitmap is
                        ' then reselected before the list bitmap and the memory DC are deleted.
                        If hDCMem <> hDC Then
                            If lListClipRegion <> 0 Then
                                Call DeleteObject(lListClipRegion)
                                lListClipRegion = 0
                            End If
                            If lMemSavedDC <> 0 Then
                                Call LibApi.RestoreDC(hDCMem, lMemSavedDC)
                                lMemSavedDC = 0
                            End If
                            LibApi.BitBlt(hDC, lXOrg, lYMax, lListWidth, lListHeight, hDCMem, 0, 0, SRCCOPY)
                            Call SelectObject(hDCMem, hBMPOld)
                            Call DeleteObject(hBMP)
                            Call LibApi.DeleteDC(hDCMem)
                        End If
                    End If

                    ControlLayout = 1

                Else

                    ' Without bMyList the combo box is drawn exactly like a text box: a cleared
                    ' field, an optional outline and sText.
                    ClearControl(hDC, pPoint, lMax, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax)

                    If Not oProp(mIndex).BackBitmapDrawingOn Then
                        If lStatus = CyrazoControlStatus.Highlighted Then
                            APIRectagle(hDC, lXOrg, lYOrg, lXMax - 1, lYMax - 1, lTextPathColor, 1, lPenStyle)
                        ElseIf iBorder = 1 Then
                            APIRectagle(hDC, lXOrg, lYOrg, lXMax - 1, lYMax - 1, lTextPathColor, 1, 0)
                        End If
                    End If

                    If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlText(eType, ParentHandle, Index, sName, sTag, lStatus, iDecimals, sText)

                    lTextWidth = lTextWidth / iMutliLines
                    lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                    oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lTextX, lTextY)
                    If bFontBold Then
                        lFontWeight = 800
                    Else
                        lFontWeight = 600
                    End If
                    lFontRotation = CInt(nFontAngle * 10)
                    lOldTextAlign = LibApi.GetTextAlign(hDC)
                    If iAlignment = AlignCenter Then
                        LibApi.SetTextAlign(hDC, 6)
                        lFlags = 17
                        lTextX = CInt(lTextX + (lXMax - lXOrg) / 2)
                    ElseIf iAlignment = AlignRight Then
                        LibApi.SetTextAlign(hDC, 2)
                        lFlags = 18
                        lTextX = lTextX + lXMax - lXOrg
                    Else
                        LibApi.SetTextAlign(hDC, 0)
                        lFlags = 16
                    End If
                    If iMutliLines > 1 Then
                        oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lBoxX1, lBoxY1)
                        lBoxX2 = lXMax
                        lBoxY2 = lYMax
                    Else
                        lFlags = 0
                    End If
                    ApiText(hDC, sText, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                    LibApi.SetTextAlign(hDC, lOldTextAlign)
                    ControlLayout = 1

                End If

            Case CyrazoControlType.CheckBox, CyrazoControlType.CheckOption

                ClearControl(hDC, pPoint, lMax, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax)

                ' For these types the caption event carries sText, which is the item
                ' GetControlPattern writes as Text. The value event works on the local nValue, and
                ' any nonzero value counts as checked.
                If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlCaption(eType, ParentHandle, Index, sName, sTag, lStatus, sText)
                If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlValue(eType, ParentHandle, Index, sName, sTag, lStatus, nValue)

                If nValue <> 0 Then
                    iValue = 1
                Else
                    iValue = 0
                End If

                ' The mark size lCharWidth drops to 4 below the font height when it is larger than
                ' the font height, with a minimum of 2. Example: a font height of 12 against 14
                ' gives 8; a font height of 4 gives 0, which then becomes 2.
                lFontHeight = CInt(CtrlUnitsY(lTextWidth, mIndex) * nFontScale)
                If lCharWidth > lFontHeight Then lCharWidth = lFontHeight - 4
                If lCharWidth <= 0 Then lCharWidth = 2

                oModSxd(mIndex).SxdLngPoint(TextX1, TextY1, lTextX, lTextY)
                If bFontBold Then
                    lFontWeight = 800
                Else
                    lFontWeight = 600
                End If

                If iAlignment = AlignLeft Then iAlignment = AlignLeft

                ' Right alignment moves the mark to the right edge, lCharWidth + 2 inside lXMax;
                ' left alignment keeps it at the text anchor.
                If iAlignment = AlignLeft Then
                    lDx = 0
                    lDy = 0
                ElseIf iAlignment = AlignRight Then
                    lDx = lXMax - lXOrg - lCharWidth - 2
                    lDy = 0
                End If

                ' A check box is a square lCharWidth wide, centred vertically on half the font
                ' height. An option button is a circle of radius lCharWidth/2 filled with
                ' lStartBackColor, and it sets lLines to 3 so that its checked mark is drawn as a
                ' dot.
                If eType = CyrazoControlType.CheckBox Then
                    APIRectagle(hDC, lDx + lTextX + 1, CInt(lDy + lTextY + lFontHeight / 2 - lCharWidth / 2), lDx + lTextX + lCharWidth + 1, CInt(lDy + lTextY + lFontHeight / 2 + lCharWidth - lCharWidth / 2), lTextPathColor, 2, 0)
                ElseIf eType = CyrazoControlType.CheckOption Then
                    lLines = 3
                    lCenterX = CInt(lDx + lTextX + lCharWidth / 2)
                    lCenterY = CInt(lDy + lTextY + lFontHeight / 2)
                    lRadiusX = CInt(lCharWidth / 2)
                    lRadiusY = lRadiusX
                    ApiEllipseSolid(hDC, lCenterX, lCenterY, lRadiusX, lRadiusY, lStartBackColor, lTextPathColor, 2, 0)
                End If

                ' Checked marks. For lLines 2, two crossing diagonals are drawn in a box 4 pixels
                ' smaller, and lCharWidth is restored afterwards because the highlight and text
                ' positions below still use it. For lLines 3, a solid dot with a radius of a
                ' quarter of the mark width is drawn. Example: lCharWidth 12 makes the diagonals
                ' run from x+3 to x+9 and gives a dot radius of 3.
                If iValue = 1 Then
                    If lLines = 1 Then
                        APILine(hDC, lDx + lTextX + 1, CInt(lDy + lTextY + lFontHeight / 2 - lCharWidth / 5), CInt(lDx + lTextX + lCharWidth / 2), CInt(lDy + lTextY + lFontHeight / 2 + lCharWidth - lCharWidth / 2), lTextPathColor, 2, 0)
                        APILine(hDC, CInt(lDx + lTextX + lCharWidth / 2), CInt(lDy + lTextY + lFontHeight / 2 + lCharWidth - lCharWidth / 2), lDx + lTextX + lCharWidth - 1, CInt(lDy + lTextY + lFontHeight / 2 - lCharWidth / 2), lTextPathColor, 2, 0)
                    ElseIf lLines = 2 Then
                        lCharWidth = lCharWidth - 4
                        APILine(hDC, lDx + lTextX + 3, CInt(lDy + lTextY + lFontHeight / 2 - lCharWidth / 2), lDx + lTextX + lCharWidth + 1, CInt(lDy + lTextY + lFontHeight / 2 + lCharWidth - lCharWidth / 2 - 1), lTextPathColor, 2, 0)
                        APILine(hDC, lDx + lTextX + 3, CInt(lDy + lTextY + lFontHeight / 2 + lCharWidth - lCharWidth / 2 - 1), lDx + lTextX + lCharWidth + 1, CInt(lDy + lTextY + lFontHeight / 2 - lCharWidth / 2), lTextPathColor, 2, 0)
                        lCharWidth = lCharWidth + 4
                    ElseIf lLines = 3 Then
                        lRadiusX = CInt(lCharWidth / 4)
                        lRadiusY = lRadiusX
                        ApiEllipseSolid(hDC, lCenterX, lCenterY, lRadiusX, lRadiusY, lTextPathColor, lTextPathColor, 1, 0)
                    End If
                End If

                lFontRotation = CInt(nFontAngle * 10)

                ' The text sits past twice the mark width. Left-aligned text runs from lTextX +
                ' 2*lCharWidth + 1 to the right edge; right-aligned text runs from lTextX to lXMax
                ' - 2*lCharWidth - 2. The highlight outline and the text clip rectangle use the
                ' same bounds.
                If lStatus = CyrazoControlStatus.Highlighted Then
                    If iAlignment = AlignLeft Then
                        APIRectagle(hDC, lTextX + 2 * lCharWidth + 1, lTextY, lXMax - 1, lYMax - 1, lTextPathColor, 1, lPenStyle)
                    ElseIf iAlignment = AlignRight Then
                        APIRectagle(hDC, lTextX, lTextY, lXMax - 2 * lCharWidth - 2, lYMax - 1, lTextPathColor, 1, lPenStyle)
                    End If
                End If

                ' The polygon clip is replaced by the text rectangle, so long text is cut off
                ' where the mark area begins.
                If lClipRegion <> 0 Then
                    Call DeleteObject(lClipRegion)
                    lClipRegion = 0
                End If
                If hDCOld <> 0 Then
                    Call LibApi.RestoreDC(hDC, hDCOld)
                    hDCOld = 0
                End If
                hDCOld = LibApi.SaveDC(hDC)
                If iAlignment = AlignLeft Then
                    lClipRegion = LibApi.CreateRectRgn(lTextX + 2 * lCharWidth + 1, lTextY, lXMax - 1, lYMax - 1)
                ElseIf iAlignment = AlignRight Then
                    lClipRegion = LibApi.CreateRectRgn(lTextX, lTextY, lXMax - 2 * lCharWidth - 2, lYMax - 1)
                End If
                Call LibApi.SelectClipRgn(hDC, lClipRegion)

                If iAlignment = AlignLeft Then
                    ApiText(hDC, sText, sFontName, lTextX + 2 * lCharWidth + 1, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                ElseIf iAlignment = AlignRight Then
                    ApiText(hDC, sText, sFontName, lTextX, lTextY, lFontHeight, lFontRotation, lFontWeight, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, lTextFillColor, lTextPathColor, bIsSelected, lBoxX1, lBoxY1, lBoxX2, lBoxY2, lTextFillColor, False, lFlags, mIndex)
                End If

                ControlLayout = 1

            Case CyrazoControlType.PictureBox

                ' Picture selection, fallback, write-back and caching follow the button rules
                ' above. Without a usable file, the box is filled flat with lStartBackColor.
                If Not bEnable Then lStatus = CyrazoControlStatus.Disabled

                sOldFile = sFile
                If lStatus = CyrazoControlStatus.Normal Then
                    sFile = sPicture
                ElseIf lStatus = CyrazoControlStatus.Pressed Then
                    sFile = sDownPicture
                ElseIf lStatus = CyrazoControlStatus.Highlighted Then
                    sFile = sHighlightedPicture
                ElseIf lStatus = CyrazoControlStatus.Disabled Then
                    sFile = sDisablePicture
                End If
                If Len(sFile) = 0 And lStatus <> CyrazoControlStatus.Normal And Len(sPicture) <> 0 Then sFile = sPicture

                If Not bGetDefaults Then oModEvents(mIndex).RaiseEventCyrazoControlPictureFile(eType, ParentHandle, Index, sName, sTag, lStatus, sFile)

                If Not LibFileIO.IsFile(sFile) Then sFile = Nothing

                If sOldFile <> sFile Then
                    If lStatus = CyrazoControlStatus.Normal Then
                        sPicture = sFile
                    ElseIf lStatus = CyrazoControlStatus.Pressed Then
                        sDownPicture = sFile
                    ElseIf lStatus = CyrazoControlStatus.Highlighted Then
                        sHighlightedPicture = sFile
                    ElseIf lStatus = CyrazoControlStatus.Disabled Then
                        sDisablePicture = sFile
                    End If
                End If

                If LibFileIO.IsFile(sFile) Then
                    sTmpName = sFile
                    LibGen.AllagiCha(sTmpName, ".", "_")
                    LibGen.AllagiCha(sTmpName, ":", "_")
                    LibGen.AllagiCha(sTmpName, "\", "_")
                    sWorkDir = oDim(mIndex).sWorkDir
                    sFileDes = sWorkDir & "~" & sTmpName & ".TMP"
                    If Not LibFileIO.IsFile(sFileDes) Then Call IncludePictureFile(sFile, sFileDes, nMapMode, mIndex)

                    If LibFileIO.IsFile(sFileDes) Then
                        If LibMemory.InputAllFileBytes(sFileDes, sahBMP) Then
                            If LibMetafile.IsAVIHeader(sahBMP) Then
                                If oModSxd(mIndex).fActionInProgress() Then
                                    ControlLayout = 1
                                Else
                                    ControlLayout = oBmpScreen(mIndex).oBMPGraph.PlayByteAVI(hDC, lXOrg, lYOrg, lXMax, lYMax, Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), sahBMP, 8, lMax + 1, bPlayAnimation, bIsCursorActive, oCyrazo(mIndex).hwnd)
                                End If
                            Else
                                ControlLayout = CInt(PlayByteMetafileX(hDC, lXOrg, lYOrg, lXMax, lYMax, Math.Abs(lXMax - lXOrg), Math.Abs(lYMax - lYOrg), sahBMP, 8, lMax + 1, pPoint, bPlayAnimation, bIsCursorActive, mIndex, nOpacity, False))
                            End If
                        Else
                            ControlLayout = LibApi.Polygon(hDC, pPoint(0), lMax)
                        End If
                    Else
                        ControlLayout = LibApi.Polygon(hDC, pPoint(0), lMax)
                    End If
                Else
                    ' Passing the same colour twice to FillGradientObject gives a flat fill, or a
                    ' hatched one when the control is disabled.
                    FillGradientObject(hDC, lStartBackColor, lStartBackColor, lXOrg, lYOrg, lXMax, lYMax, 0, bEnable, SRCCOPY, mIndex)
                    ControlLayout = 1
                End If

                ' A highlighted picture box gets an outline in lPenStyle drawn over the picture.
                If lStatus = CyrazoControlStatus.Highlighted Then
                    APIRectagle(hDC, lXOrg, lYOrg, lXMax - 1, lYMax - 1, lTextPathColor, 1, lPenStyle)
                End If

            Case CyrazoControlType.Form

                ' Forms are painted only in the Normal status; in any other status the result
                ' stays 0.
                If lStatus = CyrazoControlStatus.Normal Then
                    ControlLayout = ApiForm(hDC, lXOrg, lYOrg, lXMax - lXOrg, lYMax - lYOrg, lStartBackColor, lEndBackColor, nOpacity, bEnable, mIndex)
                End If

            Case Else

                ' Any other type draws the polygon with the pen and brush currently selected in
                ' the DC.
                ControlLayout = LibApi.Polygon(hDC, pPoint(0), lMax)

        End Select

        ' Releases whichever clip region and saved DC are still held. Branches that released them
        ' earlier set the handles to 0, so nothing is freed twice.
        If lClipRegion <> 0 Then
            Call DeleteObject(lClipRegion)
            lClipRegion = 0
        End If
        If hDCOld <> 0 Then
            Call LibApi.RestoreDC(hDC, hDCOld)
            hDCOld = 0
        End If

    End Function

    ''' <summary>
    ''' Measures a picture file in millimetres. AVI files are measured by their frame size from
    ''' AVISize, .ICO files through Icon, and other files by loading them into a FrmImageX picture
    ''' box. Pixel counts are divided by the picture box's DPI and multiplied by 25.4. Example: 192
    ''' pixels at 96 DPI give 50.8 mm. Returns True on success, and the code after the label runs on
    ''' both success and error to free the image and the form.
    ''' </summary>
    Private Function GetPictureSizeMM(ByRef sPictureFile As String, ByRef sWidth As Single, ByRef sHeight As Single) As Boolean

        Dim lAviWidth, lAviHeight As Integer

        On Error GoTo GetPictureSizeErr

        ' A missing file returns False and leaves both sizes unchanged.
        If Not LibFileIO.IsFile(sPictureFile) Then Exit Function

        Dim frm As New FrmImageX
        Dim mgraph As Graphics

        ' For AVI files a blank bitmap of the frame size is assigned, so the DPI conversion below
        ' measures it like any other image.
        If AVISize(sPictureFile, lAviWidth, lAviHeight) Then
            frm.Picture1.Width = lAviWidth
            frm.Picture1.Height = lAviHeight
            frm.Picture1.Image = New Bitmap(lAviWidth, lAviHeight)
        Else
            frm.Picture1.SizeMode = PictureBoxSizeMode.AutoSize
            If IO.Path.GetExtension(sPictureFile).ToUpper() = ".ICO" Then
                Dim oIcon As New Icon(sPictureFile)
                frm.Picture1.Image = oIcon.ToBitmap()
                oIcon.Dispose()
            Else
                frm.Picture1.Load(sPictureFile)
            End If
        End If

        mgraph = frm.Picture1.CreateGraphics()
        sWidth = frm.Picture1.Image.Width / mgraph.DpiX * 25.4F
        sHeight = frm.Picture1.Image.Height / mgraph.DpiY * 25.4F
        mgraph.Dispose()

        GetPictureSizeMM = True

GetPictureSizeErr:
        Console.WriteLine(Err.Description)
        If Not (frm.Picture1.Image Is Nothing) Then frm.Picture1.Image.Dispose()
        frm.Dispose()

    End Function

    ''' <summary>
    ''' Fills a triangle inside the box (xOrg,yOrg)-(xMax,yMax) with lColor. For type 0 the base
    ''' lies a third of lComboHeight below yOrg and the tip a third above yMax, so the triangle
    ''' points down; type 1 is the mirror image and points up. The tip is lComboWidth/2 right of
    ''' xOrg, and the base runs from xOrg to xMax - 2. Example: yOrg 0, yMax 30 and lComboHeight 30
    ''' put the base at y 10 and the tip at y 20. The function's result is never set.
    ''' </summary>
    Public Function ApiArrow(ByRef hDC As Integer, ByRef lArrowType As Integer, ByRef lColor As Integer, ByRef xOrg As Integer, ByRef yOrg As Integer, ByRef xMax As Integer, ByRef yMax As Integer, ByVal TextAngle As Single, ByRef bEnable As Boolean, ByRef lComboWidth As Integer, ByRef lComboHeight As Integer, ByRef dwRop As Integer, ByRef mIndex As Integer) As Object

        Dim hRgn, hSavedDC As Integer
        Dim pArrow(2) As modUpgradeFunctions.POINTAPI

        If lArrowType = 0 Then
            pArrow(0).X = xOrg
            pArrow(0).Y = CInt(yOrg + 1 * lComboHeight / 3)
            pArrow(1).X = CInt(xOrg + lComboWidth / 2)
            pArrow(1).Y = CInt(yMax - 1 * lComboHeight / 3)
            pArrow(2).X = xMax - 2
            pArrow(2).Y = CInt(yOrg + 1 * lComboHeight / 3)
        ElseIf lArrowType = 1 Then
            pArrow(0).X = xOrg
            pArrow(0).Y = CInt(yOrg + 2 * lComboHeight / 3)
            pArrow(1).X = CInt(xOrg + lComboWidth / 2)
            pArrow(1).Y = CInt(yOrg + 1 * lComboHeight / 3)
            pArrow(2).X = xMax - 2
            pArrow(2).Y = CInt(yOrg + 2 * lComboHeight / 3)
        End If

        ' The triangle is drawn by clipping to a triangular region and then filling the whole box
        ' with one colour through FillGradientObject, which gives a flat fill, or a hatched one
        ' when disabled. The DC state is restored afterwards.
        hSavedDC = LibApi.SaveDC(hDC)
        hRgn = LibApi.CreatePolygonRgn(pArrow(0), 3, 2)
        Call LibApi.SelectClipRgn(hDC, hRgn)

        FillGradientObject(hDC, lColor, lColor, xOrg, yOrg, xMax, yMax, TextAngle, bEnable, dwRop, mIndex)

        If hRgn <> 0 Then
            Call DeleteObject(hRgn)
            hRgn = 0
        End If
        If hSavedDC <> 0 Then
            Call LibApi.RestoreDC(hDC, hSavedDC)
            hSavedDC = 0
        End If

    End Function

    ''' <summary>
    ''' Paints a form background lWidth by lHeight at (X,Y). A two-half gradient from
    ''' lStartBackColor to lEndBackColor and back (flat when the two colours are equal) is drawn
    ''' off-screen. The area already on hDC is blended over it at the given opacity, and the result
    ''' is copied back. Returns the final BitBlt result, or 0 when any memory DC or bitmap cannot be
    ''' created.
    ''' </summary>
    Public Function ApiForm(ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer, ByVal lStartBackColor As Integer, ByVal lEndBackColor As Integer, ByVal OpacityPercent As Single, ByRef bEnable As Boolean, ByVal mIndex As Integer) As Integer

        Dim hDCMem, hBMP, hBMPOld As Integer
        Dim hDCBack, hBMPBack, hBMPOldBack As Integer

        hDCMem = LibApi.CreateCompatibleDC(hDC)
        If hDCMem <> 0 Then
            hBMP = LibApi.CreateDIBSectionBitmap(hDCMem, lWidth + 1, lHeight + 1)
            If hBMP <> 0 Then
                hBMPOld = SelectObject(hDCMem, hBMP)

                hDCBack = LibApi.CreateCompatibleDC(hDC)
                If hDCBack <> 0 Then
                    hBMPBack = LibApi.CreateDIBSectionBitmap(hDCBack, lWidth + 1, lHeight + 1)
                    If hBMPBack <> 0 Then
                        hBMPOldBack = SelectObject(hDCBack, hBMPBack)

                        ' hDCBack keeps a copy of what is under the form before anything is
                        ' painted.
                        LibApi.BitBlt(hDCBack, 0, 0, lWidth, lHeight, hDC, X, Y, SRCCOPY)

                        If lStartBackColor <> lEndBackColor Then
                            FillGradientObject(hDCMem, lStartBackColor, lEndBackColor, 0, 0, lWidth, CInt(lHeight / 2), 0, bEnable, SRCCOPY, mIndex)
                            FillGradientObject(hDCMem, lEndBackColor, lStartBackColor, 0, CInt(lHeight / 2), lWidth, lHeight, 0, bEnable, SRCCOPY, mIndex)
                        Else
                            FillGradientObject(hDCMem, lStartBackColor, lStartBackColor, 0, 0, lWidth, lHeight, 0, bEnable, SRCCOPY, mIndex)
                        End If

                        ' Opacity is clamped to at most 100, and 0 is raised to 10. The alpha
                        ' CInt(percent/100*255), multiplied by &H10000, lands in the third byte of
                        ' the packed blend argument, where the Win32 BLENDFUNCTION layout holds
                        ' the constant source alpha. Example: 40 gives 102. The saved background
                        ' is the blend source, so at 100 it covers the gradient completely.
                        If OpacityPercent > 100 Then OpacityPercent = 100
                        If OpacityPercent = 0 Then OpacityPercent = 10

                        If OpacityPercent <> 0 Then
                            LibApi.AlphaBlend(hDCMem, 0, 0, lWidth, lHeight, hDCBack, 0, 0, lWidth, lHeight, CInt(OpacityPercent / 100 * 255) * &H10000)
                        Else
                            LibApi.BitBlt(hDCMem, 0, 0, lWidth, lHeight, hDCBack, 0, 0, SRCCOPY)
                        End If

                        ApiForm = LibApi.BitBlt(hDC, X, Y, lWidth, lHeight, hDCMem, 0, 0, SRCCOPY)

                        ' Each memory DC gets its original bitmap back before its own bitmap and
                        ' the DC are deleted.
                        Call SelectObject(hDCMem, hBMPOld)
                        Call DeleteObject(hBMP)
                        Call LibApi.DeleteDC(hDCMem)
                        Call SelectObject(hDCBack, hBMPOldBack)
                        Call DeleteObject(hBMPBack)
                        Call LibApi.DeleteDC(hDCBack)
                    End If
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Fills the rectangle with a solid brush of lBackColor, reselects the previous brush and
    ''' deletes the new one. Used to blank the combo list area.
    ''' </summary>
    Private Sub ApiClearRect(ByRef hDC As Integer, ByRef lBackColor As Integer, ByRef xMin As Integer, ByRef yMin As Integer, ByRef xMax As Integer, ByRef yMax As Integer)

        Dim rc As Win.RECT
        Dim hBrush As Integer
        Dim hOldBrush As Integer

        hBrush = CreateSolidBrush(lBackColor)
        hOldBrush = SelectObject(hDC, hBrush)
        rc.Top = yMin
        rc.Left = xMin
        rc.Right = xMax
        rc.Bottom = yMax
        Call LibApi.FillRect(hDC, rc, hBrush)
        Call SelectObject(hDC, hOldBrush)
        Call DeleteObject(hBrush)

    End Sub

    ''' <summary>
    ''' Fills the polygon's bounding rectangle with lBackColor while clipped to the polygon, so only
    ''' the polygon interior is painted. The DC state, including the caller's own clip, is restored
    ''' afterwards.
    ''' </summary>
    Private Sub ClearControl(ByRef hDC As Integer, ByRef pPoint() As modUpgradeFunctions.POINTAPI, ByRef lMax As Integer, ByRef lBackColor As Integer, ByRef xMin As Integer, ByRef yMin As Integer, ByRef xMax As Integer, ByRef yMax As Integer)

        Dim rc As Win.RECT
        Dim hRgn, hR As Integer
        Dim hBrush As Integer
        Dim hOldBrush As Integer

        hRgn = LibApi.CreatePolygonRgn(pPoint(0), lMax, 2)
        hR = LibApi.SaveDC(hDC)
        Call LibApi.SelectClipRgn(hDC, hRgn)

        hBrush = CreateSolidBrush(lBackColor)
        hOldBrush = SelectObject(hDC, hBrush)
        rc.Top = yMin
        rc.Left = xMin
        rc.Right = xMax
        rc.Bottom = yMax
        Call LibApi.FillRect(hDC, rc, hBrush)
        Call SelectObject(hDC, hOldBrush)
        Call DeleteObject(hBrush)

        Call DeleteObject(hRgn)
        Call LibApi.RestoreDC(hDC, hR)

    End Sub

    ''' <summary>
    ''' Builds the cache file sTmpBmpFile for a picture. AVI and WMF files are copied unchanged
    ''' after any old cache file is deleted. Other images are loaded into a FrmImageX picture box
    ''' and written at full size through LibMetafile.SavePictureToWMF2 with nMapMode. Returns True
    ''' when the copy exists or the save reports success.
    ''' </summary>
    Private Function IncludePictureFile(ByRef sBmpFile As String, ByRef sTmpBmpFile As String, ByRef nMapMode As Integer, ByRef mIndex As Integer) As Boolean
        On Error GoTo IncludePictureErr
        Dim frm As New FrmImageX
        Dim mgraph As Graphics

        If LibMetafile.IsAVIFile(sBmpFile) = True Then
            Call LibFileIO.DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = LibFileIO.IsFile(sTmpBmpFile)

        ElseIf LibMetafile.IsWMFFile(sBmpFile) = True Then
            Call LibFileIO.DeleteFile(sTmpBmpFile)
            FileCopy(sBmpFile, sTmpBmpFile)
            IncludePictureFile = LibFileIO.IsFile(sTmpBmpFile)
        Else

            ' If the picture box cannot load the file, modUpgradeFunctions.LoadImageFromFile is
            ' tried instead, and normal error handling resumes.
            On Error Resume Next
            frm.Picture1.Load(sBmpFile)
            mgraph = Graphics.FromImage(frm.Picture1.Image)

            If Err.Number <> 0 Then
                Call modUpgradeFunctions.LoadImageFromFile(sBmpFile, frm.Picture1.Image)
                mgraph = Graphics.FromImage(frm.Picture1.Image)
                Err.Clear()
                On Error GoTo IncludePictureErr
            End If

            ' The image's device context is held during the save and released after it.
            mgraph.GetHdc()

            With frm.Picture1
                IncludePictureFile = LibMetafile.SavePictureToWMF2(sBmpFile, sTmpBmpFile, .Image, 0, 0, frm.Picture1.Image.Width, frm.Picture1.Image.Height, 0, 0, frm.Picture1.Image.Width, frm.Picture1.Image.Height, mIndex, nMapMode, SRCCOPY)
            End With
            mgraph.ReleaseHdc()
            mgraph.Dispose()
        End If

' Reached on success and on error alike; it frees the loaded image and the form.
IncludePictureErr:

        If Not (frm Is Nothing) Then
            If Not (frm.Picture1.Image Is Nothing) Then frm.Picture1.Image.Dispose()
            frm.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Draws an ellipse centred on (x11,y11) with radii aR and bR, outlined with a pen of nStyle,
    ''' nWidth and lColor and filled with lFiilColor. Example: centre (50,40) with radii 5 and 5
    ''' uses the box (45,35)-(55,45). Returns False only when hDC is 0.
    ''' </summary>
    Function ApiEllipseSolid(ByVal hDC As Integer, ByVal x11 As Integer, ByVal y11 As Integer, ByVal aR As Integer, ByVal bR As Integer, ByVal lFiilColor As Integer, ByVal lColor As Integer, ByVal nWidth As Integer, ByVal nStyle As Integer) As Boolean

        Dim x1, y1, x2, y2 As Integer
        Dim hPen, hPenOld As Integer
        Dim hBrush, hOldBrush As Integer

        If hDC = Nothing Then Exit Function

        hPen = CreatePen(nStyle, nWidth, lColor)
        hPenOld = SelectObject(hDC, hPen)

        x1 = x11 - aR
        y1 = y11 - bR
        x2 = x11 + aR
        y2 = y11 + bR

        hBrush = CreateSolidBrush(lFiilColor)

        hOldBrush = SelectObject(hDC, hBrush)


        Call Ellipse(hDC, x1, y1, x2, y2)

        Call SelectObject(hDC, hOldBrush)
        Call DeleteObject(hBrush)
        Call SelectObject(hDC, hPenOld)

        Call DeleteObject(hPen)
        ApiEllipseSolid = True

    End Function

    ''' <summary>
    ''' Outlines the rectangle with four LineTo segments that start and end at (x1,y1), using a pen
    ''' of nStyle, nWidth and lColor. Nothing is filled, so whatever lies inside is kept. The
    ''' previous pen is reselected before the new pen is deleted.
    ''' </summary>
    Public Sub APIRectagle(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal lColor As Integer, ByVal nWidth As Integer, ByVal nStyle As Integer)

        Dim ptt As modUpgradeFunctions.POINTAPI
        Dim Pn, n As Integer


        Pn = LibApi.CreatePen(nStyle, nWidth, lColor)
        n = SelectObject(hDC, Pn)

        MoveToEx(hDC, x1, y1, ptt)
        LineTo(hDC, x1, y2)
        LineTo(hDC, x2, y2)
        LineTo(hDC, x2, y1)
        LineTo(hDC, x1, y1)
        Call SelectObject(hDC, n)
        Call DeleteObject(Pn)

    End Sub

    ''' <summary>
    ''' Draws one segment from (x1,y1) to (x2,y2) with a temporary pen and reselects the previous
    ''' pen afterwards. LineGradientObject draws every gradient step with it.
    ''' </summary>
    Public Sub APILine(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal lColor As Integer, ByVal nWidth As Integer, ByVal nStyle As Integer)

        Dim ptt As modUpgradeFunctions.POINTAPI
        Dim Pn, n As Integer

        Pn = LibApi.CreatePen(nStyle, nWidth, lColor)

        n = SelectObject(hDC, Pn)

        MoveToEx(hDC, x1, y1, ptt)
        LineTo(hDC, x2, y2)
        Call SelectObject(hDC, n)
        Call DeleteObject(Pn)

    End Sub

    ''' <summary>
    ''' Fills a polygon with a line gradient: it clips to the polygon, finds the polygon's bounding
    ''' box and passes that box and the angle to LineGradientObject. lXOrg and lYCurrent end up as
    ''' the smallest X and Y, and lYOrg and bBarWasPressed as the largest X and Y. Returns
    ''' LineGradientObject's result, or 0 when lMax is 0.
    ''' </summary>
    Function PolygonGradient(ByVal hDC As Integer, ByRef pPoint() As modUpgradeFunctions.POINTAPI, ByVal lMax As Integer, ByVal GradientEndColor As Integer, ByVal GradientStartColor As Integer, ByVal GradientAngle As Long, ByVal mIndex As Integer) As Integer

        Dim lXOrg, lYOrg, lYCurrent, bBarWasPressed, lI, lHandle, lOldHandle As Integer

        If lMax = Nothing Then Exit Function

        lHandle = LibApi.CreatePolygonRgn(pPoint(0), lMax, 2)

        lOldHandle = LibApi.SaveDC(hDC)
        Call SelectClipRgn(hDC, lHandle)

        lXOrg = pPoint(0).X
        lYCurrent = pPoint(0).Y
        lYOrg = pPoint(0).X
        bBarWasPressed = pPoint(0).Y

        ' The loop reads pPoint(lI - 1), so indexes 0 to lMax-1 are covered.
        For lI = 1 To lMax
            If pPoint(lI - 1).X < lXOrg Then lXOrg = pPoint(lI - 1).X
            If pPoint(lI - 1).Y < lYCurrent Then lYCurrent = pPoint(lI - 1).Y
            If pPoint(lI - 1).X > lYOrg Then lYOrg = pPoint(lI - 1).X
            If pPoint(lI - 1).Y > bBarWasPressed Then bBarWasPressed = pPoint(lI - 1).Y
        Next lI

        PolygonGradient = LineGradientObject(hDC, GradientStartColor, GradientEndColor, lXOrg, lYCurrent, lYOrg, bBarWasPressed, GradientAngle, mIndex)

        Call LibApi.RestoreDC(hDC, lOldHandle)
        Call DeleteObject(lHandle)

    End Function

    ''' <summary>
    ''' Splits a colour integer into bytes: red from the low byte, green from the second and blue
    ''' from the third. Example: &amp;H336699 gives red &amp;H99, green &amp;H66 and blue &amp;H33.
    ''' </summary>
    Private Sub GetRgb(ByVal color As Integer, ByRef red As Short, ByRef green As Short, ByRef blue As Short)

        Dim hi As Integer

        hi = (color And &HFF)

        red = (hi And &HFF)

        hi = Int(color / &H100)

        green = (hi And &HFF)

        hi = Int(color / &H10000)

        blue = (hi And &HFF)

    End Sub

    Public Function LineGradientObject(ByVal hDC As Integer, ByVal lStartColor As Integer, ByVal lEndColor As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal TextAngle As Single, ByRef mIndex As Integer) As Long

        'hDC: destination
        'lStartColor: start gradient
        'lEndColor: end gradient
        'X1, Y1: start point
        'X2, Y2: end point

        Dim n As Integer
        Dim nRstep1, nGstep1, nBstep1 As Double
        Dim nG1, nR1, nB1 As Double
        Dim nR2, nG2, nB2 As Double
        Dim RE, GE, BE As Byte
        Dim RS, GS, BS As Byte

        On Error Resume Next

        ' Get the red, green and blue components for the colors:
        GetRgb(lEndColor, RE, GE, BE)
        nG1 = GE
        nR1 = RE
        nB1 = BE

        'Get the red, green and blue components for the colors:
        GetRgb(lStartColor, RS, GS, BS)

        nG2 = GS
        nR2 = RS
        nB2 = BS

        ' Perform a gradient when the angle is 0 or 90 degrees.

        ' Draw the lines:
        If TextAngle = 0 And y2 <> y1 Then

            ' Each line moves every channel by (end - start)/distance. Example: red from 0 to 200
            ' over y1 10 to y2 20 steps 20 per line, so the line at y 15 has red 100. Any angle
            ' other than 0 or 90, or a zero distance, draws nothing and returns 0.
            nRstep1 = (nR1 - nR2) / Abs(y2 - y1)
            nGstep1 = (nG1 - nG2) / Abs(y2 - y1)
            nBstep1 = (nB1 - nB2) / Abs(y2 - y1)

            For n = 0 To y2 - y1
                APILine(hDC, x1, y1 + n, x2, y1 + n, RGB(nR2 + n * nRstep1, nG2 + n * nGstep1, nB2 + n * nBstep1), 1, PS_SOLID)
            Next n
            LineGradientObject = 1
        ElseIf TextAngle = 90 And x2 <> x1 Then

            nRstep1 = (nR1 - nR2) / Abs(x2 - x1)
            nGstep1 = (nG1 - nG2) / Abs(x2 - x1)
            nBstep1 = (nB1 - nB2) / Abs(x2 - x1)

            For n = 0 To x2 - x1
                APILine(hDC, x1 + n, y1, x1 + n, y2, RGB(nR2 + n * nRstep1, nG2 + n * nGstep1, nB2 + n * nBstep1), 1, PS_SOLID)
            Next n
            LineGradientObject = 1

        End If

    End Function

    ''' <summary>
    ''' Fills the rectangle x1..x2 by y1..y2. At angle 0 it paints one bitmap with the second colour
    ''' and another with the first, blends the first over the second with AlphaGradient, and copies
    ''' the result to hDC with dwRop. The top row therefore shows the second colour, and rows from
    ''' 64 down show the first. A disabled fill uses diagonal cross hatch brushes instead of solid
    ''' ones. Other angles go to LineGradientObject.
    ''' </summary>
    Public Sub FillGradientObject(ByVal hDC As Integer, ByVal lEndColor As Integer, ByVal lStartColor As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal TextAngle As Single, ByRef bEnable As Boolean, ByRef dwRop As Integer, ByRef mIndex As Integer)

        'hDC: destination and background
        'lStartColor: start gradient
        'lEndColor: end gradient
        'X1, Y1: start point
        'X2, Y2: end point

        Dim lW, lH As Integer
        Dim hDCMemStart, hDCMemEnd, hDCOld, hBrush As Integer
        Dim hBMPStart, hBMPEnd As Integer
        Dim hBMPOldStart, hBMPOldEnd As Integer
        Dim rc As Win.RECT


        'use alpha blending
        If TextAngle = 0 Then 'horizontal
            ' Sizes are inclusive of both edges: x1 10 and x2 29 give 20 pixels.
            lW = x2 - x1 + 1
            lH = y2 - y1 + 1

            ' Make a Windows DC the same size as the rectangle (+1 to catch
            ' the bottom and right edges).
            hDCMemStart = LibApi.CreateCompatibleDC(hDC)
            hBMPStart = LibApi.CreateDIBSectionBitmap(hDCMemStart, lW, lH)

            hBMPOldStart = SelectObject(hDCMemStart, hBMPStart)

            ' Create a memory DC.
            hDCMemEnd = LibApi.CreateCompatibleDC(hDC)
            hBMPEnd = LibApi.CreateDIBSectionBitmap(hDCMemEnd, lW, lH)

            ' Select the bitmap.  Save the old bitmap.
            hBMPOldEnd = SelectObject(hDCMemEnd, hBMPEnd)


            If Not bEnable Then
                hBrush = CreateHatchBrush(HS_DIAGCROSS, lStartColor)
            Else
                hBrush = CreateSolidBrush(lStartColor)
            End If
            hDCOld = SelectObject(hDCMemStart, hBrush)
            rc.Top = 0
            rc.Left = 0
            rc.Right = lW
            rc.Bottom = lH
            Call FillRect(hDCMemStart, rc, hBrush)
            ' The brush is selected out and deleted in a single call, because SelectObject returns
            ' the object it replaces.
            Call DeleteObject(SelectObject(hDCMemStart, hDCOld))


            If Not bEnable Then
                hBrush = CreateHatchBrush(HS_DIAGCROSS, lEndColor)
            Else
                hBrush = CreateSolidBrush(lEndColor)
            End If
            hDCOld = SelectObject(hDCMemEnd, hBrush)
            rc.Top = 0
            rc.Left = 0
            rc.Right = lW
            rc.Bottom = lH
            Call FillRect(hDCMemEnd, rc, hBrush)
            Call DeleteObject(SelectObject(hDCMemEnd, hDCOld))


            ' Blends from offset 0 to 64 in the vertical direction; AlphaGradient gives the alpha
            ' of each strip.
            AlphaGradient(hDCMemStart, lW, lH, hDCMemEnd, lW, lH, 0, 64, 1)

            LibApi.BitBlt(hDC, x1, y1, lW, lH, hDCMemStart, 0, 0, dwRop)


            ' Restore things.
            If hDCMemStart <> 0 Then
                Call LibApi.SelectObject(hDCMemStart, hBMPOldStart)
                Call DeleteObject(hBMPStart)
                Call DeleteDC(hDCMemStart)
            End If

            If hDCMemEnd <> 0 Then
                Call LibApi.SelectObject(hDCMemEnd, hBMPOldEnd)
                Call DeleteObject(hBMPEnd)
                Call DeleteDC(hDCMemEnd)
            End If

        Else

            LineGradientObject(hDC, lEndColor, lStartColor, x1, y1, x2, y2, TextAngle, mIndex)

        End If

    End Sub

    Private Sub AlphaGradient(ByVal hDestDC As Integer, ByVal DestWidth As Double, ByVal DestHeight As Double, ByVal hSrcDC As Double, ByVal SrcWidth As Double, ByVal SrcHeight As Double, ByVal StartBlend As Double, ByVal EndBlend As Double, ByVal Direction As Double)
        ' This routine fades out or in from one image to another.
        ' The direction can be gradient down (0) or up (1)

        ' Destination DC
        ' Destination Width
        ' Destination Height

        ' Source DC
        ' Source Width
        ' Source Height

        ' Blend starting point, need to be between 0 & 255
        ' Blend ending point, needs to be between StartBlend & 255 (must be greater than startblend!!)

        ' Direction of blend:
        ' 0 = Down
        ' 1 = Up


        Dim TotalVisible As Double
        Dim BlendStep As Double
        Dim i As Double

        ' Calculate the amount of blending to do.
        TotalVisible = EndBlend - StartBlend


        ' No point proceeding if it's all invisible!
        If TotalVisible > 0 Then

            ' Translate total visible into a useful blend step, if other paramaters are not standard
            BlendStep = 256 / TotalVisible


            ' Point at which to blend out from is a percentage of totalVisible:
            If Direction = 0 Then

                ' With StartBlend 0 and EndBlend 64, as FillGradientObject passes them, BlendStep
                ' is 4 and i runs 1, 5, ..., 253. Each pass blends a strip at offset i/4 with
                ' alpha i-1, so offset 10 gets an alpha of about 40, and from offset 64 on the
                ' source is drawn at alpha 255. Strips beyond the destination size fall outside
                ' the bitmap.
                For i = 1 To 256 Step BlendStep
                    ' Increase the blend value... so we go from solid to transparent
                    LibApi.AlphaBlend(hDestDC, (TotalVisible / 256) * i + StartBlend, 0, (DestWidth / 256), DestHeight, hSrcDC, (TotalVisible / 256) * i + StartBlend, 0, (DestWidth / 256), SrcHeight, BlendValue(i - 1))

                Next i

                ' The rest of the image is the section to blend in, so we only need to use
                ' AlphaBlend once as there is only solidBlend to draw.
                LibApi.AlphaBlend(hDestDC, EndBlend, 0, DestWidth - EndBlend, DestHeight, hSrcDC, EndBlend, 0, SrcWidth - EndBlend, DestHeight, BlendValue(255))

            ElseIf Direction = 1 Then

                For i = 1 To 256 Step BlendStep
                    ' Increase the blend value... so we go from solid to transparent
                    LibApi.AlphaBlend(hDestDC, 0, (TotalVisible / 256) * i + StartBlend, DestWidth, DestHeight / 256 + 1, hSrcDC, 0, (TotalVisible / 256) * i + StartBlend, SrcWidth, SrcHeight / 256 + 1, BlendValue(i - 1))
                Next i

                ' Blend
                LibApi.AlphaBlend(hDestDC, 0, EndBlend, DestWidth, DestHeight - EndBlend, hSrcDC, 0, EndBlend, SrcWidth, DestHeight - EndBlend, BlendValue(255))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Clamps the alpha to 255 and packs it as RGB(0,0,a), which equals a * &amp;H10000, the same
    ''' third-byte position ApiForm uses for AlphaBlend. Example: 40 gives &amp;H280000.
    ''' </summary>
    Private Function BlendValue(ByRef BlendVal As Object) As Integer

        If (BlendVal > 255) Then BlendVal = 255
        BlendValue = RGB(0, 0, CByte(BlendVal))

    End Function


    ''' <summary>
    ''' Writes sText in a font built from the arguments and returns True once drawn. It returns
    ''' False when the font name or text is empty, the font cannot be created or a call fails. With
    ''' bShowPath the glyph outline is stroked with a 2-pixel pen in lPathColor. The text is then
    ''' written in lColor, either inside the box bx1..by2 with lFlags when lFlags is not 0, or at
    ''' (xPos,yPos) otherwise.
    ''' </summary>
    Public Function ApiText(ByRef hDC As Integer, ByRef sText As String, ByRef sFontName As String, ByVal xPos As Integer, ByVal yPos As Integer, ByVal TxtHeight As Integer, ByRef TxtEscapement As Integer, ByRef TxtWeight As Integer, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef lColor As Integer, ByRef lPathColor As Integer, ByRef fIsSel As Boolean, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef bx2 As Integer, ByRef by2 As Integer, ByRef BackColor As Integer, ByRef bShowPath As Boolean, ByRef lFlags As Integer, ByRef mIndex As Integer) As Boolean

        Dim tmpLogFront As LibApi.LOGFONT
        Dim strFontName() As Byte
        Dim j As Integer
        Dim hFont, hFontOld As Integer
        Dim hBrush, hBrushOld As Integer
        Dim hPen, hPenOld As Integer
        Dim lOldColor As Integer
        Dim fRect As Win.RECT
        Dim nFontWidth As Integer
        Dim lFillColor As Color
        Dim lborderColor As Color
        Dim lOldBackMode As Integer

        ' The font width is the height times oProp's TextWidthToHeightFactor.
        nFontWidth = TxtHeight * oProp(mIndex).TextWidthToHeightFactor

        On Error GoTo LCleanExit

        If Len(sFontName) = 0 OrElse Len(sText) = 0 Then Exit Function

        tmpLogFront.lfHeight = TxtHeight
        tmpLogFront.lfWidth = nFontWidth
        tmpLogFront.lfEscapement = TxtEscapement
        tmpLogFront.lfWeight = TxtWeight
        If fItalic Then tmpLogFront.lfItalic = CByte(1)
        If fUnderline Then tmpLogFront.lfUnderline = CByte(1)
        If fStrikeOut Then tmpLogFront.lfStrikeOut = CByte(1)

        tmpLogFront.lfOutPrecision = 0
        tmpLogFront.lfClipPrecision = 0 ' CLIP_DEFAULT_PRECIS
        tmpLogFront.lfQuality = 0
        tmpLogFront.lfPitchAndFamily = 0 'DEFAULT_PITCH

        ' A charset of -1 is replaced by 1 before the font is created.
        If lCharSet = -1 Then
            tmpLogFront.lfCharSet = 1
        Else
            tmpLogFront.lfCharSet = lCharSet
        End If


        ' The face name is converted to ANSI bytes with a trailing NUL and copied byte by byte
        ' into the 32 single-byte face name fields; any bytes past index 31 are dropped.
        strFontName = modUpgradeFunctions.StrConv(sFontName & LibMath.Chr(0), modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
        For j = 0 To UBound(strFontName)
            Select Case j
                Case 0 : tmpLogFront.lfFacename0 = strFontName(j)
                Case 1 : tmpLogFront.lfFacename1 = strFontName(j)
                Case 2 : tmpLogFront.lfFacename2 = strFontName(j)
                Case 3 : tmpLogFront.lfFacename3 = strFontName(j)
                Case 4 : tmpLogFront.lfFacename4 = strFontName(j)
                Case 5 : tmpLogFront.lfFacename5 = strFontName(j)
                Case 6 : tmpLogFront.lfFacename6 = strFontName(j)
                Case 7 : tmpLogFront.lfFacename7 = strFontName(j)
                Case 8 : tmpLogFront.lfFacename8 = strFontName(j)
                Case 9 : tmpLogFront.lfFacename9 = strFontName(j)
                Case 10 : tmpLogFront.lfFacename10 = strFontName(j)
                Case 11 : tmpLogFront.lfFacename11 = strFontName(j)
                Case 12 : tmpLogFront.lfFacename12 = strFontName(j)
                Case 13 : tmpLogFront.lfFacename13 = strFontName(j)
                Case 14 : tmpLogFront.lfFacename14 = strFontName(j)
                Case 15 : tmpLogFront.lfFacename15 = strFontName(j)
                Case 16 : tmpLogFront.lfFacename16 = strFontName(j)
                Case 17 : tmpLogFront.lfFacename17 = strFontName(j)
                Case 18 : tmpLogFront.lfFacename18 = strFontName(j)
                Case 19 : tmpLogFront.lfFacename19 = strFontName(j)
                Case 20 : tmpLogFront.lfFacename20 = strFontName(j)
                Case 21 : tmpLogFront.lfFacename21 = strFontName(j)
                Case 22 : tmpLogFront.lfFacename22 = strFontName(j)
                Case 23 : tmpLogFront.lfFacename23 = strFontName(j)
                Case 24 : tmpLogFront.lfFacename24 = strFontName(j)
                Case 25 : tmpLogFront.lfFacename25 = strFontName(j)
                Case 26 : tmpLogFront.lfFacename26 = strFontName(j)
                Case 27 : tmpLogFront.lfFacename27 = strFontName(j)
                Case 28 : tmpLogFront.lfFacename28 = strFontName(j)
                Case 29 : tmpLogFront.lfFacename29 = strFontName(j)
                Case 30 : tmpLogFront.lfFacename30 = strFontName(j)
                Case 31 : tmpLogFront.lfFacename31 = strFontName(j)
            End Select
        Next j
        hFont = CreateFontIndirect(tmpLogFront)

        If hFont = 0 Then Exit Function

        ' Both colours are first mapped to the nearest colour the DC can show, then used for the
        ' text colour, the brush and the outline pen.
        lFillColor = ColorTranslator.FromOle(GethDCNearestColor(hDC, lColor))
        lborderColor = ColorTranslator.FromOle(GethDCNearestColor(hDC, lPathColor))

        lOldColor = GetTextColor(hDC)


        SetTextColor(hDC, ColorTranslator.ToOle(lFillColor))

        hFontOld = SelectObject(hDC, hFont)

        lOldBackMode = GetBkMode(hDC)
        ' In TRANSPARENT mode the gaps between glyphs keep the background.
        If lOldBackMode <> TRANSPARENT Then Call SetBkMode(hDC, TRANSPARENT)

        ' Between BeginPath and EndPath the glyph outlines are recorded as a path instead of being
        ' drawn. StrokePath below draws that outline with the pen selected next, before the filled
        ' text is written on top.
        If bShowPath Then
            Call BeginPath(hDC)
            Call pTextOut(hDC, xPos, yPos, sText)
            Call EndPath(hDC)
        End If

        hBrush = CreateSolidBrush(ColorTranslator.ToOle(lFillColor))
        hBrushOld = SelectObject(hDC, hBrush)

        hPen = CreatePen(PS_SOLID, 2, ColorTranslator.ToOle(lborderColor))
        hPenOld = SelectObject(hDC, hPen)

        If bShowPath Then LibApi.StrokePath(hDC)
        If lFlags <> 0 Then

            fRect.Left = bx1
            fRect.Top = by1
            fRect.Right = bx2
            fRect.Bottom = by2
            Call pDrawText(hDC, sText, fRect, lFlags)
        Else
            Call pTextOut(hDC, xPos, yPos, sText)
        End If


        ' Restores pen, brush, font, text colour and background mode, and deletes the pen, brush
        ' and font created here.
        Call DeleteObject(SelectObject(hDC, hPenOld))
        Call SelectObject(hDC, hBrushOld)
        Call DeleteObject(hBrush)
        Call SelectObject(hDC, hFontOld)

        Call DeleteObject(hFont)

        Call SetTextColor(hDC, lOldColor)

        If lOldBackMode <> 1 Then
            Call SetBkMode(hDC, lOldBackMode)
        End If

        ApiText = True
        Exit Function

LCleanExit:
        If hFont <> 0 Then Call DeleteObject(hFont)


    End Function

    ''' <summary>
    ''' Sets per-type default values before a pattern's own items are read. Fonts, back colour and
    ''' pen colour come from oProp(mIndex), buttons take system colours, and enabled, printable and
    ''' visible are switched on. Only the fields set in a type's branch change; all others keep what
    ''' the caller had.
    ''' </summary>
    Private Sub GetDefaults(ByRef eType As CyrazoControlType, ByRef lStartBackColor As Integer, ByRef lEndBackColor As Integer, ByRef lHighlightColor As Integer, ByRef lTextFillColor As Integer, ByRef lTextPathColor As Integer, ByRef iStyle As Short, ByRef sFontName As String, ByRef nFontScale As Single, ByRef bFontBold As Boolean, ByRef bFontItalic As Boolean, ByRef bFontUnderline As Boolean, ByRef bFontStrikeOut As Boolean, ByRef lFontCharset As Integer, ByRef nOpacity As Single, ByRef bEnable As Boolean, ByRef bPrintable As Boolean, ByRef iBorder As Short, ByRef sTooltipText As String, ByRef bVisible As Boolean, ByRef bLocked As Boolean, ByRef iMousePointer As Integer, ByRef sMouseIcon As String, ByRef sPicture As String, ByRef sDisablePicture As String, ByRef sDownPicture As String, ByRef iMaxLength As Short, ByRef iMutliLines As Integer, ByRef iScrollBars As Short, ByRef iValue As Short, ByRef sList() As String, ByRef lItemData() As Integer, ByRef bSorted As Boolean, ByVal iAlignment As Short, ByRef iDecimals As Short, ByRef iLayoutStyle As Short, ByRef bUseCustomColors As Boolean, ByRef sIcon As String, ByRef iDropDownHeight As Integer, ByRef mIndex As Integer)

        Select Case eType

            Case CyrazoControlType.TextBox, CyrazoControlType.Label

                iDecimals = -1
                lStartBackColor = oProp(mIndex).BackColor
                lTextFillColor = oProp(mIndex).GetPalColor(oProp(mIndex).ColorPenIndex)
                sFontName = oProp(mIndex).FontName
                nFontScale = 1
                bFontBold = oProp(mIndex).FontBold
                bFontItalic = oProp(mIndex).FontItalic
                bFontUnderline = oProp(mIndex).FontUnderline
                bFontStrikeOut = oProp(mIndex).FontStrikethrough
                lFontCharset = oProp(mIndex).FontCharset
                bEnable = True
                bPrintable = True
                ' Text boxes default to a border of 1 and labels to 0.
                If eType = CyrazoControlType.TextBox Then iBorder = 1 Else iBorder = 0
                sTooltipText = Nothing
                bVisible = True
                iMousePointer = 0
                sMouseIcon = Nothing
                sPicture = Nothing
                iMaxLength = 0
                iMutliLines = 1
                iScrollBars = 0
                bLocked = False

            Case CyrazoControlType.Button

                iDecimals = -1
                ' Button colours come from system colours through TranslateColor, and the text
                ' outline colour is white.
                lStartBackColor = TranslateColor(SystemColors.Control, 0)
                lEndBackColor = TranslateColor(SystemColors.Control, 0)
                lTextFillColor = TranslateColor(SystemColors.ControlText, 0)
                lTextPathColor = ColorTranslator.ToOle(Color.White)
                lHighlightColor = TranslateColor(SystemColors.Highlight, 0)

                iLayoutStyle = 0
                bUseCustomColors = False
                sIcon = Nothing
                sFontName = oProp(mIndex).FontName
                nFontScale = 1
                bFontBold = oProp(mIndex).FontBold
                bFontItalic = oProp(mIndex).FontItalic
                bFontUnderline = oProp(mIndex).FontUnderline
                bFontStrikeOut = oProp(mIndex).FontStrikethrough
                lFontCharset = oProp(mIndex).FontCharset
                nOpacity = 100
                bEnable = True
                bPrintable = True
                sTooltipText = Nothing
                bVisible = True
                iMousePointer = 0
                sMouseIcon = Nothing
                sPicture = Nothing
                sDisablePicture = Nothing
                sDownPicture = Nothing
                bLocked = False

            Case CyrazoControlType.CheckBox, CyrazoControlType.CheckOption

                iDecimals = 0
                iAlignment = AlignLeft
                lStartBackColor = oProp(mIndex).BackColor
                lTextFillColor = oProp(mIndex).GetPalColor(oProp(mIndex).ColorPenIndex)
                sFontName = oProp(mIndex).FontName
                nFontScale = 1
                bFontBold = oProp(mIndex).FontBold
                bFontItalic = oProp(mIndex).FontItalic
                bFontUnderline = oProp(mIndex).FontUnderline
                bFontStrikeOut = oProp(mIndex).FontStrikethrough
                lFontCharset = oProp(mIndex).FontCharset
                bEnable = True
                bPrintable = True
                sTooltipText = Nothing
                bVisible = True
                iMousePointer = 0
                sMouseIcon = Nothing
                sPicture = Nothing
                sDisablePicture = Nothing
                sDownPicture = Nothing
                bLocked = False

            Case CyrazoControlType.ComboBox

                iDecimals = -1
                lStartBackColor = oProp(mIndex).BackColor
                ' Combo boxes start with a grey arrow-strip colour, one visible line, a border and
                ' an empty list.
                lEndBackColor = RGB(127, 127, 127)
                lTextFillColor = oProp(mIndex).GetPalColor(oProp(mIndex).ColorPenIndex)
                iStyle = 0
                sFontName = oProp(mIndex).FontName
                nFontScale = 1
                bFontBold = oProp(mIndex).FontBold
                bFontItalic = oProp(mIndex).FontItalic
                bFontUnderline = oProp(mIndex).FontUnderline
                bFontStrikeOut = oProp(mIndex).FontStrikethrough
                lFontCharset = oProp(mIndex).FontCharset
                bEnable = True
                bPrintable = True
                sTooltipText = Nothing
                bVisible = True
                iMousePointer = 0
                sMouseIcon = Nothing
                iMutliLines = 1
                iBorder = 1
                sList = Nothing
                lItemData = Nothing
                bSorted = False
                bLocked = False
                iDropDownHeight = 0

            Case CyrazoControlType.PictureBox

                iDecimals = -1
                lStartBackColor = oProp(mIndex).BackColor
                lTextFillColor = oProp(mIndex).GetPalColor(oProp(mIndex).ColorPenIndex)
                sFontName = oProp(mIndex).FontName
                nOpacity = 100
                nFontScale = 1
                bFontBold = oProp(mIndex).FontBold
                bFontItalic = oProp(mIndex).FontItalic
                bFontUnderline = oProp(mIndex).FontUnderline
                bFontStrikeOut = oProp(mIndex).FontStrikethrough
                lFontCharset = oProp(mIndex).FontCharset
                bEnable = True
                bPrintable = True
                sTooltipText = Nothing
                bVisible = True
                iMousePointer = 0
                sMouseIcon = Nothing
                bLocked = False
            Case CyrazoControlType.Form

                iDecimals = -1
                lStartBackColor = oProp(mIndex).BackColor
                lTextFillColor = oProp(mIndex).GetPalColor(oProp(mIndex).ColorPenIndex)
                sFontName = oProp(mIndex).FontName
                nFontScale = 1
                bFontBold = oProp(mIndex).FontBold
                bFontItalic = oProp(mIndex).FontItalic
                bFontUnderline = oProp(mIndex).FontUnderline
                bFontStrikeOut = oProp(mIndex).FontStrikethrough
                lFontCharset = oProp(mIndex).FontCharset
                bEnable = True
                bPrintable = True
                sTooltipText = Nothing
                bVisible = True
                iMousePointer = 0
                sMouseIcon = Nothing
                bLocked = False
        End Select
    End Sub

    ''' <summary>
    ''' Builds the pattern text for a control: an opening item with the type name, one item per
    ''' property, then a closing "&lt;/type&gt;" item. Text values are written as &lt;key|value&gt;,
    ''' and numbers and flags as &lt;keyValue&gt;, with flags as 1 or 0. Example: a bold label
    ''' captioned OK begins &lt;label&gt;&lt;caption|OK&gt; and contains &lt;FontBold1&gt;. Which
    ''' properties are written depends on the type: labels write their caption, text boxes write
    ''' neither caption nor text, and only buttons write the icon, layout style and highlighted
    ''' picture. Other types give an empty pattern.
    ''' </summary>
    Function GetControlPattern(ByVal eType As CyrazoControlType, ByVal nWidth As Single, ByVal nHeight As Single, ByVal sName As String, ByVal sTag As String, ByVal sCaption As String, ByVal lStartBackColor As Integer, ByVal lEndBackColor As Integer, ByVal lHighlightColor As Integer, ByVal lTextFillColor As Integer, ByVal lTextPathColor As Integer, ByVal iStyle As Short, ByVal sFontName As String, ByVal nFontScale As Single, ByVal bFontBold As Boolean, ByVal bFontItalic As Boolean, ByVal bFontUnderline As Boolean, ByVal bFontStrikeOut As Boolean, ByVal lFontCharset As Integer, ByVal nOpacity As Single, ByVal bEnable As Boolean, ByVal bPrintable As Boolean, ByVal iBorder As Short, ByVal sTooltipText As String, ByVal bVisible As Boolean, ByVal bLocked As Boolean, ByVal iMousePointer As Integer, ByVal sMouseIcon As String, ByVal sPicture As String, ByVal sDisablePicture As String, ByVal sDownPicture As String, ByVal sHighlightedPicture As String, ByVal iMaxLength As Short, ByVal iMutliLines As Integer, ByVal sText As String, ByVal iScrollBars As Short, ByVal iValue As Short, ByVal bSorted As Boolean, ByVal iAlignment As Short, ByVal iDecimals As Short, ByVal iLayoutStyle As Short, ByVal bUseCustomColors As Boolean, ByVal sIcon As String, ByRef mIndex As Integer) As Object

        Dim sPattern As String

        Select Case eType
            Case CyrazoControlType.TextBox, CyrazoControlType.Label
                If eType = CyrazoControlType.TextBox Then
                    sPattern = "<" & c_textbox & ">"
                Else
                    sPattern = "<" & c_label & ">"
                    sPattern = sPattern & "<" & c_caption & "|" & sCaption & ">"
                End If
                sPattern = sPattern & "<" & c_name & "|" & sName & ">"
                sPattern = sPattern & "<" & c_tag & "|" & sTag & ">"
                sPattern = sPattern & "<" & c_Alignment & CStr(iAlignment) & ">"
                sPattern = sPattern & "<" & c_StartBackColor & CStr(lStartBackColor) & ">"
                sPattern = sPattern & "<" & c_TextFillColor & CStr(lTextFillColor) & ">"
                sPattern = sPattern & "<" & c_FontName & "|" & sFontName & ">"
                ' Str puts a leading space before positive numbers and always uses a period as the
                ' decimal separator. Trim(Str(1.5)) is therefore "1.5" in any locale, and Val
                ' reads it back.
                sPattern = sPattern & "<" & C_FontScale & Trim(Str(nFontScale)) & ">"
                If bFontBold Then
                    sPattern = sPattern & "<" & c_FontBold & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontBold & CStr(0) & ">"
                End If
                If bFontItalic Then
                    sPattern = sPattern & "<" & c_FontItalic & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontItalic & CStr(0) & ">"
                End If
                If bFontUnderline Then
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(0) & ">"
                End If
                If bFontStrikeOut Then
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_FontCharset & CStr(lFontCharset) & ">"
                If bEnable Then
                    sPattern = sPattern & "<" & c_enable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_enable & CStr(0) & ">"
                End If
                If bPrintable Then
                    sPattern = sPattern & "<" & c_printable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_printable & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_border & CStr(iBorder) & ">"
                sPattern = sPattern & "<" & c_TooltipText & "|" & sTooltipText & ">"
                If bVisible Then
                    sPattern = sPattern & "<" & c_visible & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_visible & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_MousePointer & CStr(iMousePointer) & ">"
                sPattern = sPattern & "<" & c_MouseIcon & "|" & sMouseIcon & ">"
                sPattern = sPattern & "<" & c_MaxLength & CStr(iMaxLength) & ">"
                sPattern = sPattern & "<" & c_MultiLine & CStr(iMutliLines) & ">"
                sPattern = sPattern & "<" & c_ScrollBars & CStr(iScrollBars) & ">"


                If bLocked Then
                    sPattern = sPattern & "<" & c_locked & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_locked & CStr(0) & ">"
                End If
                If eType = CyrazoControlType.TextBox Then
                    sPattern = sPattern & "</" & c_textbox & ">"
                Else
                    sPattern = sPattern & "</" & c_label & ">"
                End If

            Case CyrazoControlType.Button
                sPattern = "<" & c_button & ">"
                sPattern = sPattern & "<" & c_name & "|" & sName & ">"
                sPattern = sPattern & "<" & c_caption & "|" & sCaption & ">"
                sPattern = sPattern & "<" & c_tag & "|" & sTag & ">"
                sPattern = sPattern & "<" & c_StartBackColor & CStr(lStartBackColor) & ">"
                sPattern = sPattern & "<" & c_EndBackColor & CStr(lEndBackColor) & ">"
                sPattern = sPattern & "<" & c_TextFillColor & CStr(lTextFillColor) & ">"
                sPattern = sPattern & "<" & c_TextPathColor & CStr(lTextPathColor) & ">"
                sPattern = sPattern & "<" & c_HighlightColor & CStr(lHighlightColor) & ">"

                sPattern = sPattern & "<" & c_LayoutStyle & CStr(iLayoutStyle) & ">"
                ' CInt(True) is -1, so this item is written as UseCustomColors-1 or
                ' UseCustomColors0; Val reads -1 back as True.
                sPattern = sPattern & "<" & c_UseCustomColors & CStr(CInt(bUseCustomColors)) & ">"

                sPattern = sPattern & "<" & c_Icon & "|" & sIcon & ">"
                sPattern = sPattern & "<" & c_FontName & "|" & sFontName & ">"
                sPattern = sPattern & "<" & C_FontScale & Trim(Str(nFontScale)) & ">"
                If bFontBold Then
                    sPattern = sPattern & "<" & c_FontBold & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontBold & CStr(0) & ">"
                End If
                If bFontItalic Then
                    sPattern = sPattern & "<" & c_FontItalic & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontItalic & CStr(0) & ">"
                End If
                If bFontUnderline Then
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(0) & ">"
                End If
                If bFontStrikeOut Then
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_FontCharset & CStr(lFontCharset) & ">"
                sPattern = sPattern & "<" & c_opacity & Trim(Str(nOpacity)) & ">"
                If bEnable Then
                    sPattern = sPattern & "<" & c_enable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_enable & CStr(0) & ">"
                End If
                If bPrintable Then
                    sPattern = sPattern & "<" & c_printable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_printable & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_TooltipText & "|" & sTooltipText & ">"
                If bVisible Then
                    sPattern = sPattern & "<" & c_visible & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_visible & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_MousePointer & CStr(iMousePointer) & ">"
                sPattern = sPattern & "<" & c_MouseIcon & "|" & sMouseIcon & ">"
                sPattern = sPattern & "<" & c_picture & "|" & sPicture & ">"
                sPattern = sPattern & "<" & c_DisablePicture & "|" & sDisablePicture & ">"
                sPattern = sPattern & "<" & c_DownPicture & "|" & sDownPicture & ">"
                If bLocked Then
                    sPattern = sPattern & "<" & c_locked & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_locked & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_HighlightedPicture & "|" & sHighlightedPicture & ">"
                sPattern = sPattern & "</" & c_button & ">"


            Case CyrazoControlType.CheckBox, CyrazoControlType.CheckOption
                If eType = CyrazoControlType.CheckBox Then
                    sPattern = "<" & c_checkbox & ">"
                Else
                    sPattern = "<" & c_Option & ">"
                End If
                sPattern = sPattern & "<" & c_name & "|" & sName & ">"
                sPattern = sPattern & "<" & c_Text & "|" & sText & ">"
                sPattern = sPattern & "<" & c_tag & "|" & sTag & ">"

                sPattern = sPattern & "<" & c_Decimals & CStr(iDecimals) & ">"
                sPattern = sPattern & "<" & c_Alignment & CStr(iAlignment) & ">"
                sPattern = sPattern & "<" & c_StartBackColor & CStr(lStartBackColor) & ">"
                sPattern = sPattern & "<" & c_TextFillColor & CStr(lTextFillColor) & ">"
                sPattern = sPattern & "<" & c_FontName & "|" & sFontName & ">"
                sPattern = sPattern & "<" & C_FontScale & Trim(Str(nFontScale)) & ">"
                If bFontBold Then
                    sPattern = sPattern & "<" & c_FontBold & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontBold & CStr(0) & ">"
                End If
                If bFontItalic Then
                    sPattern = sPattern & "<" & c_FontItalic & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontItalic & CStr(0) & ">"
                End If
                If bFontUnderline Then
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(0) & ">"
                End If
                If bFontStrikeOut Then
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_FontCharset & CStr(lFontCharset) & ">"
                If bEnable Then
                    sPattern = sPattern & "<" & c_enable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_enable & CStr(0) & ">"
                End If
                If bPrintable Then
                    sPattern = sPattern & "<" & c_printable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_printable & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_TooltipText & "|" & sTooltipText & ">"
                If bVisible Then
                    sPattern = sPattern & "<" & c_visible & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_visible & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_MousePointer & CStr(iMousePointer) & ">"
                sPattern = sPattern & "<" & c_MouseIcon & "|" & sMouseIcon & ">"
                sPattern = sPattern & "<" & c_picture & "|" & sPicture & ">"
                sPattern = sPattern & "<" & c_DisablePicture & "|" & sDisablePicture & ">"
                sPattern = sPattern & "<" & c_DownPicture & "|" & sDownPicture & ">"
                If bLocked Then
                    sPattern = sPattern & "<" & c_locked & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_locked & CStr(0) & ">"
                End If

                If eType = CyrazoControlType.CheckBox Then
                    sPattern = sPattern & "</" & c_checkbox & ">"
                Else
                    sPattern = sPattern & "</" & c_Option & ">"
                End If

            Case CyrazoControlType.ComboBox
                sPattern = "<" & c_combobox & ">"
                sPattern = sPattern & "<" & c_name & "|" & sName & ">"
                sPattern = sPattern & "<" & c_tag & "|" & sTag & ">"
                sPattern = sPattern & "<" & c_Alignment & CStr(iAlignment) & ">"
                sPattern = sPattern & "<" & c_StartBackColor & CStr(lStartBackColor) & ">"
                sPattern = sPattern & "<" & c_EndBackColor & CStr(lEndBackColor) & ">"
                sPattern = sPattern & "<" & c_TextFillColor & CStr(lTextFillColor) & ">"
                sPattern = sPattern & "<" & c_style & CStr(iStyle) & ">"
                sPattern = sPattern & "<" & c_FontName & "|" & sFontName & ">"
                sPattern = sPattern & "<" & C_FontScale & Trim(Str(nFontScale)) & ">"
                If bFontBold Then
                    sPattern = sPattern & "<" & c_FontBold & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontBold & CStr(0) & ">"
                End If
                If bFontItalic Then
                    sPattern = sPattern & "<" & c_FontItalic & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontItalic & CStr(0) & ">"
                End If
                If bFontUnderline Then
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(0) & ">"
                End If
                If bFontStrikeOut Then
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_FontCharset & CStr(lFontCharset) & ">"
                If bEnable Then
                    sPattern = sPattern & "<" & c_enable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_enable & CStr(0) & ">"
                End If
                If bPrintable Then
                    sPattern = sPattern & "<" & c_printable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_printable & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_TooltipText & "|" & sTooltipText & ">"
                If bVisible Then
                    sPattern = sPattern & "<" & c_visible & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_visible & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_MousePointer & CStr(iMousePointer) & ">"
                sPattern = sPattern & "<" & c_MouseIcon & "|" & sMouseIcon & ">"

                sPattern = sPattern & "<" & c_MultiLine & CStr(iMutliLines) & ">"
                sPattern = sPattern & "<" & c_border & CStr(iBorder) & ">"
                If bSorted Then
                    sPattern = sPattern & "<" & c_Sorted & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_Sorted & CStr(0) & ">"
                End If
                If bLocked Then
                    sPattern = sPattern & "<" & c_locked & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_locked & CStr(0) & ">"
                End If
                sPattern = sPattern & "</" & c_combobox & ">"


            Case CyrazoControlType.PictureBox
                sPattern = "<" & c_picturebox & ">"
                sPattern = sPattern & "<" & c_name & "|" & sName & ">"
                sPattern = sPattern & "<" & c_tag & "|" & sTag & ">"
                sPattern = sPattern & "<" & c_picture & "|" & sPicture & ">"
                sPattern = sPattern & "<" & c_StartBackColor & CStr(lStartBackColor) & ">"
                sPattern = sPattern & "<" & c_TextFillColor & CStr(lTextFillColor) & ">"
                sPattern = sPattern & "<" & c_opacity & Trim(Str(nOpacity)) & ">"
                sPattern = sPattern & "<" & c_FontName & "|" & sFontName & ">"
                sPattern = sPattern & "<" & C_FontScale & Trim(Str(nFontScale)) & ">"
                If bFontBold Then
                    sPattern = sPattern & "<" & c_FontBold & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontBold & CStr(0) & ">"
                End If
                If bFontItalic Then
                    sPattern = sPattern & "<" & c_FontItalic & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontItalic & CStr(0) & ">"
                End If
                If bFontUnderline Then
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(0) & ">"
                End If
                If bFontStrikeOut Then
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_FontCharset & CStr(lFontCharset) & ">"
                If bEnable Then
                    sPattern = sPattern & "<" & c_enable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_enable & CStr(0) & ">"
                End If
                If bPrintable Then
                    sPattern = sPattern & "<" & c_printable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_printable & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_TooltipText & "|" & sTooltipText & ">"
                If bVisible Then
                    sPattern = sPattern & "<" & c_visible & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_visible & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_MousePointer & CStr(iMousePointer) & ">"
                sPattern = sPattern & "<" & c_MouseIcon & "|" & sMouseIcon & ">"
                If bLocked Then
                    sPattern = sPattern & "<" & c_locked & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_locked & CStr(0) & ">"
                End If
                sPattern = sPattern & "</" & c_picturebox & ">"

            Case CyrazoControlType.Form
                sPattern = "<" & c_form & ">"

                sPattern = sPattern & "<" & c_name & "|" & sName & ">"
                sPattern = sPattern & "<" & c_tag & "|" & sTag & ">"
                sPattern = sPattern & "<" & c_StartBackColor & CStr(lStartBackColor) & ">"
                sPattern = sPattern & "<" & c_TextFillColor & CStr(lTextFillColor) & ">"
                sPattern = sPattern & "<" & c_FontName & "|" & sFontName & ">"
                sPattern = sPattern & "<" & C_FontScale & Trim(Str(nFontScale)) & ">"
                If bFontBold Then
                    sPattern = sPattern & "<" & c_FontBold & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontBold & CStr(0) & ">"
                End If
                If bFontItalic Then
                    sPattern = sPattern & "<" & c_FontItalic & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontItalic & CStr(0) & ">"
                End If
                If bFontUnderline Then
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontUnderline & CStr(0) & ">"
                End If
                If bFontStrikeOut Then
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_FontStrikeOut & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_FontCharset & CStr(lFontCharset) & ">"
                If bEnable Then
                    sPattern = sPattern & "<" & c_enable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_enable & CStr(0) & ">"
                End If
                If bPrintable Then
                    sPattern = sPattern & "<" & c_printable & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_printable & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_TooltipText & "|" & sTooltipText & ">"
                If bVisible Then
                    sPattern = sPattern & "<" & c_visible & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_visible & CStr(0) & ">"
                End If
                sPattern = sPattern & "<" & c_MousePointer & CStr(iMousePointer) & ">"
                sPattern = sPattern & "<" & c_MouseIcon & "|" & sMouseIcon & ">"
                If bLocked Then
                    sPattern = sPattern & "<" & c_locked & CStr(1) & ">"
                Else
                    sPattern = sPattern & "<" & c_locked & CStr(0) & ">"
                End If
                sPattern = sPattern & "</" & c_form & ">"
        End Select

        GetControlPattern = sPattern

    End Function

    ''' <summary>
    ''' Reads a pattern item by item into the ByRef fields. An item naming a control type sets eType
    ''' and, when bGetDefaults is True, loads that type's defaults, so later items override them.
    ''' Other items are matched by case-insensitive prefix. Numbers and flags come from Val of the
    ''' text after the key, and strings from the text after the key and its '|'. Example:
    ''' &lt;StartBackColor255&gt; sets 255, &lt;name|OK&gt; sets OK and &lt;enable0&gt; sets False.
    ''' Unknown items are ignored.
    ''' </summary>
    Public Sub ParseControlPattern(ByVal sPattern As String, ByRef eType As CyrazoControlType, ByRef nWidth As Single, ByRef nHeight As Single, ByRef sName As String, ByRef sTag As String, ByRef lStartBackColor As Integer, ByRef lEndBackColor As Integer, ByRef lHighlightColor As Integer, ByRef lTextFillColor As Integer, ByRef lTextPathColor As Integer, ByRef iStyle As Short, ByRef sCaption As String, ByRef sFontName As String, ByRef nFontScale As Single, ByRef bFontBold As Boolean, ByRef bFontItalic As Boolean, ByRef bFontUnderline As Boolean, ByRef bFontStrikeOut As Boolean, ByRef lFontCharset As Integer, ByRef nOpacity As Single, ByRef bEnable As Boolean, ByRef bPrintable As Boolean, ByRef iBorder As Short, ByRef sTooltipText As String, ByRef bVisible As Boolean, ByRef bLocked As Boolean, ByRef iMousePointer As Integer, ByRef sMouseIcon As String, ByRef sPicture As String, ByRef sDisablePicture As String, ByRef sDownPicture As String, ByRef sHighlightedPicture As String, ByRef iMaxLength As Short, ByRef iMutliLines As Integer, ByRef sText As String, ByRef iScrollBars As Short, ByRef iValue As Short, ByRef sList() As String, ByRef lItemData() As Integer, ByRef bSorted As Boolean, ByRef iAlignment As Short, ByRef iDecimals As Short, ByRef iLayoutStyle As Short, ByRef bUseCustomColors As Boolean, ByRef sIcon As String, ByRef iDropDownHeight As Integer, ByVal bGetDefaults As Boolean, ByRef mIndex As Integer)

        Dim sP As String
        Dim iPos As Short
        Dim iPosEnd As Short

        iPos = InStr(sPattern, "<")
        While iPos

            ' An item ends at the next '>', but when that '>' is directly followed by another '>',
            ' the search continues past the pair. Example: in <Text|a>>b> the first '>' is
            ' followed by '>', so the end moves to the last '>' and the item text becomes
            ' Text|a>>b.
            iPosEnd = InStr(iPos + 1, sPattern, ">")
            While Mid(sPattern, iPosEnd + 1, 1) = ">" And iPosEnd <> 0
                iPosEnd = InStr(iPosEnd + 2, sPattern, ">")
            End While

            sP = Mid(sPattern, iPos + 1, iPosEnd - iPos - 1)
            ' The type tests form a nested chain. Each level tests one opening name and, in its
            ' ElseIf, goes deeper only when the item is not that type's closing name. Reaching the
            ' innermost level means the item is a property.
            If UCase(Left(sP, Len(c_button))) = UCase(c_button) Then
                eType = CyrazoControlType.Button
                ' Defaults load at the type item. GetControlPattern always writes that item first,
                ' so every property item after it overrides the default.
                If bGetDefaults Then _
                    Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                    lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                    lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                    iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                    iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

            ElseIf UCase(Left(sP, Len(c_button_end))) <> UCase(c_button_end) Then
                If UCase(Left(sP, Len(c_textbox))) = UCase(c_textbox) Then
                    eType = CyrazoControlType.TextBox
                    If bGetDefaults Then _
                        Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                        lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                        lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                        iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                        iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

                ElseIf UCase(Left(sP, Len(c_textbox_end))) <> UCase(c_textbox_end) Then
                    If UCase(Left(sP, Len(c_combobox))) = UCase(c_combobox) Then
                        eType = CyrazoControlType.ComboBox

                        If bGetDefaults Then _
                            Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                            lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                            lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                            iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                            iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

                    ElseIf UCase(Left(sP, Len(c_combobox_end))) <> UCase(c_combobox_end) Then
                        If UCase(Left(sP, Len(c_checkbox))) = UCase(c_checkbox) Then
                            eType = CyrazoControlType.CheckBox

                            If bGetDefaults Then _
                                Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                                lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                                lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                                iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                                iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

                        ElseIf UCase(Left(sP, Len(c_checkbox_end))) <> UCase(c_checkbox_end) Then

                            If UCase(Left(sP, Len(c_Option))) = UCase(c_Option) Then
                                eType = CyrazoControlType.CheckOption

                                If bGetDefaults Then _
                                    Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                                    lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                                    lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                                    iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                                    iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

                            ElseIf UCase(Left(sP, Len(c_Option_end))) <> UCase(c_Option_end) Then
                                If UCase(Left(sP, Len(c_picturebox))) = UCase(c_picturebox) Then
                                    eType = CyrazoControlType.PictureBox

                                    If bGetDefaults Then _
                                        Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                                        lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                                        lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                                        iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                                        iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

                                ElseIf UCase(Left(sP, Len(c_picturebox_end))) <> UCase(c_picturebox_end) Then
                                    If UCase(Left(sP, Len(c_label))) = UCase(c_label) Then
                                        eType = CyrazoControlType.Label

                                        If bGetDefaults Then _
                                            Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                                            lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                                            lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                                            iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                                            iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)

                                    ElseIf UCase(Left(sP, Len(c_label_end))) <> UCase(c_label_end) Then
                                        If UCase(Left(sP, Len(c_form))) = UCase(c_form) Then
                                            eType = CyrazoControlType.Form

                                            If bGetDefaults Then _
                                                Call GetDefaults(eType, lStartBackColor, lEndBackColor, lHighlightColor, _
                                                lTextFillColor, lTextPathColor, iStyle, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, _
                                                lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, _
                                                iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, iMaxLength, iMutliLines, iScrollBars, _
                                                iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, mIndex)
                                        ElseIf UCase(Left(sP, Len(c_form_end))) <> UCase(c_form_end) Then

                                            ' Order matters where one name begins another:
                                            ' TextFillColor and TextPathColor are tested before
                                            ' Text, which would otherwise capture them.
                                            If UCase(Left(sP, Len(c_width))) = UCase(c_width) Then
                                                nWidth = Val(Mid(sP, Len(c_width) + 1))
                                            ElseIf UCase(Left(sP, Len(c_height))) = UCase(c_height) Then
                                                nHeight = Val(Mid(sP, Len(c_height) + 1))
                                            ElseIf UCase(Left(sP, Len(c_name))) = UCase(c_name) Then
                                                ' The +2 skips both the key and the '|' separator.
                                                ' Numeric items use +1 because no separator is
                                                ' written for them.
                                                sName = Mid(sP, Len(c_name) + 2)

                                            ElseIf UCase(Left(sP, Len(c_tag))) = UCase(c_tag) Then
                                                sTag = Mid(sP, Len(c_tag) + 2)
                                                ' Only tag, caption, tooltip and text undo the &lt
                                                ' and &gt escapes; names, font names, icon and
                                                ' picture paths are taken verbatim.
                                                Replacement(sTag, "&lt", "<")
                                                Replacement(sTag, "&gt", ">")

                                            ElseIf UCase(Left(sP, Len(c_Decimals))) = UCase(c_Decimals) Then
                                                iDecimals = Val(Mid(sP, Len(c_Decimals) + 1))

                                            ElseIf UCase(Left(sP, Len(c_StartBackColor))) = UCase(c_StartBackColor) Then
                                                lStartBackColor = Val(Mid(sP, Len(c_StartBackColor) + 1))
                                            ElseIf UCase(Left(sP, Len(c_EndBackColor))) = UCase(c_EndBackColor) Then
                                                lEndBackColor = Val(Mid(sP, Len(c_EndBackColor) + 1))

                                            ElseIf UCase(Left(sP, Len(c_HighlightColor))) = UCase(c_HighlightColor) Then
                                                lHighlightColor = Val(Mid(sP, Len(c_HighlightColor) + 1))

                                            ElseIf UCase(Left(sP, Len(c_TextFillColor))) = UCase(c_TextFillColor) Then
                                                lTextFillColor = Val(Mid(sP, Len(c_TextFillColor) + 1))
                                            ElseIf UCase(Left(sP, Len(c_TextPathColor))) = UCase(c_TextPathColor) Then
                                                lTextPathColor = Val(Mid(sP, Len(c_TextPathColor) + 1))
                                            ElseIf UCase(Left(sP, Len(c_style))) = UCase(c_style) Then
                                                iStyle = Val(Mid(sP, Len(c_style) + 1))
                                            ElseIf UCase(Left(sP, Len(c_caption))) = UCase(c_caption) Then
                                                sCaption = Mid(sP, Len(c_caption) + 2)
                                                Replacement(sCaption, "&lt", "<")
                                                Replacement(sCaption, "&gt", ">")

                                            ElseIf UCase(Left(sP, Len(c_FontName))) = UCase(c_FontName) Then
                                                sFontName = Mid(sP, Len(c_FontName) + 2)

                                            ElseIf UCase(Left(sP, Len(C_FontScale))) = UCase(C_FontScale) Then
                                                nFontScale = Val(Mid(sP, Len(C_FontScale) + 1))
                                            ElseIf UCase(Left(sP, Len(c_FontBold))) = UCase(c_FontBold) Then
                                                bFontBold = Val(Mid(sP, Len(c_FontBold) + 1))
                                            ElseIf UCase(Left(sP, Len(c_FontItalic))) = UCase(c_FontItalic) Then
                                                bFontItalic = Val(Mid(sP, Len(c_FontItalic) + 1))
                                            ElseIf UCase(Left(sP, Len(c_FontUnderline))) = UCase(c_FontUnderline) Then
                                                bFontUnderline = Val(Mid(sP, Len(c_FontUnderline) + 1))
                                            ElseIf UCase(Left(sP, Len(c_FontStrikeOut))) = UCase(c_FontStrikeOut) Then
                                                bFontStrikeOut = Val(Mid(sP, Len(c_FontStrikeOut) + 1))
                                            ElseIf UCase(Left(sP, Len(c_FontCharset))) = UCase(c_FontCharset) Then
                                                lFontCharset = Val(Mid(sP, Len(c_FontCharset) + 1))

                                            ElseIf UCase(Left(sP, Len(c_opacity))) = UCase(c_opacity) Then
                                                nOpacity = Val(Mid(sP, Len(c_opacity) + 1))
                                            ElseIf UCase(Left(sP, Len(c_enable))) = UCase(c_enable) Then
                                                bEnable = Val(Mid(sP, Len(c_enable) + 1))
                                            ElseIf UCase(Left(sP, Len(c_printable))) = UCase(c_printable) Then
                                                bPrintable = Val(Mid(sP, Len(c_printable) + 1))
                                            ElseIf UCase(Left(sP, Len(c_border))) = UCase(c_border) Then
                                                iBorder = Val(Mid(sP, Len(c_border) + 1))
                                            ElseIf UCase(Left(sP, Len(c_TooltipText))) = UCase(c_TooltipText) Then
                                                sTooltipText = Mid(sP, Len(c_TooltipText) + 2)
                                                Replacement(sTooltipText, "&lt", "<")
                                                Replacement(sTooltipText, "&gt", ">")
                                            ElseIf UCase(Left(sP, Len(c_visible))) = UCase(c_visible) Then
                                                bVisible = Val(Mid(sP, Len(c_visible) + 1))
                                            ElseIf UCase(Left(sP, Len(c_locked))) = UCase(c_locked) Then
                                                bLocked = Val(Mid(sP, Len(c_locked) + 1))

                                            ElseIf UCase(Left(sP, Len(c_MousePointer))) = UCase(c_MousePointer) Then
                                                iMousePointer = Val(Mid(sP, Len(c_MousePointer) + 1))
                                            ElseIf UCase(Left(sP, Len(c_MouseIcon))) = UCase(c_MouseIcon) Then
                                                sMouseIcon = Mid(sP, Len(c_MouseIcon) + 2)

                                            ElseIf UCase(Left(sP, Len(c_picture))) = UCase(c_picture) Then
                                                sPicture = Mid(sP, Len(c_picture) + 2)
                                            ElseIf UCase(Left(sP, Len(c_DisablePicture))) = UCase(c_DisablePicture) Then
                                                sDisablePicture = Mid(sP, Len(c_DisablePicture) + 2)
                                            ElseIf UCase(Left(sP, Len(c_DownPicture))) = UCase(c_DownPicture) Then
                                                sDownPicture = Mid(sP, Len(c_DownPicture) + 2)
                                            ElseIf UCase(Left(sP, Len(c_HighlightedPicture))) = UCase(c_HighlightedPicture) Then
                                                sHighlightedPicture = Mid(sP, Len(c_HighlightedPicture) + 2)

                                            ElseIf UCase(Left(sP, Len(c_MaxLength))) = UCase(c_MaxLength) Then
                                                iMaxLength = Val(Mid(sP, Len(c_MaxLength) + 1))
                                            ElseIf UCase(Left(sP, Len(c_MultiLine))) = UCase(c_MultiLine) Then
                                                iMutliLines = Val(Mid(sP, Len(c_MultiLine) + 1))
                                            ElseIf UCase(Left(sP, Len(c_Text))) = UCase(c_Text) Then
                                                sText = Mid(sP, Len(c_Text) + 2)
                                                Replacement(sText, "&lt", "<")
                                                Replacement(sText, "&gt", ">")

                                            ElseIf UCase(Left(sP, Len(c_Value))) = UCase(c_Value) Then
                                                iValue = Val(Mid(sP, Len(c_Value) + 1))
                                            ElseIf UCase(Left(sP, Len(c_ScrollBars))) = UCase(c_ScrollBars) Then
                                                iScrollBars = Val(Mid(sP, Len(c_ScrollBars) + 1))

                                            ElseIf UCase(Left(sP, Len(c_List))) = UCase(c_List) Then
                                                ' List items are split on '|' by GetToken into
                                                ' sList.
                                                GetToken(Mid(sP, Len(c_List) + 2), sList, "|")
                                            ElseIf UCase(Left(sP, Len(c_Sorted))) = UCase(c_Sorted) Then
                                                bSorted = Val(Mid(sP, Len(c_Sorted) + 1))
                                            ElseIf UCase(Left(sP, Len(c_DropDownHeight))) = UCase(c_DropDownHeight) Then
                                                iDropDownHeight = Val(Mid(sP, Len(c_DropDownHeight) + 1))

                                            ElseIf UCase(Left(sP, Len(c_Alignment))) = UCase(c_Alignment) Then
                                                iAlignment = CInt(Val(Mid(sP, Len(c_Alignment) + 1)))

                                            ElseIf UCase(Left(sP, Len(c_LayoutStyle))) = UCase(c_LayoutStyle) Then
                                                iLayoutStyle = Val(Mid(sP, Len(c_LayoutStyle) + 1))
                                            ElseIf UCase(Left(sP, Len(c_UseCustomColors))) = UCase(c_UseCustomColors) Then
                                                bUseCustomColors = Val(Mid(sP, Len(c_UseCustomColors) + 1))
                                            ElseIf UCase(Left(sP, Len(c_Icon))) = UCase(c_Icon) Then
                                                sIcon = Mid(sP, Len(c_Icon) + 2)

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' The search for the next '<' starts at this item's closing '>', so any text between
            ' items is ignored.
            iPos = InStr(iPosEnd, sPattern, "<")
        End While

    End Sub

    ''' <summary>
    ''' Draws a control straight from its pattern. It parses the pattern with defaults loaded, then
    ''' calls ControlLayout with the parsed values, passing the layout style, custom-colour flag,
    ''' icon, drop-down height and the controlDx/controlDy offsets as the six optional arguments.
    ''' bListIsOpen and the list line values are locals, so every call starts with the list closed
    ''' and no list position is kept between calls. Returns ControlLayout's result.
    ''' </summary>
    Public Function PlayControl(ByRef hDC As Integer, ByRef lpPointX() As Single, ByRef lpPointY() As Single, ByRef pPoint() As modUpgradeFunctions.POINTAPI, ByRef lMax As Integer, ByRef sPattern As String, ByRef BackColor As Integer, ByRef lStatus As CyrazoControlStatus, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef TextX1 As Single, ByRef TextY1 As Single, ByRef TextX2 As Single, ByRef TextY2 As Single, ByRef controlDx As Single, ByRef controlDy As Single, ByRef mIndex As Integer) As Integer
        Dim eType As CyrazoControlType
        Dim nWidth, nHeight As Single
        Dim sName, sTag As String
        Dim lStartBackColor, lEndBackColor, lHighlightColor As Integer
        Dim lTextFillColor, lTextPathColor As Integer
        Dim iStyle As Short
        Dim sCaption, sFontName As String
        Dim nFontScale As Single
        Dim bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut As Boolean
        Dim lFontCharset As Integer
        Dim nOpacity As Single
        Dim bEnable, bPrintable As Boolean
        Dim iBorder As Short
        Dim sTooltipText As String
        Dim bVisible, bLocked As Boolean
        Dim iMousePointer As Integer
        Dim sMouseIcon, sPicture, sDisablePicture, sDownPicture, sHighlightedPicture As String
        Dim iMaxLength As Short
        Dim iMutliLines As Integer
        Dim sText As String
        Dim iScrollBars, iValue As Short
        Dim sList() As String
        Dim lItemData() As Integer
        Dim bSorted As Boolean
        Dim iAlignment As Short
        Dim bListIsOpen As Boolean
        Dim lDummyTopList, lDummyCurrentLine As Integer
        Dim iDecimals, iLayoutStyle As Short
        Dim bUseCustomColors As Boolean
        Dim sIcon As String
        Dim iDropDownHeight As Integer

        ParseControlPattern(sPattern, eType, nWidth, nHeight, sName, sTag, lStartBackColor, lEndBackColor, lHighlightColor, lTextFillColor, lTextPathColor, iStyle, sCaption, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, sHighlightedPicture, iMaxLength, iMutliLines, sText, iScrollBars, iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, True, mIndex)

        PlayControl = ControlLayout(hDC, lpPointX, lpPointY, pPoint, lMax, eType, sPattern, BackColor, lStatus, ParentHandle, Index, bListIsOpen, lDummyTopList, lDummyCurrentLine, nWidth, nHeight, sName, sTag, lStartBackColor, lEndBackColor, lHighlightColor, lTextFillColor, lTextPathColor, iStyle, sCaption, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, nOpacity, bEnable, bLocked, bPrintable, iBorder, bVisible, iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, sHighlightedPicture, iMaxLength, iMutliLines, sText, iScrollBars, iValue, sList, lItemData, bSorted, iAlignment, TextX1, TextY1, TextX2, TextY2, iDecimals, mIndex, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, controlDx, controlDy)

    End Function

    ''' <summary>
    ''' Returns the control type named in a pattern by parsing the whole pattern with defaults. A
    ''' pattern without a type item gives 0, which ControlLayout treats as nothing to draw.
    ''' </summary>
    Public Function GetCyrazoControlType(ByVal sPattern As String, ByRef mIndex As Integer) As CyrazoControlType
        Dim eType As CyrazoControlType
        Dim nWidth, nHeight As Single
        Dim sName, sTag As String
        Dim lStartBackColor, lEndBackColor, lHighlightColor As Integer
        Dim lTextFillColor, lTextPathColor As Integer
        Dim iStyle As Short
        Dim sCaption, sFontName As String
        Dim nFontScale As Single
        Dim bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut As Boolean
        Dim lFontCharset As Integer
        Dim nOpacity As Single
        Dim bEnable, bPrintable As Boolean
        Dim iBorder As Short
        Dim sTooltipText As String
        Dim bVisible, bLocked As Boolean
        Dim iMousePointer As Integer
        Dim sMouseIcon, sPicture, sDisablePicture, sDownPicture, sHighlightedPicture As String
        Dim iMaxLength As Short
        Dim iMutliLines As Integer
        Dim sText As String
        Dim iScrollBars, iValue As Short
        Dim sList() As String
        Dim lItemData() As Integer
        Dim bSorted As Boolean
        Dim iAlignment, iDecimals, iLayoutStyle As Short
        Dim bUseCustomColors As Boolean
        Dim sIcon As String
        Dim iDropDownHeight As Integer

        ParseControlPattern(sPattern, eType, nWidth, nHeight, sName, sTag, lStartBackColor, lEndBackColor, lHighlightColor, lTextFillColor, lTextPathColor, iStyle, sCaption, sFontName, nFontScale, bFontBold, bFontItalic, bFontUnderline, bFontStrikeOut, lFontCharset, nOpacity, bEnable, bPrintable, iBorder, sTooltipText, bVisible, bLocked, iMousePointer, sMouseIcon, sPicture, sDisablePicture, sDownPicture, sHighlightedPicture, iMaxLength, iMutliLines, sText, iScrollBars, iValue, sList, lItemData, bSorted, iAlignment, iDecimals, iLayoutStyle, bUseCustomColors, sIcon, iDropDownHeight, True, mIndex)

        GetCyrazoControlType = eType

    End Function

End Module

' Builds a modal edit dialog at run time from an array of "label=value" or "label:value" lines,
' and forwards drawing, point, zoom and undo requests to the helper objects picked from their
' arrays by avIndex. InputSxdBox lays the dialog out in character cells and converts them to
' pixels from the size of text box 0, shows it, then writes the edited values back, checking
' numbers on "=" rows. ZoomXYScroll returns the scroll and page steps in the same four parameters
' that NewZoomZxy reads, and NewZoomZxy moves or grows the window before pushing it on the zoom
' stack. The NewDraw* methods write one record each and, when ukind is non-zero, push that last
' record on the undo stack. SpecialSxdChars packs the line segments for certain character codes,
' and GetTextBorder gives the transformed bounding box of a text.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Class cModSxd1

#Region "Variables Declaration"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads items from index 1 up; index 0 is ignored. On entry ans acts as a flag: only ans = 1
    ''' produces the OK and Esc button row. lTextWidth is ByRef, so the caller's variable is raised
    ''' to 100 when it was 0.
    ''' </summary>
    Public Sub InputSxdBox(ByRef bded() As String, _
                           ByRef ans As Short, _
                           ByRef viewcl As Short, _
                           Optional ByRef lTextWidth As Integer = 0)
        '*************************************************************
        'Inputs(editing) the array bded in a dialog box
        'Each element is a "label=value" or "label:value" line
        'The result returns in bded and ans=1 if OK is pressed
        '***************************************************************
        If oProp(avIndex).DialogEnabled = False Then
            ' With dialogs switched off, bded is returned untouched and ans reports that nothing
            ' was accepted.
            ans = 0
            Exit Sub
        End If
        oCyrazo(avIndex).fFormOn = True

        Dim frm As New frmDialog

        If lTextWidth = 0 Then lTextWidth = 100
        '--------------------------------

        Dim TextWI As Integer
        Dim TextHI As Integer
        Dim wScale As Single

        Dim ctrlIndexc As Short
        Dim ctrlIndexl As Short
        Dim ctrlIndext As Short
        Dim x1 As Single
        Dim y1 As Short
        Dim bx1 As Short, by1 As Short, bx2 As Short, by2 As Short

        Dim iLeft As Integer
        Dim ilMaxl As Integer
        Dim ifin As Integer
        Dim alin As Single
        Dim il As Single

        Dim tsize As Short
        Dim tstart As Short

        Dim tmplB As Short, tmprB As Short
        Dim tx3t As String
        Dim mhnText As String

        Dim ill As Short
        Dim sign As String
        Dim sign1 As String

        Dim xx1 As String
        Dim numOk As Short

        Dim iposll() As Single, irowl() As Single, lenrl() As Single, tx4() As Single

        Dim tx5() As Object, tx6() As Object
        Dim lDimBded As Short
        Dim positL As Single

        '-------- initializations --------
        tmplB = tx2 - tx1 + 1
        tmprB = ty2 - ty1 + 1
        tsize = 2
        tstart = 4
        '---------------------------------
        lDimBded = UBound(bded)
        Dim mFree As Short = 0
        Dim cy(lDimBded) As Object   'store the input text
        cy = VB6.CopyArray(bded)

        ' When there is at least one item, one extra row is added after the last item for the
        ' buttons. For example, UBound 3 gives rows 1 to 3 for the items and row 4 for the
        ' buttons.
        If lDimBded >= 1 Then lDimBded = lDimBded + 1 : mFree = 1
        ReDim tx5(lDimBded)
        ReDim iposll(lDimBded)
        ReDim tx6(lDimBded)
        ReDim tx4(lDimBded)        'column of the input text
        ReDim irowl(lDimBded)        'row in box 
        ReDim lenrl(lDimBded)        'string lenght
        Dim txtRow(lDimBded) As Short 'item index of each text box

        Dim ixposll(2, 2) As Object
        Dim iyposll(2, 2) As Object
        Dim charXY0(2) As Object

        ' The button row is drawn only when its iposll entry is -1, which happens only when the
        ' caller passed ans = 1.
        If mFree = 1 Then iposll(lDimBded) = -ans

        Dim lFSt As Short


        ' The box height is the number of rows plus tsize, clamped to the region, and yFSt centres
        ' it. For example, tmprB 25 and lFSt 6 give Int(19 / 2) = 9.
        lFSt = lDimBded + tsize

        If lFSt > tmprB Then lFSt = tmprB
        Dim yFSt As Short = CShort(Int((tmprB - lFSt) / 2))
        Dim xFSt As Short, ibsps As Short = 0
        Dim mB As Short

        ' The box width is the longest item plus 4, clamped, and then centred the same way. Item
        ' lengths 8 and 12 give ibsps = 16.
        For mB = 1 To lDimBded - mFree
            If Len(bded(mB)) > ibsps Then ibsps = Len(bded(mB))
        Next
        ibsps = ibsps + 4
        If ibsps > tmplB Then ibsps = tmplB
        xFSt = CShort(Int((tmplB - ibsps) / 2))

        x1 = xrv
        If init = 1 Then y1 = viewcl

        bx1 = tx1 + xFSt
        by1 = ty1 + yFSt

        ' bx2 is the right edge in cells. It caps how many characters of each value are read
        ' further down.
        bx2 = tx1 + xFSt + ibsps - 1
        by2 = ty1 + yFSt + lFSt - 1 + mFree

        mhnText = vbNullString
        oModSxd2(avIndex).sxdputmhn(mhnText)

        mhnText = vbNullString
        oModLb1(avIndex).EraseMhnSxd()

        'Gets the position of the start of the characters

        Dim ioff0 As Short = CShort(tx1 + xFSt + tstart / 2)

        positL = 0
        sign = vbNullString
        ill = 0

        Dim grpLSt As String

        ' One cell is the width of text box 0 by 1.2 times its height, so rows get some spacing. A
        ' box 20 pixels high gives rows 24 pixels apart.
        wScale = 1
        Dim hScale As Single = 1.2F
        TextWI = CInt(wScale * frm.TXT_dialog(0).Width)
        TextHI = CInt(hScale * frm.TXT_dialog(0).Height)
        Dim lTextHeight As Integer = frm.Height
        ' The column origin for the form layout is 1, so (ioff0 - 1) * TextWI puts the first
        ' column at pixel 0.
        ioff0 = 1

        For mB = 1 To lDimBded
            ' yFSt is reused here as the row number within the form.
            yFSt = mB
            If iposll(mB) = -1 Then
                ' Button row. It loads CMD_dialog 1 and 2 and places a separator line half a row
                ' above them.
                tx3t = New String(Chr(196), ibsps - 4)
                frm.LINE_dialog.Location = New System.Drawing.Point((ioff0 - 1) * TextWI, CInt((yFSt - 0.5) * TextHI))

                ill = 2
                charXY0(1) = " OK "
                charXY0(2) = " Esc "
                tx3t = charXY0(1)
                ctrlIndexc = ctrlIndexc + 1
                frm.CMD_dialog.Load(ctrlIndexc)
                grpLSt = charXY0(1)
                wingreek(grpLSt)
                frm.CMD_dialog(ctrlIndexc).Text = grpLSt

                frm.CMD_dialog(ctrlIndexc).Width = Len(grpLSt) * TextWI
                frm.CMD_dialog(ctrlIndexc).Left = (ioff0 - 1) * TextWI + TextWI
                frm.CMD_dialog(ctrlIndexc).Top = yFSt * TextHI

                ' ixposll and iyposll keep the button extents in cells. With ioff0 = 1 and " OK "
                ' (4 characters), OK ends at column 4 and Esc is placed at (4 + 1 + 1) * TextWI,
                ' i.e. 6 cells in.
                ixposll(1, 1) = ioff0
                iyposll(1, 1) = yFSt + 1

                ixposll(1, 2) = ioff0 + Len(tx3t) - 1
                iyposll(1, 2) = yFSt + 1
                tx3t = charXY0(2)
                ctrlIndexc = ctrlIndexc + 1
                frm.CMD_dialog.Load(ctrlIndexc)
                grpLSt = charXY0(2)
                wingreek(grpLSt)
                frm.CMD_dialog(ctrlIndexc).Text = grpLSt
                frm.CMD_dialog(ctrlIndexc).Width = Len(grpLSt) * TextWI
                frm.CMD_dialog(ctrlIndexc).Left = CInt((ixposll(1, 2) + 1) * TextWI + TextWI)
                frm.CMD_dialog(ctrlIndexc).Top = yFSt * TextHI
                ixposll(2, 1) = ixposll(1, 2) + 2
                iyposll(2, 1) = yFSt + 1
                ixposll(2, 2) = ixposll(2, 1) + Len(tx3t) - 1
                iyposll(2, 2) = yFSt + 1
                tx3t = vbNullString
                ' Counting the two buttons in positL means the "no separator" check further down
                ' can end the dialog only when no button row was built.
                positL = positL + ill
            ElseIf Len(bded(mB)) <> 0 Then
                ' An underscore after position 1 cuts the line at it and sets the tx5 flag, so
                ' "Name=Bob_x" becomes "Name=Bob".
                alin = InStr(bded(mB), "_")
                If alin > 1 Then
                    tx5(mB) = 1
                    bded(mB) = Mid(bded(mB), 1, alin - 1)
                End If
                il = 0
                ' An "=" marks the row as numeric (iposll 1) and a ":" marks it as free text
                ' (iposll 2). ":" is tested second, so in "a=b:c" it wins: il = 4 and iposll = 2.
                alin = InStr(bded(mB), "=")

                If alin Then
                    iposll(mB) = 1
                    il = alin
                End If

                alin = InStr(bded(mB), ":")
                If alin Then ' If there is ":" in the current string
                    iposll(mB) = 2
                    il = alin
                End If

                If il Then
                    positL = positL + 1
                    ' The value starts two characters after the separator, skipping the character
                    ' right after it. "Age= 30" gives il = 4 and the value "30". tx4 holds the
                    ' value column and lenrl caps its length at the right edge minus 2.
                    tx4(mB) = ioff0 + il + 1
                    irowl(mB) = yFSt
                    lenrl(mB) = bx2 - tx4(mB) - 2
                    tx6(positL) = mB
                    sign = Mid(bded(mB), il + 2, lenrl(mB))
                    ' The label text is the part before the separator, right-trimmed, then the
                    ' separator itself and two spaces.
                    sign1 = RTrim(Mid(bded(mB), 1, il - 1)) & Mid(bded(mB), il, 1) & "  "
                End If
                '------------------------------------
                ctrlIndexl = ctrlIndexl + 1
                frm.LAB_dialog.Load(ctrlIndexl)
                grpLSt = sign1
                wingreek(grpLSt)
                frm.LAB_dialog(ctrlIndexl).Text = grpLSt
                frm.LAB_dialog(ctrlIndexl).Left = (ioff0 - 1) * TextWI
                frm.LAB_dialog(ctrlIndexl).Top = CInt((yFSt - 0.9) * TextHI)
                ' ilMaxl tracks the rightmost label edge so far. Text boxes start there and are
                ' re-aligned to the final value once all rows are built.
                If ilMaxl < frm.LAB_dialog(ctrlIndexl).Left + frm.LAB_dialog(ctrlIndexl).Width Then _
                ilMaxl = frm.LAB_dialog(ctrlIndexl).Left + frm.LAB_dialog(ctrlIndexl).Width
                '----------------------------------------------------
                ctrlIndext = ctrlIndext + 1
                ' txtRow maps each text box index to its item, because rows with empty strings get
                ' no box. Items "a=1", "" and "b=2" give box 1 for item 1 and box 2 for item 3.
                txtRow(ctrlIndext) = mB
                frm.TXT_dialog.Load(ctrlIndext)
                grpLSt = sign
                wingreek(grpLSt)
                frm.TXT_dialog(ctrlIndext).Text = grpLSt
                frm.TXT_dialog(ctrlIndext).SelectionStart = 0
                frm.TXT_dialog(ctrlIndext).Left = ilMaxl
                ' The box takes lTextWidth when the value column in pixels is narrower. With
                ' TextWI 8 and tx4 10, 80 < 100, so the width is 100.
                If TextWI * tx4(mB) < lTextWidth And lTextWidth <> 0 Then
                    frm.TXT_dialog(ctrlIndext).Width = lTextWidth
                Else
                    frm.TXT_dialog(ctrlIndext).Width = CInt(TextWI * tx4(mB))
                End If
                frm.TXT_dialog(ctrlIndext).Top = (yFSt - 1) * TextHI
                ' From here bded holds only the bare value for this row, even if the user presses
                ' Esc. Only the failed number check restores the labelled lines.
                bded(mB) = sign : sign = vbNullString
            End If
        Next
        If positL = 0 Then        ' Dialog text must contain = or : characters
            ans = 0
            GoTo kath
        End If

        Dim iCtrl As Short

        For iCtrl = 1 To ctrlIndexl
            frm.LAB_dialog(iCtrl).Visible = True
        Next

        For iCtrl = 1 To ctrlIndext

            ' All text boxes are moved to the widest label edge. iLeft and ifin collect the right
            ' and bottom extents used to size the form.
            frm.TXT_dialog(iCtrl).Left = ilMaxl
            If iLeft < frm.TXT_dialog(iCtrl).Left + frm.TXT_dialog(iCtrl).Width Then iLeft = frm.TXT_dialog(iCtrl).Left + frm.TXT_dialog(iCtrl).Width
            If ifin < frm.TXT_dialog(iCtrl).Top + frm.TXT_dialog(iCtrl).Height Then ifin = frm.TXT_dialog(iCtrl).Top + frm.TXT_dialog(iCtrl).Height
            frm.TXT_dialog(iCtrl).Visible = True
        Next
        ' When there are two buttons and the text boxes reach past Esc, Esc is moved so that its
        ' right edge sits one cell short of iLeft.
        If ctrlIndexc > 1 AndAlso iLeft > frm.CMD_dialog(ctrlIndexc).Left + frm.CMD_dialog(ctrlIndexc).Width Then _
            frm.CMD_dialog(ctrlIndexc).Left = iLeft - frm.CMD_dialog(ctrlIndexc).Width - TextWI
        For iCtrl = 1 To ctrlIndexc
            If iLeft < frm.CMD_dialog(iCtrl).Left + frm.CMD_dialog(iCtrl).Width Then iLeft = frm.CMD_dialog(iCtrl).Left + frm.CMD_dialog(iCtrl).Width
            If ifin < frm.CMD_dialog(iCtrl).Top + frm.CMD_dialog(iCtrl).Height Then ifin = frm.CMD_dialog(iCtrl).Top + frm.CMD_dialog(iCtrl).Height
            frm.CMD_dialog(iCtrl).Visible = True
        Next

        ' The separator line runs from its left edge to the rightmost control and is 1 pixel high.
        If ctrlIndexc Then frm.LINE_dialog.Size = New System.Drawing.Size(iLeft - frm.LINE_dialog.Location.X, 1) : frm.LINE_dialog.Visible = True
        frm.Width = iLeft + TextWI
        ' The form gets one cell of right margin and 1.5 rows plus 8 pixels below the lowest
        ' control.
        frm.Height = CInt(ifin + 1.5 * TextHI + 8)

        Dim tVert, tHor As Integer

        tVert = CInt((Screen.PrimaryScreen.Bounds.Height - frm.Height) / 2)
        tHor = CInt((Screen.PrimaryScreen.Bounds.Width - frm.Width) / 2)

        ' The form is centred on the primary screen only when it fits. A form larger than the
        ' screen keeps its default position.
        If tHor > 0 Then frm.Left = tHor
        If tVert > 0 Then frm.Top = tVert
        frm.ShowDialog()

        If frm.fOk Then
            ans = 1
            For iCtrl = 1 To ctrlIndext
                ' rText is read by text box index, and txtRow maps each index back to its item.
                sign = frm.rText(iCtrl)
                ' Only "=" rows go through the number check, with "+-" passed as the extra
                ' characters.
                If iposll(txtRow(iCtrl)) = 1 Then
                    xx1 = "+-"
                    CheckIfStrIsNumber(sign, numOk, xx1)
                    If numOk = 0 Then
                        hxos()
                        ' On the first failing value, hxos is called and bded is restored from cy.
                        ' Values already written for earlier rows are replaced by the original
                        ' lines, and the remaining rows are skipped.
                        ans = 0 : bded = VB6.CopyArray(cy)
                        GoTo kath
                    End If
                End If
                ' Each value goes back to the item its text box was made for.
                bded(txtRow(iCtrl)) = sign
            Next
        Else
            ans = 0
        End If
' Both the no-separator exit and the failed check jump here, so the form is disposed on every path
' after it was created.
kath:
        cy = Nothing
        tx5 = Nothing
        iposll = Nothing
        tx6 = Nothing
        tx4 = Nothing
        irowl = Nothing
        lenrl = Nothing
        ixposll = Nothing
        iyposll = Nothing
        charXY0 = Nothing


        frm.Dispose()
        frm = Nothing

    End Sub


    Public Sub EnimerosiXYZ _
    (ByRef ssegkm As Short, _
     ByRef soff0 As Short, _
     ByRef ena As Short, _
     ByRef tria As Short, _
     ByRef tesera As Short, _
     ByRef pente As Short, _
     ByRef eji As Short, _
     ByRef epta As Short, _
     ByRef okto As Short, _
     ByRef ennea As Short, _
     ByRef xyz1() As Single, _
     ByRef xyzC() As Single, _
     ByRef xyzR() As Single, _
     ByRef xyzE1() As Single, _
     ByRef xyzE2() As Single, _
     ByRef xyzE3() As Single, _
     ByRef xyzE4() As Single, _
     ByRef xyzE5() As Single, _
     ByRef IsArc As Short, _
     ByRef IsText As Short)
        ' xyz1 always goes out with ena. The four arc arrays follow only when IsArc = 1, and the
        ' three text arrays only when IsArc and IsText are both 1, so IsText has no effect without
        ' IsArc.
        oModSxd2(avIndex).putsxdXYZpoints2(ssegkm, soff0, ena, xyz1)
        If IsArc = 1 Then
            oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, tria, xyzC)
            oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, tesera, xyzR)
            oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, pente, xyzE1)
            oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, eji, xyzE2)
            '---------
            If IsText = 1 Then
                oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, epta, xyzE3)
                oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, okto, xyzE4)
                oModSxd2(avIndex).putsxdXYZpoints(ssegkm, soff0, ennea, xyzE5)
            End If
            '----------------
        End If

    End Sub

    Public Sub SetNewblockrange _
    (ByRef xyz1() As Single, _
     ByRef dminx1 As Single, _
     ByRef dminy1 As Single, _
     ByRef dmaxx1 As Single, _
     ByRef dmaxy1 As Single, _
     ByRef e As Single, _
     ByRef NewBlRange As Short)

        ' NewBlRange is set to 2 before the test, so it is 2 even on the early exit.
        NewBlRange = 2
        ' If any bound still equals ±e, the bounds are left out. Otherwise elements 1, 2, 4 and 5
        ' of xyz1 go to Equal4Single together with the four bounds, skipping element 3.
        If dmaxx1 = e Or dminx1 = -e Or dmaxy1 = e Or dminy1 = -e Then Exit Sub
        Equal4Single(xyz1(1), xyz1(2), xyz1(4), xyz1(5), dminx1, dminy1, dmaxx1, dmaxy1)
    End Sub

    Public Sub NewZoomZxy _
    (ByRef energty As Short, _
    ByRef Xsclorll As Single, _
    ByRef Ysclorll As Single, _
    ByRef Ysclorllp As Single, _
    ByRef Xsclorllp As Single, _
    ByRef zx1 As Single, _
    ByRef zx2 As Single, _
    ByRef zy1 As Single, _
    ByRef zy2 As Single, _
    ByRef wdminx As Single, _
    ByRef wdmaxx As Single, _
    ByRef wdminy As Single, _
    ByRef wdmaxy As Single, _
    ByRef fSetFirstZoom As Boolean)

        ' fSetFirstZoom is cleared on every call, whichever code is given.
        fSetFirstZoom = False
        ' Codes -72, -80, -75 and -77 shift the window by one step, on y for the first two and on
        ' x for the other two.
        If energty = -72 Then
            zy1 = zy1 - Ysclorll
            zy2 = zy2 - Ysclorll
        ElseIf energty = -80 Then
            zy1 = zy1 + Ysclorll
            zy2 = zy2 + Ysclorll
        ElseIf energty = -75 Then
            zx1 = zx1 - Xsclorll
            zx2 = zx2 - Xsclorll
        ElseIf energty = -77 Then
            zx1 = zx1 + Xsclorll
            zx2 = zx2 + Xsclorll

        ElseIf energty = -73 Then
            ' The paging codes make the new window start at the old edge and extend by one page.
            ' With zy1 0, zy2 100 and Ysclorllp 50, code -73 gives zy1 100 and zy2 50.
            zy1 = zy2
            zy2 = zy2 - Ysclorllp
        ElseIf energty = -81 Then
            zy2 = zy1
            zy1 = zy1 + Ysclorllp
        ElseIf energty = -115 Then
            zx2 = zx1
            zx1 = zx1 - Xsclorllp
        ElseIf energty = -116 Then
            zx1 = zx2
            zx2 = zx2 + Xsclorllp
        ElseIf energty = -117 And oDim(avIndex).PanOn Then
            zx1 = zx1 + oDim(avIndex).PanX
            zx2 = zx2 + oDim(avIndex).PanX
            zy1 = zy1 + oDim(avIndex).PanY
            zy2 = zy2 + oDim(avIndex).PanY

            If zx1 < wdminx Then wdminx = zx1
            If zx2 < wdminx Then wdminx = zx2
            If zx1 > wdmaxx Then wdmaxx = zx1
            If zx2 > wdmaxx Then wdmaxx = zx2
            If zy1 < wdminy Then wdminy = zy1
            If zy2 < wdminy Then wdminy = zy2
            If zy1 > wdmaxy Then wdmaxy = zy1
            If zy2 > wdmaxy Then wdmaxy = zy2
        ElseIf energty = -118 And oDim(avIndex).ZoomDynamicOn Then
            Dim tlPx As Single
            ' Dynamic zoom grows every side by the larger of PanX and PanY. With PanX 3 and PanY
            ' 5, each side moves out by 5 before SwapSingle gets the corners.
            If oDim(avIndex).PanX > oDim(avIndex).PanY Then tlPx = oDim(avIndex).PanX Else tlPx = oDim(avIndex).PanY

            zx1 = zx1 - tlPx
            zx2 = zx2 + tlPx
            zy1 = zy1 - tlPx
            zy2 = zy2 + tlPx
            SwapSingle(zx1, zy1, zx2, zy2)

            Dim tmpDeltX, tmpDeltY As Single
            tmpDeltX = Math.Abs(zx2 - zx1)
            tmpDeltY = Math.Abs(zy2 - zy1)

        End If
        ' Any other code, or -117 or -118 with its switch off, leaves the window unchanged, but it
        ' is still pushed. The flag is set both before and after the call, so it is True on return
        ' whatever AddToZoomStack does with it.
        oDim(avIndex).fNotAddInStack = True
        oModSxd(avIndex).AddToZoomStack(zx1, zy1, zx2, zy2)
        oDim(avIndex).fNotAddInStack = True

    End Sub

    Public Sub ZoomXYScroll _
    (ByRef xminv As Integer, _
                            ByRef yminv As Integer, _
                            ByRef charw As Short, _
                            ByRef charh As Integer, _
                            ByRef Xsclorll As Single, _
                            ByRef Ysclorll As Single, _
                            ByRef Ysclorllp As Single, _
                            ByRef Xsclorllp As Single)
        Dim AHEIGHT As Single
        Dim AWIDTH As Single
        Dim ZW1 As Single
        Dim ZW2 As Single
        Dim ZH1 As Single
        Dim ZH2 As Single
        Dim ZD As Single
        ' xminv and yminv are converted to Short here, so values above 32767 raise an overflow
        ' error.
        Dim ixm As Short = xminv
        Dim iym As Short = yminv
        ' Two points, one of them two character cells further on each axis, are converted to
        ' drawing coordinates. Their difference is the world size of two cells, which is the
        ' scroll step.
        oModSxd(avIndex).SxdMouseXY(ixm, iym, ZW1, ZH1, ZD)
        oModSxd(avIndex).SxdMouseXY(ixm + (2 * charw), iym + (2 * charh), ZW2, ZH2, ZD)
        Xsclorll = ZW2 - ZW1
        Ysclorll = ZH2 - ZH1
        ' A page step is half the visible rows or columns times the scroll step. ScaleHeight 600
        ' and charh 20 give 30 rows, so Ysclorllp = 15 * Ysclorll.
        AHEIGHT = oCyrazo(avIndex).ScaleHeight / charh
        Ysclorllp = Ysclorll * AHEIGHT / 2
        AWIDTH = oCyrazo(avIndex).ScaleWidth / Fnr(charw)
        Xsclorllp = Xsclorll * AWIDTH / 2

    End Sub


    Public Sub PutUndoString _
    (ByRef kind As Short, _
    ByRef SelectStr As String, _
    ByRef ContRedo As Short)

        Dim J As Short = 1
        Dim undoStr As String

        ' ContRedo = 2 stores the negated kind and resets ContRedo to 0, so only one record is
        ' marked this way. The reset happens even when SelectStr is empty and nothing is stored.
        If ContRedo = 2 Then
            undoStr = Mki(-kind) & SelectStr
            ContRedo = 0
        Else
            undoStr = Mki(kind) & SelectStr
        End If

        ' The record is Mki(kind) followed by the selection, and it goes to UndoBuffer only when
        ' the selection is not empty.
        If Len(SelectStr) Then UndoBuffer(J, undoStr)
        undoStr = Nothing

    End Sub

    Public Sub WriteLinesPoints _
    (ByRef x1 As Single, _
    ByRef y1 As Single, _
    ByRef z1 As Single, _
    ByRef x2 As Single, _
    ByRef y2 As Single, _
    ByRef z2 As Single)
        ' Forwards the two endpoints unchanged.
        oModSxd(avIndex).WriteLines(x1, y1, z1, x2, y2, z2)
    End Sub

    Public Sub NewDrawArc _
    (ByRef ukind As Short, _
     ByRef x1 As Single, _
    ByRef y1 As Single, _
    ByRef z1 As Single, _
    ByRef x2 As Single, _
    ByRef y2 As Single, _
    ByRef z2 As Single, _
    ByRef xc1 As Single, _
    ByRef yc1 As Single, _
    ByRef zc1 As Single, _
    ByRef xr1 As Single, _
    ByRef yr1 As Single, _
    ByRef zr1 As Single, _
    ByRef sProperties() As String)
        oModSxd(avIndex).WriteSxdArc(x1, y1, z1, x2, y2, z2, xc1, yc1, zc1, xr1, yr1, zr1, sProperties)
        ' A ukind of 0 writes the arc without any undo entry.
        If ukind Then oModSxd(avIndex).PushUndoLastRec(ukind)
    End Sub


    Public Sub NewDrawText _
    (ByRef ukind As Short, _
     ByRef TStyle As Short, _
    ByRef h As String, _
    ByRef X As Single, _
    ByRef Y As Single, _
    ByRef z As Single, _
    ByRef scalX As Single, _
    ByRef scalY As Single, _
    ByRef iTrns As Short, _
    ByRef tk2(,) As Single, _
    ByRef sProperties() As String, _
    ByRef tDrawStyle As Short)
        ' An empty text writes nothing and pushes no undo entry.
        If Len(h) = 0 Then Exit Sub
        ' TStyle -1 selects the default style and uses DTxtScl for both scales. All three are
        ' ByRef, so the caller's variables change too.
        If TStyle = -1 Then TStyle = DTStyle : scalX = DTxtScl : scalY = DTxtScl
        oModSxd(avIndex).WriteSxdText(TStyle, h, X, Y, z, scalX, scalY, iTrns, tk2, sProperties, tDrawStyle)

        If ukind Then
            oModSxd(avIndex).PushUndoLastRec(ukind)
        End If

    End Sub


    Public Sub NewDrawLine _
    (ByRef ukind As Short, _
    ByRef x1 As Single, _
    ByRef y1 As Single, _
    ByRef z1 As Single, _
    ByRef x2 As Single, _
    ByRef y2 As Single, _
    ByRef z2 As Single, _
    ByRef sProperties() As String, _
    Optional ByRef fNoPause As Boolean = False)

        ' When no undo kind is given and fNoPause is False, Pause is held True during the write
        ' and then set back to its previous value. With a non-zero ukind, Pause is not touched.
        Dim fp As Boolean = oHandle(avIndex).Pause
        If ukind = 0 And Not fNoPause Then oHandle(avIndex).Pause = True
        oModSxd(avIndex).WriteSxdLine(x1, y1, z1, x2, y2, z2, sProperties)

        If ukind Then
            oModSxd(avIndex).PushUndoLastRec(ukind)

        End If
        If ukind = 0 And Not fNoPause Then oHandle(avIndex).Pause = fp

    End Sub

    Public Sub NewDrawPolygon _
    (ByRef BoxOn As Short, _
    ByRef ukind As Short, _
    ByRef x1 As Single, _
    ByRef y1 As Single, _
    ByRef x2 As Single, _
    ByRef y2 As Single, _
    ByRef Rvt As Single, _
    ByRef Vnber As Single, _
    ByRef sProperties() As String)

        ' Same pattern as the other draw wrappers: write first, then push the last record only for
        ' a non-zero ukind.
        oModSxd(avIndex).WriteSxdPolygon(BoxOn, x1, y1, x2, y2, Rvt, Vnber, sProperties)
        If ukind Then
            oModSxd(avIndex).PushUndoLastRec(ukind)
        End If
    End Sub

    Public Sub NewDrawPolyLine _
    (ByRef ukind As Short, _
    ByRef polyStr As String, _
    ByRef sProperties() As String)

        ' polyStr is passed on as it is, with no check for an empty string.
        oModSxd(avIndex).WriteSxdPolyLine(polyStr, sProperties)

        If ukind Then
            oModSxd(avIndex).PushUndoLastRec(ukind)
        End If
    End Sub

    Public Sub SpecialSxdChars _
    (ByRef asci As Short, _
    ByRef Xw As Single, _
    ByRef Yw As Single, _
    ByRef ling As Short, _
    ByRef drw As String)

        ' The outputs are cleared first, so any code that is not handled returns ling = 0 and an
        ' empty drw.
        ling = 0
        drw = vbNullString

        If asci <> 256 And (asci < 176 Or asci > 223) Then Exit Sub

        ' Segments run from (vx, vy) to (vx1, vy1) in cell units: Xw by Yw, with dx and dy at the
        ' centre. Yh is a quarter cell, so Yw 10 gives Yh 2.5.
        Dim vx, vy, vx1, vy1, Yh, dx As Single, dy As Single
        dx = Xw * 0.5
        dy = Yw * 0.5
        Yh = Yw * 0.25
        Dim ked As Single, ps1 As Short
        Dim px2 As Short = 16


        ' Each segment takes px2 = 16 characters of drw, and ked is where the next one goes. Codes
        ' 219 to 223 match no branch and leave ling = 2 with 32 zero characters.
        ling = 2
        drw = New String(Chr(0), ling * px2)
        ked = 1
        ' Single segment: a full-height vertical line through the centre for 179 and 186, or a
        ' full-width horizontal line for 196 and 205.
        If asci = 179 Or asci = 186 Then
            ling = 1
            drw = New String(Chr(0), ling * px2)
            ked = 1
            vx = dx : vy = 0
            vx1 = dx : vy1 = Yw
            ps1 = 1 : GoTo SetLetterLine
        ElseIf asci = 196 Or asci = 205 Then
            ling = 1
            drw = New String(Chr(0), ling * px2)
            ked = 1
            vx = 0 : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 2 : GoTo SetLetterLine
        ElseIf asci = 218 Or asci = 201 Or asci = 213 Or asci = 214 Then
            vx = dx : vy = 0
            vx1 = dx : vy1 = dy
            ps1 = 3 : GoTo SetLetterLine
SetLetterLine_Ret3:
            vx = dx : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 4 : GoTo SetLetterLine
        ElseIf asci = 191 Or asci = 183 Or asci = 184 Or asci = 187 Then
            vx = dx : vy = 0
            vx1 = dx : vy1 = dy
            ps1 = 5 : GoTo SetLetterLine
SetLetterLine_Ret5:
            vx = dx : vy = dy
            vx1 = 0 : vy1 = dy
            ps1 = 6 : GoTo SetLetterLine
        ElseIf asci = 197 Or asci = 206 Or asci = 215 Or asci = 216 Then
            vx = dx : vy = 0
            vx1 = dx : vy1 = Yw
            ps1 = 7 : GoTo SetLetterLine
SetLetterLine_Ret7:
            vx = 0 : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 8 : GoTo SetLetterLine
        ElseIf asci = 192 Or asci = 200 Or asci = 211 Or asci = 212 Then
            vx = dx : vy = Yw
            vx1 = dx : vy1 = dy
            ps1 = 9 : GoTo SetLetterLine
SetLetterLine_Ret9:
            vx = dx : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 10 : GoTo SetLetterLine
        ElseIf asci = 217 Or asci = 188 Or asci = 189 Or asci = 190 Then
            vx = dx : vy = Yw
            vx1 = dx : vy1 = dy
            ps1 = 11 : GoTo SetLetterLine
SetLetterLine_Ret11:
            vx = dx : vy = dy
            vx1 = 0 : vy1 = dy
            ps1 = 12 : GoTo SetLetterLine
        ElseIf asci = 194 Or asci = 203 Or asci = 209 Or asci = 210 Then
            vx = dx : vy = 0
            vx1 = dx : vy1 = dy
            ps1 = 13 : GoTo SetLetterLine
SetLetterLine_Ret13:
            vx = 0 : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 14 : GoTo SetLetterLine
        ElseIf asci = 193 Or asci = 202 Or asci = 207 Or asci = 208 Then
            vx = dx : vy = Yw
            vx1 = dx : vy1 = dy
            ps1 = 15 : GoTo SetLetterLine
SetLetterLine_Ret15:
            vx = 0 : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 16 : GoTo SetLetterLine
        ElseIf asci = 195 Or asci = 204 Or asci = 198 Or asci = 199 Then
            vx = dx : vy = dy
            vx1 = Xw : vy1 = dy
            ps1 = 17 : GoTo SetLetterLine
SetLetterLine_Ret17:
            vx = dx : vy = 0
            vx1 = dx : vy1 = Yw
            ps1 = 18 : GoTo SetLetterLine
        ElseIf asci = 180 Or asci = 181 Or asci = 182 Or asci = 185 Then

            vx = dx : vy = dy
            vx1 = 0 : vy1 = dy
            ps1 = 19 : GoTo SetLetterLine
SetLetterLine_Ret19:
            vx = dx : vy = 0
            vx1 = dx : vy1 = Yw
            ps1 = 20 : GoTo SetLetterLine
        ElseIf asci = 176 Or asci = 177 Or asci = 178 Then
            ling = 4
            drw = New String(Chr(0), ling * px2)
            ked = 1
            vx = 0 : vy = 0
            vx1 = Xw : vy1 = 0
            ps1 = 21 : GoTo SetLetterLine
SetLetterLine_Ret21:
            vx = 0 : vy = 0
            vx1 = 0 : vy1 = Yw
            ps1 = 22 : GoTo SetLetterLine
SetLetterLine_Ret22:
            vx = 0 : vy = Yw
            vx1 = Xw : vy1 = Yw
            ps1 = 23 : GoTo SetLetterLine
SetLetterLine_Ret23:
            vx = Xw : vy = 0
            vx1 = Xw : vy1 = Yw
            ps1 = 24 : GoTo SetLetterLine
        ElseIf asci = 256 Then
            ling = 4
            drw = New String(Chr(0), ling * px2)
            ked = 1
            vx = 0 : vy = -Yh
            vx1 = Xw : vy1 = -Yh
            ps1 = 25 : GoTo SetLetterLine
SetLetterLine_Ret25:
            vx = 0 : vy = -Yh
            vx1 = 0 : vy1 = Yw
            ps1 = 26 : GoTo SetLetterLine
SetLetterLine_Ret26:
            vx = 0 : vy = Yw
            vx1 = Xw : vy1 = Yw
            ps1 = 27 : GoTo SetLetterLine
SetLetterLine_Ret27:
            vx = Xw : vy = -Yh
            vx1 = Xw : vy1 = Yw
            ps1 = 28 : GoTo SetLetterLine
        End If
        Exit Sub

' This acts as a local subroutine. It writes the segment at ked, moves ked on by 16, and uses ps1
' to jump back for the next segment or to exit after the glyph's last one. The message box is
' reached only with a ps1 value that no branch sets.
SetLetterLine:
        Mid(drw, ked, px2) = FnMks4(vx, vy, vx1, vy1)
        ked = ked + px2
        Select Case ps1
            Case 3 : GoTo SetLetterLine_Ret3
            Case 5 : GoTo SetLetterLine_Ret5
            Case 7 : GoTo SetLetterLine_Ret7
            Case 9 : GoTo SetLetterLine_Ret9
            Case 11 : GoTo SetLetterLine_Ret11
            Case 13 : GoTo SetLetterLine_Ret13
            Case 15 : GoTo SetLetterLine_Ret15
            Case 17 : GoTo SetLetterLine_Ret17
            Case 19 : GoTo SetLetterLine_Ret19
            Case 21 : GoTo SetLetterLine_Ret21
            Case 22 : GoTo SetLetterLine_Ret22
            Case 23 : GoTo SetLetterLine_Ret23
            Case 25 : GoTo SetLetterLine_Ret25
            Case 26 : GoTo SetLetterLine_Ret26
            Case 27 : GoTo SetLetterLine_Ret27
            Case 1, 2, 4, 6, 8, 10, 12, 14, 16, 18, 20, 24, 28 : Exit Sub
        End Select
        MsgBox("SetLetterLine_Ret error at SpecialSxdChars")
    End Sub

    Public Sub GetTextBorder _
    (ByRef h As String, _
    ByRef X As Single, _
    ByRef Y As Single, _
    ByRef z As Single, _
    ByRef scalX As Single, _
    ByRef scalY As Single, _
    ByRef TextWX As Single, _
    ByRef TextHY As Single, _
    ByRef t2(,) As Single, _
    ByRef tdminx As Single, _
    ByRef tdminy As Single, _
    ByRef tdminz As Single, _
    ByRef tdmaxx As Single, _
    ByRef tdmaxy As Single, _
    ByRef tdmaxz As Single)
        '------
        Dim xa, ya, xb, yb, xc, yc, xd, yd, lines, iWi, iHi As Single
        ' lines comes from howmanyinstr with Chr(13), and a result of 0 is raised to 1, so a
        ' single-line text still gets one row of height.
        howmanyinstr(h, Chr(13), lines)
        If lines = 0 Then lines = 1
        ' The width spans Len(h) - 1 character cells, counting every character including Chr(13).
        ' "ABC" with scalX 1 and TextWX 10 gives 20, and a one-character text gives zero width.
        iWi = scalX * TextWX * (Len(h) - 1)
        iHi = scalY * TextHY * lines
        ' The four corners of the unrotated box anchored at (X, Y) go to TransFindBoxMinMaxXY with
        ' t2, which returns their min and max in x and y. z is taken unchanged as both z bounds.
        xa = X : ya = Y
        xb = X + iWi : yb = Y + iHi
        xc = X : yc = Y + iHi
        xd = X + iWi : yd = Y
        TransFindBoxMinMaxXY(xa, ya, xb, yb, xc, yc, xd, yd, tdminx, tdminy, tdmaxx, tdmaxy, t2)
        tdminz = z : tdmaxz = z
    End Sub

#End Region

End Class

' Connects the Cyrazo drawing control on this form to the rest of the program. It forwards
' commands to the control, keeps the status bar's selection count and object-snap label current,
' builds and routes the right-click menu, and draws axes and a paper outline after each paint.
' Menu clicks and the Delete key both end in ExecCommand, and the control's events feed back into
' RefreshSelected and RefreshOsnapStatus. pInitPopupMenu must fill m_cMenu before InitMenuEvnt
' hooks its items and before a right click shows it. Events raised to listeners are skipped once
' fProgramIsTerminating is set.
Imports Cyrazo
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class frmCyrazo
    Inherits System.Windows.Forms.Form

    'toda la inicializacion del CAD se hace en dibujo-propiedades

    ' State of the drawing on the Cyrazo form the
    ' last time the form was redrawn.

    ' Process the commands.
    Public Sub CyrazoCommand(ByVal Cmnd As Cyrazo.CyrazoCommand)
        ' The snap type and selection state are read before the command is sent, so the code after
        ' it can compare them with the control's state once the command has run.
        Dim OSnapType As CyrazoOSnapType
        Dim OSnapSelected As Boolean
        OSnapType = cCyrazo1.GetOSnapStatus()
        OSnapSelected = cCyrazo1.isSelected()

        ' For command value 32, an Undo is sent to the control before the command itself is sent
        ' below, so the control always receives these two commands in that order.
        If Cmnd = 32 Then
            cCyrazo1.Command = Cyrazo.CyrazoCommand.CyrazoCmndUndo
        ElseIf Cmnd = Cyrazo.CyrazoCommand.CyrazoCmndCancel Then
            ' For Cancel, listeners get SelectAddOn before the control sees the command, and they
            ' get Cancel only after it has been sent.
            If Not (fProgramIsTerminating) Then RaiseEvent SelectAddOn()
        End If
        cCyrazo1.Command = Cmnd

        ' The selection count is refreshed only when something was selected before the command and
        ' nothing is selected after it, as when a command clears the selection.
        If Not (cCyrazo1.isSelected()) And OSnapSelected Then RefreshSelected()
        ' This shows the snap type captured before the command, not the control's state after it.
        RefreshOsnapStatus(OSnapType)

        If Cmnd = Cyrazo.CyrazoCommand.CyrazoCmndSave Or Cmnd = Cyrazo.CyrazoCommand.dWBlock Then
            ' Save and dWBlock may change the control's file name, so the label is rebuilt from
            ' cCyrazo1.Filename after the command.
            modFunctions.SetFileLabel(cCyrazo1.Filename, g_FileLabel)
        End If

        If Cmnd = Cyrazo.CyrazoCommand.CyrazoCmndCancel Then
            ' After a cancel, screen-pixel snapping is applied again from the global settings. It
            ' is on only when the display setting parses to exactly 1, and the width string is
            ' parsed with Val, so non-numeric text gives a width of 0.
            If Val(g_DisplayScreenPixelWidth) = 1 Then
                cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPropScreenPixelSnap, True)
                cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPropScreenPixelWidth, CSng(Val(g_ScreenPixelWidth)))
            Else
                cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoPropScreenPixelSnap, False)
            End If
            If Not (fProgramIsTerminating) Then RaiseEvent Cancel()
        End If

    End Sub

    Private Sub RefreshOsnapStatus(ByRef oOSnapType As CyrazoOSnapType)
        ' Snap types that have no Case below keep this empty value, so they clear the panel just
        ' as the two "none" values do.
        Dim sBuff As String = String.Empty
        Select Case (oOSnapType)

            Case CyrazoOSnapType.CyrazoOSnapEndpoint
                ' Each label is looked up by key in the translator and falls back to an English
                ' word when the translation is empty.
                sBuff = g_oTranslator.GetText("SNAPENDPOINT")
                If sBuff = "" Then sBuff = "End"

            Case CyrazoOSnapType.CyrazoOSnapIntersection
                sBuff = g_oTranslator.GetText("SNAPINTERSECTION")
                If sBuff = "" Then sBuff = "Intersection"

            Case CyrazoOSnapType.CyrazoOSnapMidpoint
                sBuff = g_oTranslator.GetText("SNAPMIDPOINT")
                If sBuff = "" Then sBuff = "Middle"

            Case CyrazoOSnapType.CyrazoOSnapNearest
                sBuff = g_oTranslator.GetText("SNAPNEAREST")
                If sBuff = "" Then sBuff = "Nearest"

            Case CyrazoOSnapType.CyrazoOSnapNode
                sBuff = g_oTranslator.GetText("SNAPNODE")
                If sBuff = "" Then sBuff = "node"

            Case CyrazoOSnapType.CyrazoOSnapNone
                sBuff = ""

            Case CyrazoOSnapType.CyrazoOSnapPerpendicular
                sBuff = g_oTranslator.GetText("SNAPPERPENDICULAR")
                If sBuff = "" Then sBuff = "Perpendicular"

            Case CyrazoOSnapType.CyrazoOSnapQuadrant
                sBuff = g_oTranslator.GetText("SNAPQUADRANT")
                If sBuff = "" Then sBuff = "Quadrant"

            Case CyrazoOSnapType.CyrazoOSnapTangent
                sBuff = g_oTranslator.GetText("SNAPTANGENT")
                If sBuff = "" Then sBuff = "Tangent"

            Case CyrazoOSnapType.CyrazoOSnapTypeNone
                sBuff = ""

        End Select
        ' The result always goes to panel 3, which acts as the snap indicator. Panel 2 holds the
        ' selection count.
        StatusBar1.Panels(3).Text = sBuff
    End Sub

    Private Sub cCyrazo1_AfterPaint() Handles cCyrazo1.AfterPaint
        ' Both overlays are drawn after the control finishes painting, so they sit on top of the
        ' drawing. The paper is drawn after the axes.
        DrawAxes()
        DrawPaper()
    End Sub

    Private Sub cCyrazo1_AutoOSnapType(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.AutoOSnapTypeEventArgs) Handles cCyrazo1.AutoOSnapType
        ' The control reports the automatic snap type as the cursor moves, and the panel follows
        ' it without any command being sent.
        RefreshOsnapStatus(e.OSnapType)
    End Sub

    Private Sub cCyrazo1_Change() Handles cCyrazo1.Change
        ' The flag is only set here. Nothing in this file clears it.
        CyrazoHasChanged = True
    End Sub

    Private Sub cCyrazo1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cCyrazo1.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' Delete sends the same "ERASE" command as the Delete item of the context menu.
            ExecCommand("ERASE")
        End If
    End Sub

    Private Sub cCyrazo1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cCyrazo1.KeyUp
    End Sub
    Private Sub cCyrazo1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cCyrazo1.Leave

    End Sub
    Private Sub cCyrazo1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cCyrazo1.MouseDown
        If e.Button = MouseButtons.Right Then
            ' e.Location is relative to the control, so it is converted to screen coordinates to
            ' open the menu under the cursor. m_cMenu must already have been built, and it is
            ' Nothing once the form has closed.
            m_cMenu.Show(cCyrazo1.PointToScreen(e.Location))
        End If
    End Sub
    Private Sub cCyrazo1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cCyrazo1.Validating
        Dim Cancel As Boolean = e.Cancel
        e.Cancel = Cancel
    End Sub


    Private Sub frmCyrazo_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Waits up to 10 seconds for fInTimer to clear, pumping messages so that a running timer
        ' handler can finish before the timer is disabled and the control is shut down.
        Dim LastTimerChk As Single = DateAndTime.Timer
        While (fInTimer)
            If (DateAndTime.Timer - LastTimerChk > 10) Then
                Exit While
            End If
            System.Windows.Forms.Application.DoEvents()
        End While
        ' The timer is stopped before EndCyrazo so no new tick reaches the control while it is
        ' being shut down.
        Timer1.Enabled = False
        cCyrazo1.EndCyrazo()

        'just setting the objects to Nothing does NOT work.  The class terminate event
        'is not always fired when these objects are Nothing'ed
        m_frmParentMDI = Nothing
        m_oPrompt = Nothing
        m_oCol = Nothing
        m_cMenu = Nothing
        CancelCapture()
        My.Computer.Clipboard.Clear()
        Timer2.Enabled = False
    End Sub
    Private Sub pInitPopupMenu()
        ' Initialize the PopupMenuItems for right click functionality.
        On Error Resume Next

        Dim Default_Renamed As ToolStripMenuItem
        Dim Popup1 As ToolStripMenuItem
        Dim txt As String

        ' Each item's Tag is the command name that ToolStripMenuItem_Click passes on. The caption
        ' is translated, with an English fallback.
        m_cMenu = New ContextMenuStrip
        With m_cMenu
            If (Not m_frmParentMDI Is Nothing) Then .ImageList = m_frmParentMDI.ImageFontList

            txt = g_oTranslator.GetText("CANCEL")
            If (txt = "") Then txt = "Cancel"
            Default_Renamed = New ToolStripMenuItem(txt)
            Default_Renamed.Tag = "CANCEL"
            Default_Renamed.CheckOnClick = True
            Default_Renamed.Image = Image.FromFile(g_ContextMenuImagePath & "Cancel.bmp")
            .Items.Add(Default_Renamed)

            ' In a ContextMenuStrip, adding the text "-" creates a separator, which InitMenuEvnt
            ' skips because it is not a ToolStripMenuItem.
            .Items.Add("-")

            txt = g_oTranslator.GetText("COPY")
            If (txt = "") Then txt = "Copy"
            Default_Renamed = New ToolStripMenuItem(txt)
            Default_Renamed.Tag = "COPY"
            Default_Renamed.Image = Image.FromFile(g_ContextMenuImagePath & "copy.bmp")
            .Items.Add(Default_Renamed)

            txt = g_oTranslator.GetText("DELETE")
            If (txt = "") Then txt = "Delete"
            Default_Renamed = New ToolStripMenuItem(txt)
            ' The Delete caption maps to the "ERASE" command, the same one the Delete key sends.
            Default_Renamed.Tag = "ERASE"
            Default_Renamed.Image = Image.FromFile(g_ContextMenuImagePath & "erase.bmp")
            .Items.Add(Default_Renamed)

            .Items.Add("-")

            txt = g_oTranslator.GetText("MOVE")
            If (txt = "") Then txt = "Move"
            Default_Renamed = New ToolStripMenuItem(txt)
            Default_Renamed.Tag = "MOVE"
            Default_Renamed.Image = Image.FromFile(g_ContextMenuImagePath & "move.bmp")
            .Items.Add(Default_Renamed)

            txt = g_oTranslator.GetText("ROTATE")
            If (txt = "") Then txt = "Rotate"
            Default_Renamed = New ToolStripMenuItem(txt)
            Default_Renamed.Tag = "ROTATE"
            Default_Renamed.Image = Image.FromFile(g_ContextMenuImagePath & "rotate.bmp")
            .Items.Add(Default_Renamed)

            txt = g_oTranslator.GetText("SCALE")
            If (txt = "") Then txt = "Scale"
            Default_Renamed = New ToolStripMenuItem(txt)
            Default_Renamed.Tag = "SCALE"
            Default_Renamed.Image = Image.FromFile(g_ContextMenuImagePath & "scale.bmp")
            .Items.Add(Default_Renamed)

            .Items.Add("-")

            txt = g_oTranslator.GetText("ZOOM_MENU")
            If (txt = "") Then txt = "Zoom"
            ' This parent "Zoom" item has no Tag. Its four children carry the zoom command tags.
            Default_Renamed = New ToolStripMenuItem(txt)

            txt = g_oTranslator.GetText("ZOOM")
            If (txt = "") Then txt = "Zoom"
            Popup1 = New ToolStripMenuItem(txt)
            Popup1.Tag = "ZOOM"
            Popup1.Image = Image.FromFile(g_ContextMenuImagePath & "zoom.bmp")
            Default_Renamed.DropDownItems.Add(Popup1)

            txt = g_oTranslator.GetText("PREVIOUS")
            If (txt = "") Then txt = "Previous"
            Popup1 = New ToolStripMenuItem(txt)
            Popup1.Tag = "PREVIOUS"
            Popup1.Image = Image.FromFile(g_ContextMenuImagePath & "previous.bmp")
            Default_Renamed.DropDownItems.Add(Popup1)

            txt = g_oTranslator.GetText("ZOOMALL")
            If (txt = "") Then txt = "Zoom all"
            Popup1 = New ToolStripMenuItem(txt)
            ' The caption reads "Zoom all", but the command tag is just "ALL".
            Popup1.Tag = "ALL"
            Popup1.Image = Image.FromFile(g_ContextMenuImagePath & "all.bmp")
            Default_Renamed.DropDownItems.Add(Popup1)

            txt = g_oTranslator.GetText("EXTENDS")
            If (txt = "") Then txt = "Extends"
            Popup1 = New ToolStripMenuItem(txt)
            Popup1.Tag = "EXTENDS"
            Popup1.Image = Image.FromFile(g_ContextMenuImagePath & "extends.bmp")
            Default_Renamed.DropDownItems.Add(Popup1)
            .Items.Add(Default_Renamed)
        End With
    End Sub
    ''' <summary>
    ''' Must run after pInitPopupMenu. Each call adds one more handler to every item, so calling it
    ''' twice would run every command twice per click.
    ''' </summary>
    Private Sub InitMenuEvnt()
        Dim cMenuItem As Object
        Dim fSubMenu As Boolean

        ' Loops through the menu items and hooks up their Click events


        For Each cMenuItem In m_cMenu.Items
            If (TypeOf cMenuItem Is ToolStripMenuItem) Then
                AddHandler DirectCast(cMenuItem, ToolStripMenuItem).Click, New EventHandler(AddressOf ToolStripMenuItem_Click)
                ' Late binding through Object reads HasDropDownItems here. This works because the
                ' TypeOf check above has already confirmed the type.
                fSubMenu = cMenuItem.HasDropDownItems

                If fSubMenu Then

                    'Router for the children: loop again
                    Call DoSubItems(cMenuItem)
                End If
            End If
        Next cMenuItem
    End Sub


    ''' <summary>
    ''' Walks the submenu tree depth first and hooks every level. The loop variable is typed
    ''' ToolStripMenuItem, so every drop-down item must be one; a separator in a submenu would fail
    ''' the cast.
    ''' </summary>
    Private Sub DoSubItems(ByVal Item As ToolStripMenuItem)
        For Each SubMenu As ToolStripMenuItem In Item.DropDownItems
            AddHandler SubMenu.Click, New EventHandler(AddressOf ToolStripMenuItem_Click)
            If SubMenu.HasDropDownItems Then
                Call DoSubItems(SubMenu)
            End If
        Next
    End Sub

    Private Sub ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        'handles popupmenuitems (right click menu) clicks
        If Not (m_oPrompt Is Nothing) Then
            ' When a prompt exists, the command is typed into it and confirmed with character 13,
            ' the Enter key. g_bPrompt is true only for the length of that call.
            g_bPrompt = True
            m_oPrompt.Command = UCase(DirectCast(sender, ToolStripMenuItem).Tag)
            m_oPrompt.KeyPressPrompt(New Prompt.KeyPressEventArgs(13))
            g_bPrompt = False
        End If

        ' ExecCommand runs whether or not a prompt exists, using the raw Tag. The prompt gets the
        ' upper-cased form.
        ExecCommand(DirectCast(sender, ToolStripMenuItem).Tag)

    End Sub
    Private Sub cCyrazo1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cCyrazo1.Click
        Dim OSnapType As CyrazoOSnapType
        OSnapType = cCyrazo1.GetOSnapStatus()
        RefreshOsnapStatus(OSnapType)

        ' SelectAddOn is raised on a click only while m_C_SelectSub is set and the control has
        ' nothing selected. Click_Renamed is raised on every click.
        If (m_C_SelectSub) Then
            If Not (cCyrazo1.isSelected()) Then
                If Not (fProgramIsTerminating) Then
                    RaiseEvent SelectAddOn()
                End If
            End If
        End If

        If Not (fProgramIsTerminating) Then RaiseEvent Click_Renamed()
    End Sub

    Private Sub cCyrazo1_SelectChange(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectChangeEventArgs) Handles cCyrazo1.SelectChange
        ' The handle is stored before the refresh, so listeners of ItemSelected, raised inside
        ' RefreshSelected, can read the new value.
        m_LastSelectedHandle = e.LastSelectedHandle
        RefreshSelected()
    End Sub

    Private Sub RefreshSelected()
        ' The Static value lives across calls. It is filled on the first call and never empty
        ' afterwards because of the English fallback, so the translator is asked only once.
        Static m_sItemPlural As String
        Dim lSelected As Integer
        ' Renew the status bar showing the number of items selected.
        If Len(m_sItemPlural) = 0 Then
            m_sItemPlural = g_oTranslator.GetText("SELECTED_OBJECTS")
            If (m_sItemPlural = "") Then m_sItemPlural = "Selected objects"
        End If

        If Not (fProgramIsTerminating) Then RaiseEvent ItemSelected()

        lSelected = cCyrazo1.MaxSelectedItems()
        ' Any non-zero count counts as True. For example, 3 shows "3 Selected objects", and 0
        ' clears panel 2.
        If lSelected Then
            StatusBar1.Panels(2).Text = VB6.Format(lSelected) & " " & m_sItemPlural
        Else
            StatusBar1.Panels(2).Text = ""
        End If
    End Sub

    Private Sub frmCyrazo_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If Not (m_frmParentMDI Is Nothing) Then

            ' The parent MDI form is told about activation and deactivation only when one has been
            ' attached.
            m_frmParentMDI.MDIChildFormActivate(Me)
        End If
    End Sub

    Private Sub frmCyrazo_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Deactivate
        If Not (m_frmParentMDI Is Nothing) Then

            m_frmParentMDI.MDIChildDeactivate(Me)

        End If

    End Sub

    Private Sub DrawPaper()

        ' Does nothing unless g_DisplayPaper parses to a non-zero number.
        If Val(g_DisplayPaper) = 0 Then Exit Sub
        Dim bdxa As Single
        Dim bdya As Single
        Dim bdxo As Single
        Dim bdyo As Single
        Dim bdxz As Single
        Dim bdyz As Single

        Dim m_Linetype As Short = 1
        Dim m_Lineweight As Short = 0

        Dim p As Short
        Dim margin As Single
        Dim vp_caption As Boolean
        Dim bdx, bdy As Single

        ' The bounds are recalculated before they are read, so the outline follows the current
        ' drawing. The lower-left corner, bdxa and bdya, is the anchor for both rectangles.
        cCyrazo1.CalcBoundsDrawing()

        cCyrazo1.GetBoundsDrawing(bdxa, bdya, bdxo, bdyo, bdxz, bdyz)
        ' The pen is the palette entry nearest white, or nearest black when the background is
        ' already white, so the outline contrasts with the background.
        If (Not cCyrazo1.BackColor.Equals(Color.White)) Then
            p = cCyrazo1.NearestPaletteIndexColor(System.Drawing.ColorTranslator.ToOle(Color.White))
        Else
            p = cCyrazo1.NearestPaletteIndexColor(System.Drawing.ColorTranslator.ToOle(Color.Black))
        End If

        vp_caption = cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoPropDrawPaperVertical)
        margin = CType(cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoPropDrawPaperMargin), Single)
        ' bdy holds the X paper size less both margins and is used as the horizontal extent, while
        ' bdx holds the Y size and is used as the vertical extent. The vertical property passes
        ' them through Swap.
        bdy = CType(cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoPropDrawPaperSizeX) - (2.0! * margin), Single)
        bdx = CType(cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoPropDrawPaperSizeY) - (2.0! * margin), Single)
        If (vp_caption) Then
            Swap(bdy, bdx)
        End If

        Dim capw As Single = CType(cCyrazo1.GetCyrazoProperty(CyrazoProp.CyrazoPropDrawPaperScale), Single)
        Dim offsx As Single


        ' Outer border, including the margin
        offsx = (-margin / capw)

        ' The four lines go left, top, right and bottom. Sizes are divided by the paper scale to
        ' turn paper units into drawing units.
        cCyrazo1.Draw_Line(offsx + bdxa, offsx + bdya, offsx + bdxa, bdx / capw - offsx + bdya, p, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(offsx + bdxa, bdx / capw - offsx + bdya, bdy / capw - offsx + bdxa, bdx / capw - offsx + bdya, p, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdy / capw - offsx + bdxa, bdx / capw - offsx + bdya, bdy / capw - offsx + bdxa, offsx + bdya, p, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdy / capw - offsx + bdxa, offsx + bdya, offsx + bdxa, offsx + bdya, p, m_Linetype, m_Lineweight)

        ' With offsx at zero, the same four lines trace the printable area inside the margin.
        offsx = 0.0!

        ' Inner border
        cCyrazo1.Draw_Line(offsx + bdxa, offsx + bdya, offsx + bdxa, bdx / capw - offsx + bdya, p, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(offsx + bdxa, bdx / capw - offsx + bdya, bdy / capw - offsx + bdxa, bdx / capw - offsx + bdya, p, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdy / capw - offsx + bdxa, bdx / capw - offsx + bdya, bdy / capw - offsx + bdxa, offsx + bdya, p, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdy / capw - offsx + bdxa, offsx + bdya, offsx + bdxa, offsx + bdya, p, m_Linetype, m_Lineweight)


    End Sub

    Private Sub DrawAxes()
        ' Does nothing unless g_DisplayAxes parses to a non-zero number. Unlike DrawPaper, it uses
        ' the zoom bounds, so the symbol stays in the lower-left of the current view at a size
        ' tied to it.
        If Val(g_DisplayAxes) = 0 Then Exit Sub
        Dim bdxa As Single
        Dim bdya As Single
        Dim bdxz As Single
        Dim bdyz As Single

        Dim m_Linetype As Short = 1
        Dim m_Lineweight As Short = 0

        cCyrazo1.GetBoundsZoom(bdxa, bdya, bdxz, bdyz)

        Dim x, y, delta As Single
        Dim penColor As Short
        Dim capw As Single

        ' All sizes come from the shorter side of the view. For example, a 1000 x 600 view gives
        ' delta 600. The origin moves in by 18 on each axis, and the axis length becomes 72, with
        ' capw 9, cfont_w 4.5, ctic_w 6, ctic_d 3 and cnorth_w 2.25.
        x = Math.Abs(bdxz - bdxa)
        y = Math.Abs(bdyz - bdya)
        If (x > y) Then
            delta = y
        Else
            delta = x
        End If

        bdxa += (0.03! * delta)
        bdya += (0.03! * delta)
        delta = (0.12! * delta)
        capw = delta / CType(8.0, Single)
        Dim cfont_w As Single = delta / CType(16.0, Single)
        Dim ctic_w As Single = delta / CType(12.0, Single)
        Dim ctic_d As Single = delta / CType(24.0, Single)
        Dim cnorth_w As Single = delta / CType(32.0, Single)


        If (Not cCyrazo1.BackColor.Equals(Color.White)) Then
            penColor = cCyrazo1.NearestPaletteIndexColor(System.Drawing.ColorTranslator.ToOle(Color.White))
        Else
            penColor = cCyrazo1.NearestPaletteIndexColor(System.Drawing.ColorTranslator.ToOle(Color.Black))
        End If

        ' The X axis runs from just past the origin box to the base of a closed arrowhead, whose
        ' tip is at bdxa+delta and whose base is capw back from the tip with half-width cfont_w.
        cCyrazo1.Draw_Line(bdxa + cfont_w, bdya, bdxa + delta - capw, bdya, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + delta, bdya, bdxa + delta - capw, bdya + cfont_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + delta, bdya, bdxa + delta - capw, bdya - cfont_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + delta - capw, bdya - cfont_w, bdxa + delta - capw, bdya + cfont_w, penColor, m_Linetype, m_Lineweight)

        ' Two diagonals past the X arrow cross to form an X mark, from delta+ctic_w to
        ' delta+2*ctic_w+2*cnorth_w, that is 78 to 88.5 in the example. The cnorth_w terms in the
        ' start point cancel out.
        cCyrazo1.Draw_Line(bdxa + delta + cnorth_w + ctic_w - cnorth_w, bdya + ctic_w, bdxa + delta + CType(2.0, Single) * ctic_w + cnorth_w + cnorth_w, bdya - ctic_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + delta + cnorth_w + ctic_w - cnorth_w, bdya - ctic_w, bdxa + delta + CType(2.0, Single) * ctic_w + cnorth_w + cnorth_w, bdya + ctic_w, penColor, m_Linetype, m_Lineweight)

        ' The same arrowhead construction is used for the Y axis, pointing up.
        cCyrazo1.Draw_Line(bdxa, bdya + cfont_w, bdxa, bdya + delta - capw, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa, bdya + delta, bdxa - cfont_w, bdya + delta - capw, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa, bdya + delta, bdxa + cfont_w, bdya + delta - capw, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + cfont_w, bdya + delta - capw, bdxa - cfont_w, bdya + delta - capw, penColor, m_Linetype, m_Lineweight)

        ' Two arms meet at delta+2*ctic_w above the origin, and a stem drops one ctic_w from
        ' there, forming a Y mark above the Y arrow.
        cCyrazo1.Draw_Line(bdxa - ctic_d - cnorth_w, bdya + delta + CType(3.0, Single) * ctic_w, bdxa, bdya + delta + CType(2.0, Single) * ctic_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa, bdya + delta + CType(2.0, Single) * ctic_w, bdxa + ctic_d + cnorth_w, bdya + delta + CType(3.0, Single) * ctic_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa, bdya + delta + CType(2.0, Single) * ctic_w, bdxa, bdya + delta + ctic_w, penColor, m_Linetype, m_Lineweight)

        ' A square of side 2*cfont_w around the origin closes off the start of both axes.
        cCyrazo1.Draw_Line(bdxa - cfont_w, bdya + cfont_w, bdxa + cfont_w, bdya + cfont_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + cfont_w, bdya + cfont_w, bdxa + cfont_w, bdya - cfont_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa + cfont_w, bdya - cfont_w, bdxa - cfont_w, bdya - cfont_w, penColor, m_Linetype, m_Lineweight)
        cCyrazo1.Draw_Line(bdxa - cfont_w, bdya - cfont_w, bdxa - cfont_w, bdya + cfont_w, penColor, m_Linetype, m_Lineweight)
    End Sub

End Class

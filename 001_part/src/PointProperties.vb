' Hosts a panel for editing one point's coordinates, key, colour, width, style, layer, elevation
' and height. The host calls Initialize once, then SetHandle and SetProps to load a point; while
' loading, m_bPauseEvents is set so the change handlers ignore the control updates. Each later
' user edit stores the new value in its private field and calls pSetAttributes, which raises
' SetPoint with a full snapshot of every field. X and Y can also be picked on the drawing:
' cmdPickPoint asks m_oCyrazo to select points, and m_oCyrazo_SelectedPoints writes the result
' back. The MouseMove handlers reset the host panel's cursor, and the resize handlers keep the
' panel fitted to the host's width.
Option Strict Off
Option Explicit On

Friend Class PointProperties
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Carries the whole point state to SetPoint listeners, not only the value that changed. Its
    ''' fields are public and writable, so a listener reads them directly.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("SetPointEventArgs_NET.SetPointEventArgs")> Public NotInheritable Class SetPointEventArgs
        Inherits EventArgs
        Public lHandle As Integer
        Public X As Single
        Public y As Single
        Public z As Single
        Public iWidth As Short
        Public iStyle As Short
        Public iColor As Short
        Public iLayer As Short
        Public dElevation As Single
        Public dHeight As Single
        Public sKey As String
        ''' <summary>
        ''' The parameters are ByRef, but each value is copied into a field, so later changes to the
        ''' caller's variables do not reach an event already built.
        ''' </summary>
        Public Sub New(ByRef lHandle As Integer, ByRef X As Single, ByRef y As Single, ByRef z As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
            Me.lHandle = lHandle
            Me.X = X
            Me.y = y
            Me.z = z
            Me.iWidth = iWidth
            Me.iStyle = iStyle
            Me.iColor = iColor
            Me.iLayer = iLayer
            Me.dElevation = dElevation
            Me.dHeight = dHeight
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' Raised only from pSetAttributes, after each user edit or a completed pick.
    ''' </summary>
    Public Event SetPoint(ByVal Sender As Object, ByVal e As SetPointEventArgs)

    Public ReadOnly Property MaxHeight() As Short
        Get
            ' Divides a fixed twip measure by the twips-per-pixel factor, so the result is in
            ' pixels; CShort rounds to the nearest whole number, for example 6315 / 15 = 421.
            MaxHeight = CShort(6315 / Compatibility.VB6.TwipsPerPixelY())
        End Get
    End Property

    ''' <summary>
    ''' The host panel. Its Resize event drives this control's width, and the MouseMove handlers
    ''' reset its cursor.
    ''' </summary>
    Private WithEvents m_oPic As Panel
    Private m_frmPalette As frmPalette
    ''' <summary>
    ''' Declared WithEvents so SelectedPoints can deliver the result of a pick back to this control.
    ''' </summary>
    Private WithEvents m_oCyrazo As Cyrazo.cCyrazo
    Private m_x As Single
    Private m_y As Single
    Private m_z As Single
    ''' <summary>
    ''' OLE colour last shown on PaletteButton1; restored to the button when the palette dialog is
    ''' cancelled.
    ''' </summary>
    Private m_lColor As Integer
    ''' <summary>
    ''' Palette index of the point colour; SetProps treats -1 or less as having no palette entry to
    ''' fall back on.
    ''' </summary>
    Private m_iColor As Short
    Private m_iWidth As Short
    Private m_iStyle As Short
    Private m_iLayer As Short
    ''' <summary>
    ''' Echoed unchanged in every SetPoint event; it stays 0 until SetHandle is called.
    ''' </summary>
    Private m_lHandle As Integer

    ''' <summary>
    ''' While True, the combo, spin and text handlers return at once. This stops programmatic
    ''' control updates from raising SetPoint.
    ''' </summary>
    Private m_bPauseEvents As Boolean
    Private m_3DElevation As Single
    Private m_3DHeight As Single
    Private m_sKey As String

    Private Const C_sSelectID As String = "Select Point"

    ''' <summary>
    ''' Run this before SetProps. It pauses events while it changes fonts and captions, so no
    ''' SetPoint fires during setup.
    ''' </summary>
    Public Sub Initialize(ByRef oPic As Panel, ByRef iPointStylesCount As Short)
        m_bPauseEvents = True

        pChangeControlsFont()

        m_oPic = oPic

        Dim sTextOriginal As String
        Dim sText As String
        ' Each caption's translation key is stored in the control's Tag. If the translator returns
        ' an empty string, the design-time caption stays.
        sTextOriginal = CStr(Frame1.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        Frame1.Tag = sTextOriginal
        If Len(sText) Then Frame1.Text = sText
        sTextOriginal = CStr(Frame2.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        Frame2.Tag = sTextOriginal
        If Len(sText) Then Frame2.Text = sText
        sTextOriginal = CStr(lblColor.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblColor.Text = sText
        sTextOriginal = CStr(lblWidth.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblWidth.Text = sText
        sTextOriginal = CStr(lblLayer.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblLayer.Text = sText
        sTextOriginal = CStr(lblPointStyle.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblPointStyle.Text = sText
        sTextOriginal = CStr(lblElevation.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblElevation.Text = sText
        sTextOriginal = CStr(lblHeight.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblHeight.Text = sText
        sTextOriginal = CStr(cmdPickPoint.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then cmdPickPoint.Text = sText
        sTextOriginal = CStr(lblKey.Tag)
        sText = g_oTranslator.GetText(sTextOriginal)
        If Len(sText) Then lblKey.Text = sText

        ' Only elevation and height get fractional stepping; the width spin control is left as it
        ' is.
        UDElevation.DecimalStep = True
        UDHeight.DecimalStep = True

        m_bPauseEvents = False
    End Sub

    ''' <summary>
    ''' Stored only; the value goes out with each later SetPoint event.
    ''' </summary>
    Public Sub SetHandle(ByRef lHandle As Integer)
        m_lHandle = lHandle
    End Sub

    ''' <summary>
    ''' Loads one point into the panel. This is the only place m_oCyrazo is set, so picking a
    ''' point needs a prior call. All control updates happen with events paused.
    ''' </summary>
    Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef X As Single, ByRef y As Single, ByRef z As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef sLayerNames() As String, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
        Dim i As Integer
        Dim iCount As Short

        m_bPauseEvents = True
        m_oCyrazo = oCyrazo
        ' Coordinates go through Double and are rounded to 6 decimals before display. The same
        ' rounding is used when a picked point arrives.
        m_x = CSng(Math.Round(CDbl(X), 6))
        m_y = CSng(Math.Round(CDbl(y), 6))
        m_z = CSng(Math.Round(CDbl(z), 6))
        m_iColor = iColor
        m_iWidth = iWidth
        m_iStyle = iStyle
        m_iLayer = iLayer
        m_3DElevation = dElevation
        m_3DHeight = dHeight
        m_sKey = sKey

        txtX.Text = CStr(m_x)
        txtY.Text = CStr(m_y)
        txtZ.Text = CStr(m_z)
        txtKey.Text = m_sKey

        PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)
        ' The fallback below indexes the palette array, so it runs only for a real index of 0 or
        ' more.
        If m_iColor > -1 Then
            Dim aColors() As Integer
            ' When the resolved colour is white on a black drawing background, or black on a white
            ' one, the button shows the raw palette entry for m_iColor instead.
            If (PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) And m_oCyrazo.BackColor.Equals(System.Drawing.Color.Black)) Or (PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) And m_oCyrazo.BackColor.Equals(System.Drawing.Color.White)) Then
                m_oCyrazo.GetPalette(aColors)
                PaletteButton1.BackColor = aColors(m_iColor)
            End If
        End If

        ' Stores the colour actually shown, so PaletteButton1_Click can restore it after a
        ' cancelled dialog.
        m_lColor = PaletteButton1.BackColor

        UDWidth.Value = iWidth
        PointStylesCombo.Items.Clear()

        ' The point style images must be prepared before the combo is filled from
        ' g_picPointStyles. DrawItem also reads those images by index.
        modFunctions.PreparePointStyles()

        Call modFunctions.FillPictureCombo(PointStylesCombo, g_picPointStyles)
        PointStylesCombo.MaxDropDownItems = 8
        ' m_iStyle must be a valid item index; setting SelectedIndex out of range throws
        ' ArgumentOutOfRangeException.
        If PointStylesCombo.Items.Count > 0 Then PointStylesCombo.SelectedIndex = m_iStyle

        LayersCombo.Items.Clear()
        ' Each item reads "index:name". For example, layer 2 named Walls shows as "2:Walls", so a
        ' layer's list position is its layer number.
        For iCount = 0 To ALen(sLayerNames)
            LayersCombo.Items.Add(iCount & ":" & sLayerNames(iCount))
        Next iCount
        ' The selected index becomes the layer number that LayersCombo_SelectedIndexChanged later
        ' stores in m_iLayer.
        If LayersCombo.Items.Count > 0 Then LayersCombo.SelectedIndex = m_iLayer

        UDElevation.Value = m_3DElevation
        UDHeight.Value = m_3DHeight

        m_bPauseEvents = False
    End Sub

    Private Sub PointStylesCombo_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles PointStylesCombo.DrawItem
        ' Index is -1 when there is no item to draw. DrawImage would fail on that index, so the
        ' handler returns.
        If e.Index = -1 Then Exit Sub
        ' Draws only the style image for the item, at its top-left corner; no text is drawn.
        e.Graphics.DrawImage(g_picPointStyles.Images.Item(e.Index), e.Bounds.Left, e.Bounds.Top)
    End Sub

    ''' <summary>
    ''' Resets the drawing panel's cursor to the default while the pointer is over this control. The
    ''' other MouseMove handlers below do the same.
    ''' </summary>
    Private Sub cmdPickPoint_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame2_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub Frame5_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub LayersCombo_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayersCombo.MouseMove
        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblColor.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblElevation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblElevation.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblHeight_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblHeight.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblLayer_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLayer.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblPointStyle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblPointStyle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblWidth_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblWidth.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Asks the drawing to select two points. Slot 1 carries the current X and Y, and the result
    ''' arrives in m_oCyrazo_SelectedPoints. Arrays run 0 to 2.
    ''' </summary>
    Private Sub cmdPickPoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint.Click
        Dim i As Integer
        Dim lPointsNumber As Integer
        Dim sKeys() As String
        Dim dX(1) As Single
        Dim dY(1) As Single
        Dim dZ(1) As Single

        ' After ReDim, each array runs from 0 to lPointsNumber, and ReDim clears the earlier
        ' Dim(1) contents.
        lPointsNumber = 2
        ReDim sKeys(lPointsNumber)
        ReDim dX(lPointsNumber)
        ReDim dY(lPointsNumber)
        ReDim dZ(lPointsNumber)

        dX(1) = m_x
        dY(1) = m_y

        ' C_sSelectID tags the request, so the SelectedPoints handler can ignore selections
        ' started elsewhere.
        m_oCyrazo.SelectPoints(C_sSelectID, lPointsNumber, dX, dY, dZ)
    End Sub

    Private Sub LayersCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged
        ' Skipped while SetProps fills the combo; otherwise each programmatic selection would
        ' raise SetPoint.
        If m_bPauseEvents Then Exit Sub
        m_iLayer = LayersCombo.SelectedIndex
        pSetAttributes()
    End Sub

    Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints
        ' Answers with another select id, or a point count other than 2, are not meant for this
        ' panel and are ignored.
        If Not e.SelectId = C_sSelectID Then Exit Sub
        If e.lPointNumber <> 2 Then Exit Sub

        ' The picked position is read from slot 2 and rounded to 6 decimals, the same as in
        ' SetProps. Z is left unchanged.
        m_x = CSng(Math.Round(CDbl(e.x1(2)), 6))
        m_y = CSng(Math.Round(CDbl(e.y1(2)), 6))
        txtX.Text = CStr(m_x)
        txtY.Text = CStr(m_y)

        m_bPauseEvents = False

        ' A completed pick raises SetPoint with the new X and Y.
        pSetAttributes()
    End Sub

    Private Sub PointStylesCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointStylesCombo.SelectedIndexChanged
        If m_bPauseEvents Then Exit Sub
        m_iStyle = PointStylesCombo.SelectedIndex
        pSetAttributes()
    End Sub

    Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
        On Error Resume Next

        ' Keeps this control 15 units narrower than the host panel. On Error Resume Next swallows
        ' the error when m_oPic is still Nothing, for example when VisibleChanged fires before
        ' Initialize.
        Me.Width = CShort(m_oPic.Width - 15)
    End Sub

    Private Sub PaletteButton1_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles PaletteButton1.Click
        ' A new dialog is built on every click and disposed at the end, so no palette state
        ' carries over between clicks.
        m_frmPalette = New frmPalette
        ' The dialog gets the button itself. That is why a cancel has to restore the button's
        ' BackColor from m_lColor.
        m_frmPalette.PaletteButton1 = PaletteButton1
        modFunctions.PreparePalette(m_frmPalette)

        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)

        ' The module's BeforeLoadForm and AfterLoadForm calls bracket the modal dialog.
        Call modFunctions.BeforeLoadForm()
        m_frmPalette.ShowDialog(Me)
        Call modFunctions.AfterLoadForm()

        ' Only a confirmed choice updates the colour and index and raises SetPoint.
        If m_frmPalette.m_fOk Then
            m_lColor = m_frmPalette.m_ColorPickedClr
            m_iColor = m_frmPalette.m_ColorPickedIndex
            pSetAttributes()
        Else
            PaletteButton1.BackColor = m_lColor
        End If

        m_frmPalette.Dispose()
    End Sub

    Private Sub PointStylesCombo_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PointStylesCombo.MouseMove
        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        ' Return commits the key at once by running the same logic as leaving the box.
        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtKey_Leave(txtKey, New System.EventArgs())
        End If
    End Sub

    Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave
        If m_bPauseEvents Then Exit Sub

        ' An unchanged key raises nothing, so tabbing through the box sends no event.
        If txtKey.Text <> m_sKey Then
            m_sKey = txtKey.Text
            pSetAttributes()
        End If
    End Sub

    Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub txtX_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtX.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtX_Leave(txtX, New System.EventArgs())
        End If
    End Sub

    Private Sub txtX_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX.Leave
        Dim temp_Renamed As Single
        Dim sTemp As String

        If m_bPauseEvents Then Exit Sub

        ' Either a comma or a dot is accepted as the decimal separator, because Val only reads a
        ' dot; "1,5" becomes "1.5" and Val gives 1.5.
        sTemp = Replace(txtX.Text, ",", ".")
        ' Text that is not numeric is replaced with the last accepted X, and no event is raised.
        If Not IsNumeric(sTemp) Then
            txtX.Text = CStr(m_x)
            Exit Sub
        End If

        temp_Renamed = CSng(Val(Replace(txtX.Text, ",", ".")))
        ' SetPoint is raised only when the parsed value differs from the stored one.
        If Not (temp_Renamed = m_x) Then
            m_x = temp_Renamed
            pSetAttributes()
        End If
    End Sub

    Private Sub txtX_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub txtY_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtY.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtY_Leave(txtY, New System.EventArgs())
        End If
    End Sub

    Private Sub txtY_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY.Leave
        Dim temp_Renamed As Single
        Dim sTemp As String

        If m_bPauseEvents Then Exit Sub

        ' Same parse-and-restore rules as txtX_Leave, applied to Y.
        sTemp = Replace(txtY.Text, ",", ".")
        If Not IsNumeric(sTemp) Then
            txtY.Text = CStr(m_y)
            Exit Sub
        End If

        temp_Renamed = CSng(Val(Replace(txtY.Text, ",", ".")))
        If Not (temp_Renamed = m_y) Then
            m_y = temp_Renamed
            pSetAttributes()
        End If
    End Sub

    Private Sub txtY_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub txtZ_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZ.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtZ_Leave(txtZ, New System.EventArgs())
        End If
    End Sub

    Private Sub txtZ_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ.Leave
        Dim temp_Renamed As Single
        Dim sTemp As String

        If m_bPauseEvents Then Exit Sub

        ' Same rules again for Z. Z can only change through this box, because a pick leaves it
        ' untouched.
        sTemp = Replace(txtZ.Text, ",", ".")
        If Not IsNumeric(sTemp) Then
            txtZ.Text = CStr(m_z)
            Exit Sub
        End If

        temp_Renamed = CSng(Val(Replace(txtZ.Text, ",", ".")))
        If Not (temp_Renamed = m_z) Then
            m_z = temp_Renamed
            pSetAttributes()
        End If
    End Sub

    Private Sub txtZ_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y

        If m_oPic IsNot Nothing Then m_oPic.Cursor = Cursors.Default
    End Sub

    Private Sub UDElevation_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDElevation.Change
        If m_bPauseEvents Then Exit Sub

        ' CStr uses the current culture, so 2.5 can become "2,5". The comma is replaced before
        ' Val, since Val("2,5") would give 2 and Val("2.5") gives 2.5.
        m_3DElevation = CSng(Val(Replace(CStr(UDElevation.Value), ",", ".")))
        pSetAttributes()
    End Sub

    Private Sub UDHeight_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDHeight.Change
        If m_bPauseEvents Then Exit Sub

        m_3DHeight = CSng(Val(Replace(CStr(UDHeight.Value), ",", ".")))
        pSetAttributes()
    End Sub

    Private Sub UDWidth_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDWidth.Change
        If m_bPauseEvents Then Exit Sub

        ' The spin value goes through text and Val into a Short width.
        m_iWidth = CShort(Val(CStr(UDWidth.Value)))
        pSetAttributes()
    End Sub

    Private Sub PointProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next

        ' Each frame is stretched to leave a margin on the right equal to its Left. The guard
        ' skips this when the control is narrower than both margins.
        If Width - (2 * Frame1.Left) > 0 Then Frame1.Width = Width - (2 * Frame1.Left)
        If Width - (2 * Frame2.Left) > 0 Then Frame2.Width = Width - (2 * Frame2.Left)
        If Width - (2 * Frame5.Left) > 0 Then Frame5.Width = Width - (2 * Frame5.Left)
        ' Both combos sit 20 units in from each side of Frame2's width.
        LayersCombo.Width = Frame2.Width - 40
        PointStylesCombo.Width = Frame2.Width - 40
        LayersCombo.Left = Frame2.Left + 20
        PointStylesCombo.Left = Frame2.Left + 20
        ' Each spin control is placed 10 units to the right of the end of its label.
        UDWidth.Left = lblWidth.Left + lblWidth.Width + 10
        UDElevation.Left = lblElevation.Left + lblElevation.Width + 10
        UDHeight.Left = lblHeight.Left + lblHeight.Width + 10
    End Sub

    ''' <summary>
    ''' Called from Dispose. Setting m_oCyrazo to Nothing also unhooks its WithEvents handler, so
    ''' no SelectedPoints event reaches a disposed panel.
    ''' </summary>
    Private Sub UserControl_Terminate()
        If m_frmPalette IsNot Nothing Then m_frmPalette = Nothing
        m_oCyrazo = Nothing
        m_oPic = Nothing
    End Sub

    Private Sub pSetAttributes()
        ' No SetPoint is raised once the program is shutting down.
        If fProgramIsTerminating Then Exit Sub

        ' Sends every field, not just the one that changed, together with the handle passed to
        ' SetHandle.
        RaiseEvent SetPoint(Me, New SetPointEventArgs(m_lHandle, m_x, m_y, m_z, m_iWidth, m_iStyle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_sKey))
    End Sub

    Private Sub pChangeControlsFont()
        On Error Resume Next

        Dim ctlControl As Control

        ' Only direct children are visited. Controls inside the frames change only through
        ' WinForms font inheritance, and On Error Resume Next skips any control that fails.
        For Each ctlControl In Me.Controls
            ctlControl.Font = Compatibility.VB6.FontChangeName(ctlControl.Font, GetFontName)
            ctlControl.Font = Compatibility.VB6.FontChangeGdiCharSet(ctlControl.Font, GetFontCharset)
        Next ctlControl
    End Sub

    Private Sub PointProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Fits the width to the host panel again each time the control is shown or hidden.
        m_oPic_Resize(sender, e)
    End Sub
End Class

' Shows and edits one text item's position, text, font, style, angle, colour, layer, 3D elevation,
' height and key. Initialize translates captions and stores the host panel, and SetHandle stores
' the item handle. SetProps loads values into fields and controls and builds the font and layer
' lists. It must run before any edit, because it sets the cCyrazo object and the font-slot map
' that the handlers read. Each edit handler updates one field and calls pSetAttributes, which
' raises SetText with all fields. The shared m_bPauseEvents flag keeps handlers quiet while code
' fills the controls.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Sits inside the Panel passed to Initialize. Its width follows that panel through m_oPic_Resize,
''' and its own Resize handler stretches the frames and inner controls.
''' </summary>
Friend Class TextProperties

    Inherits System.Windows.Forms.UserControl
    'UPGRADE_NOTE: DefaultEvent attribute will not be upgraded.
    Public Event SetText(ByVal Sender As System.Object, ByVal e As SetTextEventArgs)
    Public ReadOnly Property MaxHeight() As Short
        Get
            ' Turns a fixed twip height into pixels. At 15 twips per pixel, 10275 / 15 = 685, and
            ' CShort rounds any fraction to a whole number.
            Return CShort(10275 / VB6.TwipsPerPixelY)
        End Get
    End Property


    '###################################################################################################################

    Private WithEvents m_oPic As System.Windows.Forms.Panel
    ''' <summary>
    ''' Holds the palette dialog only while PaletteButton1_Click runs; that handler disposes it and
    ''' clears the field before returning.
    ''' </summary>
    Private m_frmPalette As frmPalette
    ''' <summary>
    ''' Set by SetProps and supplies the font list, palette colours and background colour. Being
    ''' WithEvents, each reassignment moves the SelectedPoints handler to the new object.
    ''' </summary>
    Private WithEvents m_oCyrazo As Cyrazo.cCyrazo

    ''' <summary>
    ''' Insertion point of the text. SetProps rounds it to six decimals, and typing or picking a
    ''' point replaces it.
    ''' </summary>
    Private m_x As Single
    Private m_y As Single
    Private m_z As Single
    Private m_sText As String
    Private m_Angle As Single
    Private m_dFontScale As Single
    ''' <summary>
    ''' Colour value last shown on PaletteButton1; it is put back on the button when the palette
    ''' dialog is cancelled.
    ''' </summary>
    Private m_lColor As Integer
    ''' <summary>
    ''' Palette index of the colour. A value below zero skips the white/black substitution in
    ''' SetProps.
    ''' </summary>
    Private m_iColor As Short
    Private m_bBold As Boolean
    Private m_bItalic As Boolean
    Private m_bUnderline As Boolean
    Private m_bStrikeout As Boolean
    ''' <summary>
    ''' Zero-based layer index. It equals the LayersCombo position because SetProps adds one item
    ''' per layer name, in order.
    ''' </summary>
    Private m_iLayer As Short
    ''' <summary>
    ''' Font slot number as listed by GetFonts, not a combo position; m_iFontSlot translates between
    ''' the two.
    ''' </summary>
    Private m_iFontIndex As Short
    ' The font slot of each FontsCombo position.
    Private m_iFontSlot() As Short
    Private m_3DElevation As Single
    Private m_3DHeight As Single
    Private m_sKey As String
    ''' <summary>
    ''' Set through SetHandle and passed back unchanged in every SetText event.
    ''' </summary>
    Private m_lHandle As Integer
    ''' <summary>
    ''' True while code fills the controls. The change and leave handlers test it, so values set by
    ''' code do not raise SetText.
    ''' </summary>
    Private m_bPauseEvents As Boolean

    ''' <summary>
    ''' Selection id sent with SelectPoints. m_oCyrazo_SelectedPoints ignores events whose SelectId
    ''' differs, so selections started elsewhere do not move this text.
    ''' </summary>
    Private Const C_sSelectID As String = "Select Text"


    '###################################################################################################################

    Public Sub Initialize(ByRef oPic As System.Windows.Forms.Panel, ByRef iPicCount As Short)
        ' Each caption is looked up by the control's Tag. An empty translation leaves the designer
        ' caption in place.
        Dim sText As String

        ' Kept True for the whole setup so that no handler raises SetText before the control is
        ' ready.
        m_bPauseEvents = True

        'Ridefinisce il font delle label
        pChangeControlsFont()

        'Mantiene il riferimento all'oggetto picturebox nel quale è inserito
        m_oPic = oPic

        'Traduce le label
        sText = g_oTranslator.GetText(Frame1.Tag)
        If Len(sText) Then Frame1.Text = sText
        sText = g_oTranslator.GetText(Frame3.Tag)
        If Len(sText) Then Frame3.Text = sText
        sText = g_oTranslator.GetText(Frame4.Tag)
        If Len(sText) Then Frame4.Text = sText
        sText = g_oTranslator.GetText(Frame5.Tag)
        If Len(sText) Then Frame5.Text = sText
        sText = g_oTranslator.GetText(Frame6.Tag)
        If Len(sText) Then Frame6.Text = sText

        ' Label, check box and button tags are converted with CStr before the lookup; the frame
        ' tags are passed as they are.
        sText = g_oTranslator.GetText(CStr(lblAngle.Tag))
        If Len(sText) Then lblAngle.Text = sText

        sText = g_oTranslator.GetText(CStr(lblTextHeight.Tag))
        If Len(sText) Then lblTextHeight.Text = sText

        sText = g_oTranslator.GetText(CStr(chkBold.Tag))
        If Len(sText) Then chkBold.Text = sText
        sText = g_oTranslator.GetText(CStr(chkItalic.Tag))
        If Len(sText) Then chkItalic.Text = sText
        sText = g_oTranslator.GetText(CStr(chkStrikeOut.Tag))
        If Len(sText) Then chkStrikeOut.Text = sText
        sText = g_oTranslator.GetText(CStr(chkUnderline.Tag))
        If Len(sText) Then chkUnderline.Text = sText

        sText = g_oTranslator.GetText(CStr(lblColor.Tag))
        If Len(sText) Then lblColor.Text = sText
        sText = g_oTranslator.GetText(CStr(lblLayer.Tag))
        If Len(sText) Then lblLayer.Text = sText

        sText = g_oTranslator.GetText(CStr(cmdPickPoint.Tag))
        If Len(sText) Then cmdPickPoint.Text = sText

        sText = g_oTranslator.GetText(CStr(cmdApply.Tag))
        If Len(sText) Then cmdApply.Text = sText

        sText = g_oTranslator.GetText(CStr(lblElevation.Tag))
        If Len(sText) Then lblElevation.Text = sText
        sText = g_oTranslator.GetText(CStr(lblHeight.Tag))
        If Len(sText) Then lblHeight.Text = sText
        sText = g_oTranslator.GetText(CStr(lblKey.Tag))
        If Len(sText) Then lblKey.Text = sText

        UDElevation.DecimalStep = True
        UDHeight.DecimalStep = True

        ' From here, user edits in the controls raise SetText again.
        m_bPauseEvents = False
    End Sub


    ''' <summary>
    ''' Call it before the user edits. Until then, events carry the previous handle, or zero if none
    ''' was set.
    ''' </summary>
    Public Sub SetHandle(ByRef lHandle As Integer)
        m_lHandle = lHandle
    End Sub


    ''' <summary>
    ''' Loads one item with events paused: it stores every value, fills the text boxes and check
    ''' boxes, rebuilds the font and layer combos, and chooses the button colour. It must run before
    ''' any edit handler, since those read m_oCyrazo and m_iFontSlot.
    ''' </summary>
    Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef X As Single, ByRef y As Single, ByRef z As Single, ByRef sText As String, ByRef iFontIndex As Short, ByRef dFontScale As Single, ByRef bBold As Boolean, ByRef bItalic As Boolean, ByRef bUnderline As Boolean, ByRef bStrikeout As Boolean, ByRef angle As Single, ByRef iColor As Short, ByRef iLayer As Short, ByRef sLayerNames() As String, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
        Dim i As Short
        Dim sFonts() As String
        Dim iCount As Short
        Dim lCount As Integer
        Dim iFontsCount As Integer
        Dim lIndexes() As Integer
        Dim lColors() As Integer

        m_bPauseEvents = True

        m_oCyrazo = oCyrazo
        ' The fields keep the rounded values, and the Leave handlers compare new input against
        ' them.
        m_x = System.Math.Round(X, 6)
        m_y = System.Math.Round(y, 6)
        m_z = System.Math.Round(z, 6)
        m_sText = sText
        m_dFontScale = System.Math.Round(dFontScale, 6)
        m_Angle = System.Math.Round(angle, 6)
        m_bBold = bBold
        m_bItalic = bItalic
        m_bUnderline = bUnderline
        m_bStrikeout = bStrikeout
        m_iColor = iColor
        m_iLayer = iLayer
        m_iFontIndex = iFontIndex
        ' Elevation and height are stored without rounding, unlike the other numbers.
        m_3DElevation = dElevation
        m_3DHeight = dHeight
        m_sKey = sKey

        'Inserisce i dati nei controlli
        txtX.Text = CStr(m_x)
        txtY.Text = CStr(m_y)
        txtZ.Text = CStr(m_z)
        txtText.Text = m_sText
        txtFontScale.Text = CStr(m_dFontScale)
        txtAngle.Text = CStr(m_Angle)
        txtKey.Text = m_sKey

        ' CShort(True) is -1 in VB, so Abs maps True to 1 (Checked) and False to 0 (Unchecked).
        chkBold.CheckState = System.Math.Abs(CShort(m_bBold))
        chkItalic.CheckState = System.Math.Abs(CShort(m_bItalic))
        chkUnderline.CheckState = System.Math.Abs(CShort(m_bUnderline))
        chkStrikeOut.CheckState = System.Math.Abs(CShort(m_bStrikeout))

        'Carica la lista combo dei font disponibili
        FontsCombo.Items.Clear()
        ' GetFonts fills sFonts and lIndexes and returns a count. The loop reads sFonts from 1 up
        ' to that count.
        iFontsCount = m_oCyrazo.GetFonts(sFonts, lIndexes)
        lCount = 0
        ' Gives one entry per listed slot plus one spare; only the first lCount entries receive
        ' real slot numbers.
        ReDim m_iFontSlot(iFontsCount)
        ' Slot 1 is preset for position 0, so the fallback entry added when no name is listed
        ' still maps to a slot.
        m_iFontSlot(0) = 1
        For i = 1 To iFontsCount
            ' A blank name in slot 1 is replaced by the current font name of m_oCyrazo. Blank
            ' names in later slots are left out of the combo.
            If Trim(sFonts(i)) = "" And i = 1 Then
                sFonts(i) = m_oCyrazo.Font.Name
            End If
            ' Example: slots 1 to 4 named blank, A, blank, C with current font S give combo items
            ' S, A, C and m_iFontSlot entries 1, 2, 4.
            If Trim(sFonts(i)) <> "" Then
                m_iFontSlot(lCount) = i
                lCount = lCount + 1
                FontsCombo.Items.Add(sFonts(i))
            End If
        Next i
        ' With no named font, the combo holds only the current font, which maps to slot 1 through
        ' the preset first entry.
        If lCount = 0 Then
            FontsCombo.Items.Add(m_oCyrazo.Font.Name)
        End If
        ' m_iFontIndex is a font slot; the combo position listing that slot is selected. A slot
        ' not listed falls back to the first font.
        FontsCombo.SelectedIndex = System.Array.IndexOf(m_iFontSlot, m_iFontIndex, 0, FontsCombo.Items.Count)
        If FontsCombo.SelectedIndex < 0 Then FontsCombo.SelectedIndex = 0
        ' GetPalColor turns the palette index into the colour value shown on the button.
        PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)
        If m_iColor > -1 Then
            ' For white on a black background, or black on a white background, the raw entry from
            ' GetPalette replaces the GetPalColor value.
            If (PaletteButton1.BackColor = ColorTranslator.ToOle(Color.White) And m_oCyrazo.BackColor.Equals(Color.Black)) Or (PaletteButton1.BackColor = ColorTranslator.ToOle(Color.Black) And m_oCyrazo.BackColor.Equals(Color.White)) Then
                m_oCyrazo.GetPalette(lColors)
                PaletteButton1.BackColor = lColors(m_iColor)
            End If
        End If
        ' Records what the button shows, so a cancelled palette dialog can restore it.
        m_lColor = PaletteButton1.BackColor
        'Carica la lista combo dei layer disponibili
        LayersCombo.Items.Clear()
        ' ALen is taken as the upper bound, so names are added from index 0 through ALen. Each
        ' item reads as index, colon, name, for example 3:Walls.
        For iCount = 0 To ALen(sLayerNames)
            LayersCombo.Items.Add(iCount & ":" & sLayerNames(iCount))
        Next iCount
        If LayersCombo.Items.Count > 0 Then
            ' SelectedIndexChanged fires here, but LayersCombo_Click ignores it because events are
            ' paused.
            LayersCombo.SelectedIndex = CInt(m_iLayer)
        End If

        ' If setting Value raises Change, the pause flag keeps that from reaching SetText.
        UDElevation.Value = m_3DElevation
        UDHeight.Value = m_3DHeight

        m_bPauseEvents = False
    End Sub


    '###################################################################################################################


    Private Sub chkBold_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles chkBold.MouseMove
        ' Resets the host panel's cursor to the default arrow when the pointer moves over this
        ' control. The null test covers use before Initialize has stored the panel.
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub chkItalic_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles chkItalic.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub chkStrikeOut_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles chkStrikeOut.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub chkUnderline_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles chkUnderline.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        ' Runs the Leave logic of txtText directly, so the text is sent while focus stays in the
        ' box. Nothing is raised if the text is unchanged.
        txtText_Leave(txtText, New System.EventArgs())
    End Sub


    Private Sub cmdApply_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdApply.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        ' Same cursor reset as the check boxes, here for the Apply button.
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub cmdPickPoint_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Frame2_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Frame3_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Frame4_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Frame5_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Frame6_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub Label1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub LayersCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayersCombo.MouseMove
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblAngle.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblColor.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblElevation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblElevation.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblHeader_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblHeight_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblHeight.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblLayer_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLayer.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblSize_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    ''' <summary>
    ''' Starts a point selection on m_oCyrazo under this control's selection id with a count of 2,
    ''' passing the current X and Y in element 1. The chosen position is handled in
    ''' m_oCyrazo_SelectedPoints.
    ''' </summary>
    Private Sub cmdPickPoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint.Click
        Dim lPoints As Integer
        Dim x1(1) As Single
        Dim y1(1) As Single
        Dim z(1) As Single

        lPoints = 2

        x1(1) = m_x
        y1(1) = m_y

        m_oCyrazo.SelectPoints(C_sSelectID, lPoints, x1, y1, z)

    End Sub


    Private Sub chkBold_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBold.CheckStateChanged
        If Not m_bPauseEvents Then
            ' Under Option Strict Off, Checked (1) becomes True and Unchecked (0) becomes False.
            ' Indeterminate (2) also becomes True.
            m_bBold = chkBold.CheckState
            pSetAttributes()
        End If
    End Sub


    Private Sub chkItalic_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkItalic.CheckStateChanged
        If Not m_bPauseEvents Then
            m_bItalic = chkItalic.CheckState
            pSetAttributes()
        End If
    End Sub


    Private Sub chkUnderline_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUnderline.CheckStateChanged
        If Not m_bPauseEvents Then
            m_bUnderline = chkUnderline.CheckState
            pSetAttributes()
        End If
    End Sub


    Private Sub chkStrikeOut_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkStrikeOut.CheckStateChanged
        If Not m_bPauseEvents Then
            m_bStrikeout = chkStrikeOut.CheckState
            pSetAttributes()
        End If
    End Sub


    ''' <summary>
    ''' Handles SelectedIndexChanged despite its name. The combo position is used directly as the
    ''' layer index.
    ''' </summary>
    Private Sub LayersCombo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged
        If Not m_bPauseEvents Then
            m_iLayer = LayersCombo.SelectedIndex
            pSetAttributes()
        End If
    End Sub


    ''' <summary>
    ''' Needs SetProps to have filled m_iFontSlot first, because the combo position is looked up in
    ''' that array.
    ''' </summary>
    Private Sub FontsCombo_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FontsCombo.SelectedIndexChanged
        If Not m_bPauseEvents Then
            ' The reported font index is the slot of the font at that combo position.
            m_iFontIndex = m_iFontSlot(FontsCombo.SelectedIndex)
            pSetAttributes()
        End If
    End Sub


    ''' <summary>
    ''' Acts only on events with this control's selection id and exactly two points. It takes
    ''' element 2 as the new X and Y and leaves Z unchanged.
    ''' </summary>
    Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints
        If e.SelectId = C_sSelectID Then
            If e.lPointNumber = 2 Then
                m_x = e.x1(2)
                m_y = e.y1(2)
                ' Setting the text boxes here raises nothing by itself, because their handlers run
                ' on Leave and not on text change.
                txtX.Text = CStr(m_x)
                txtY.Text = CStr(m_y)
                ' Clears the pause flag before raising SetText, so later edits in the controls
                ' raise events too.
                m_bPauseEvents = False
                pSetAttributes()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Keeps this control 15 pixels narrower than the host panel. An error in the assignment is
    ''' skipped by On Error Resume Next.
    ''' </summary>
    Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
        On Error Resume Next
        Me.Width = m_oPic.Width - 15
    End Sub


    ''' <summary>
    ''' Opens the palette dialog modally and hands it PaletteButton1. On OK, the picked colour and
    ''' index are stored and sent; on cancel, the button gets its colour back from m_lColor.
    ''' </summary>
    Private Sub PaletteButton1_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PaletteButton1.Click
        m_frmPalette = New frmPalette
        m_frmPalette.PaletteButton1 = PaletteButton1
        PreparePalette(m_frmPalette)

        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)
        ' BeforeLoadForm and AfterLoadForm surround the modal ShowDialog call.
        BeforeLoadForm()
        m_frmPalette.ShowDialog(Me)
        AfterLoadForm()
        If m_frmPalette.m_fOk Then
            m_lColor = m_frmPalette.m_ColorPickedClr
            m_iColor = m_frmPalette.m_ColorPickedIndex
            pSetAttributes()
        Else
            ' The dialog holds PaletteButton1, so the last accepted colour is written back to the
            ' button.
            PaletteButton1.BackColor = m_lColor
        End If
        ' The dialog is disposed on both paths and the field is cleared, so no dialog outlives
        ' this handler.
        m_frmPalette.Dispose()
        m_frmPalette = Nothing
    End Sub


    Private Sub txtAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtAngle.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtFontScale_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtFontScale.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        ' Return runs the Leave logic at once without moving focus.
        If KeyCode = System.Windows.Forms.Keys.Return Then txtKey_Leave(txtKey, New System.EventArgs())
    End Sub


    Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave
        If Not m_bPauseEvents Then
            ' Only a changed key raises SetText, so pressing Return and then leaving the box sends
            ' the key once.
            If txtKey.Text <> m_sKey Then
                m_sKey = txtKey.Text
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtText_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtText.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtX_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtX.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        If KeyCode = System.Windows.Forms.Keys.Return Then txtX_Leave(txtX, New System.EventArgs())
    End Sub


    Private Sub txtX_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX.Leave
        Dim dNewX As Single
        Dim sTmp As String
        If Not m_bPauseEvents Then
            ' Commas become dots before IsNumeric and Val, because Val reads only a dot as the
            ' decimal separator: 1,5 becomes 1.5.
            sTmp = Replace(txtX.Text, ",", ".")
            ' Input that is not numeric, empty text included, restores the last accepted value and
            ' raises nothing.
            If Not IsNumeric(sTmp) Then
                txtX.Text = CStr(m_x)
                Exit Sub
            End If
            dNewX = CSng(Val(Replace(txtX.Text, ",", ".")))
            ' An equal value raises nothing, so pressing Return and then leaving the box sends a
            ' change once.
            If dNewX <> m_x Then
                m_x = dNewX
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub txtX_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtY_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtY.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        ' Return commits Y the same way as txtX_KeyDown.
        If KeyCode = System.Windows.Forms.Keys.Return Then txtY_Leave(txtY, New System.EventArgs())
    End Sub


    Private Sub txtY_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY.Leave
        Dim dNewY As Single
        Dim sTmp As String
        ' Same parsing, restore and change check as txtX_Leave, applied to Y.
        If Not m_bPauseEvents Then
            sTmp = Replace(txtY.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtY.Text = CStr(m_y)
                Exit Sub
            End If
            dNewY = CSng(Val(Replace(txtY.Text, ",", ".")))
            If dNewY <> m_y Then
                m_y = dNewY
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub txtY_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtZ_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZ.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        If KeyCode = System.Windows.Forms.Keys.Return Then txtZ_Leave(txtZ, New System.EventArgs())
    End Sub


    Private Sub txtZ_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ.Leave
        Dim dNewZ As Single
        Dim sTmp As String
        ' Same parsing, restore and change check as txtX_Leave, applied to Z.
        If Not m_bPauseEvents Then
            sTmp = Replace(txtZ.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtZ.Text = CStr(m_z)
                Exit Sub
            End If
            dNewZ = CSng(Val(Replace(txtZ.Text, ",", ".")))
            If dNewZ <> m_z Then
                m_z = dNewZ
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub txtZ_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ.MouseMove
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim X As Single = eventArgs.X
        Dim y As Single = eventArgs.Y
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtAngle_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtAngle.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        If KeyCode = System.Windows.Forms.Keys.Return Then txtAngle_Leave(txtAngle, New System.EventArgs())
    End Sub


    Private Sub txtAngle_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAngle.Leave
        Dim dNewAngle As Single
        Dim sTmp As String
        ' Same parsing, restore and change check as txtX_Leave, applied to the angle.
        If Not m_bPauseEvents Then
            sTmp = Replace(txtAngle.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtAngle.Text = CStr(m_Angle)
                Exit Sub
            End If
            dNewAngle = CSng(Val(Replace(txtAngle.Text, ",", ".")))
            If dNewAngle <> m_Angle Then
                m_Angle = dNewAngle
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub txtText_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtText.Leave
        If Not m_bPauseEvents Then
            ' Empty text is accepted; only a difference from m_sText raises SetText.
            If txtText.Text <> m_sText Then
                m_sText = txtText.Text
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub txtFontScale_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtFontScale.KeyDown
        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)
        If KeyCode = System.Windows.Forms.Keys.Return Then txtFontScale_Leave(txtFontScale, New System.EventArgs())
    End Sub


    Private Sub txtFontScale_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFontScale.Leave
        Dim dNewScale As Single
        Dim sTmp As String
        ' Same checks as txtX_Leave. Any numeric scale, including zero or a negative number, is
        ' accepted and sent.
        If Not m_bPauseEvents Then
            sTmp = Replace(txtFontScale.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtFontScale.Text = CStr(m_dFontScale)
                Exit Sub
            End If
            dNewScale = CSng(Val(Replace(txtFontScale.Text, ",", ".")))
            If dNewScale <> m_dFontScale Then
                m_dFontScale = dNewScale
                pSetAttributes()
            End If
        End If
    End Sub


    Private Sub UDElevation_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDElevation.Change

        If Not m_bPauseEvents Then
            ' Value is turned into text, commas become dots, and Val reads it back, so 2,5 gives
            ' 2.5 whatever the culture's separator. No equality test is made, so every Change
            ' raises SetText.
            m_3DElevation = CSng(Val(Replace(UDElevation.Value, ",", ".")))
            pSetAttributes()
        End If

    End Sub


    Private Sub UDHeight_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDHeight.Change

        If Not m_bPauseEvents Then
            ' Same conversion as UDElevation_Change, and every Change raises SetText.
            m_3DHeight = CSng(Val(Replace(UDHeight.Value, ",", ".")))
            pSetAttributes()
        End If


    End Sub


    Private Sub TextProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

        On Error Resume Next

        ' Each frame keeps equal margins on both sides: Left 8 in a control 300 wide gives a width
        ' of 284. A width that would not be positive is skipped.
        If (Me.Width - 2 * Frame1.Left) > 0 Then Frame1.Width = Me.Width - 2 * Frame1.Left
        If (Me.Width - 2 * Frame2.Left) > 0 Then Frame2.Width = Me.Width - 2 * Frame2.Left
        If (Me.Width - 2 * Frame3.Left) > 0 Then Frame3.Width = Me.Width - 2 * Frame3.Left
        If (Me.Width - 2 * Frame4.Left) > 0 Then Frame4.Width = Me.Width - 2 * Frame4.Left
        If (Me.Width - 2 * Frame5.Left) > 0 Then Frame5.Width = Me.Width - 2 * Frame5.Left
        If (Me.Width - 2 * Frame6.Left) > 0 Then Frame6.Width = Me.Width - 2 * Frame6.Left

        ' Inner controls are inset 20 pixels from each side of their frame; the font combo follows
        ' Frame2.
        LayersCombo.Left = Frame6.Left + 20
        LayersCombo.Width = Frame6.Width - 40
        txtText.Width = Frame4.Width - 40
        txtText.Left = Frame4.Left + 20
        FontsCombo.Width = Frame2.Width - 40
        FontsCombo.Left = Frame2.Left + 20

        ' Apply spans the middle two thirds of the text box: a box 240 wide puts it 40 in, with a
        ' width of 160.
        cmdApply.Left = txtText.Left + txtText.Width / 6
        cmdApply.Width = 2 * txtText.Width / 3

        ' The up-down controls sit 10 pixels to the right of their labels.
        UDElevation.Left = lblElevation.Left + lblElevation.Width + 10
        UDHeight.Left = lblHeight.Left + lblHeight.Width + 10

    End Sub


    Private Sub UserControl_Terminate()

        ' Drops the references to the palette dialog, the cCyrazo object and the host panel.
        ' Clearing m_oCyrazo also detaches its WithEvents handler.
        If m_frmPalette IsNot Nothing Then m_frmPalette = Nothing
        m_oCyrazo = Nothing
        m_oPic = Nothing

    End Sub


    ''' <summary>
    ''' Every edit path ends here. It raises SetText with all current fields; while
    ''' fProgramIsTerminating is set, changes stay in the fields only.
    ''' </summary>
    Private Sub pSetAttributes()
        If Not fProgramIsTerminating Then
            RaiseEvent SetText(Me, New SetTextEventArgs(m_lHandle, m_x, m_y, m_z, m_sText, m_iFontIndex, m_dFontScale, m_bBold, m_bItalic, m_bUnderline, m_bStrikeout, m_Angle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_sKey))
        End If
    End Sub


    ''' <summary>
    ''' Applies the font name and character set from GetFontName and GetFontCharset to each direct
    ''' child control. Controls nested in frames are not visited, and an error on any control is
    ''' skipped.
    ''' </summary>
    Private Sub pChangeControlsFont()
        On Error Resume Next
        Dim ctl As System.Windows.Forms.Control

        For Each ctl In Me.Controls
            ctl.Font = VB6.FontChangeName(ctl.Font, GetFontName)
            ctl.Font = VB6.FontChangeGdiCharSet(ctl.Font, GetFontCharset)
        Next ctl

    End Sub

    ''' <summary>
    ''' Reapplies the width rule from the host panel each time visibility changes.
    ''' </summary>
    Private Sub TextProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        m_oPic_Resize(sender, e)
    End Sub

    ''' <summary>
    ''' Holds all properties of the item plus its handle in public fields. The constructor's
    ''' argument order matches the RaiseEvent call in pSetAttributes.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("SetTextEventArgs_NET.SetTextEventArgs")> Public NotInheritable Class SetTextEventArgs
        Inherits System.EventArgs

        Public lHandle As Integer
        Public X As Single
        Public y As Single
        Public z As Single
        Public sText As String
        Public iFontIndex As Short
        Public dFontScale As Single
        Public bBold As Boolean
        Public bItalic As Boolean
        Public bUnderline As Boolean
        Public bStrikeout As Boolean
        Public angle As Single
        Public iColor As Short
        Public iLayer As Short
        Public dElevation As Single
        Public dHeight As Single
        Public sKey As String

        ''' <summary>
        ''' The ByRef arguments are only read and copied into the fields.
        ''' </summary>
        Public Sub New(ByRef lHandle As Integer, ByRef X As Single, ByRef y As Single, ByRef z As Single, ByRef sText As String, ByRef iFontIndex As Short, ByRef dFontScale As Single, ByRef bBold As Boolean, ByRef bItalic As Boolean, ByRef bUnderline As Boolean, ByRef bStrikeout As Boolean, ByRef angle As Single, ByRef iColor As Short, ByRef iLayer As Short, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
            Me.lHandle = lHandle
            Me.X = X
            Me.y = y
            Me.z = z
            Me.sText = sText
            Me.iFontIndex = iFontIndex
            Me.dFontScale = dFontScale
            Me.bBold = bBold
            Me.bItalic = bItalic
            Me.bUnderline = bUnderline
            Me.bStrikeout = bStrikeout
            Me.angle = angle
            Me.iColor = iColor
            Me.iLayer = iLayer
            Me.dElevation = dElevation
            Me.dHeight = dHeight
            Me.sKey = sKey
        End Sub
    End Class

End Class

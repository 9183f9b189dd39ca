' A property panel, hosted in a Panel, for viewing and editing one arc. It shows the arc's
' coordinates, radius, angles, colour, width, line style, layer, elevation, height and key.
' SetProps loads the values, rounds them and fills the controls, with m_bPauseEvents raised so
' that filling the controls does not echo edits back. After that, each user edit updates the
' private fields, rebuilds the dependent geometry through the cCyrazoMath helper and funnels into
' pSetAttributes. pSetAttributes raises SetArc with the complete current state. A centre can also
' be picked on the canvas: the pick request is sent through cCyrazo.SelectPoints and the reply
' arrives in its SelectedPoints event.
Imports Microsoft.VisualBasic.Compatibility
Imports Cyrazo.avMath
Imports VB = Microsoft.VisualBasic
Imports vb6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class ArcProperties
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' The host panel that Initialize supplies. Its Resize drives this control's width, and the
    ''' MouseMove handlers reset its cursor; until Initialize runs it is Nothing.
    ''' </summary>
    Private WithEvents m_oPic As System.Windows.Forms.Panel
    Private m_frmPalette As frmPalette
    ''' <summary>
    ''' The drawing engine supplied by SetProps. It provides palette lookups, the canvas background
    ''' colour and interactive point picking, and its SelectedPoints event is handled below.
    ''' </summary>
    Private WithEvents m_oCyrazo As Cyrazo.cCyrazo
    ''' <summary>
    ''' The nine m_x/m_y/m_z fields hold start point, end point and centre. Radius and angles are
    ''' derived from the x and y values only, so the z values never take part in the geometry.
    ''' </summary>
    Private m_x1 As Single
    Private m_y1 As Single
    Private m_z1 As Single
    Private m_x2 As Single
    Private m_y2 As Single
    Private m_z2 As Single
    Private m_xc As Single
    Private m_yc As Single
    Private m_zc As Single
    ''' <summary>
    ''' Derived values. SetProps computes them from the points; after that, edits to one side
    ''' (radius or angle) rewrite the points instead.
    ''' </summary>
    Private m_radius As Single
    Private m_startAngle As Single
    Private m_endAngle As Single
    ''' <summary>
    ''' The colour value actually shown on PaletteButton1. It is kept so that the button can be
    ''' reset when the palette dialog is cancelled; m_iColor is the palette index sent out in
    ''' SetArc.
    ''' </summary>
    Private m_lColor As Integer
    Private m_iColor As Short
    Private m_iWidth As Short
    Private m_iStyle As Short
    Private m_iLayer As Short
    Private m_lHandle As Integer
    ''' <summary>
    ''' While True, every change handler that respects it ignores control updates. Initialize and
    ''' SetProps set it around their bulk writes so that they raise no SetArc.
    ''' </summary>
    Private m_bPauseEvents As Boolean
    Private m_3DElevation As Single
    Private m_3DHeight As Single
    Private m_sKey As String
    Private oMath As Cyrazo.avMath.cCyrazoMath
    ''' <summary>
    ''' Scratch offsets shared by the centre-move handlers; the translation they hold is applied
    ''' equally to both end points.
    ''' </summary>
    Private dx As Single
    Private dy As Single
    ''' <summary>
    ''' Chord length between the start and end points as last computed by calcCenter.
    ''' txtRadius_Leave reads it as the lower radius bound, and it is 0 until calcCenter first runs.
    ''' </summary>
    Private q As Single
    ''' <summary>
    ''' SelectId tag for the centre-pick request, matched in m_oCyrazo_SelectedPoints so that
    ''' replies to other pick requests are ignored.
    ''' </summary>
    Private Const C_sSelectID_1 As String = "Select Point1 Arc"
    ''' <summary>
    ''' Raised by pSetAttributes with the full arc state after any accepted edit. Radius and angles
    ''' are not in the payload, so a receiver gets the arc only as the three points.
    ''' </summary>
    Public Event SetArc(ByVal Sender As Object, ByVal e As SetArcEventArgs)
    ''' <summary>
    ''' Payload of SetArc: a plain snapshot of every editable attribute. The constructor copies each
    ''' argument into the public field of the same name.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("SetArcEventArgs_NET.SetArcEventArgs")> _
    Public NotInheritable Class SetArcEventArgs
        Inherits EventArgs
        Public lHandle As Integer
        Public x1 As Single
        Public y1 As Single
        Public z1 As Single
        Public x2 As Single
        Public y2 As Single
        Public z2 As Single
        Public xc As Single
        Public yc As Single
        Public zc As Single
        Public iWidth As System.Int16
        Public iStyle As System.Int16
        Public iColor As System.Int16
        Public iLayer As System.Int16
        Public dElevation As Single
        Public dHeight As Single
        Public sKey As String
        Public Sub New(ByRef lHandle As Integer, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef iWidth As System.Int16, ByRef iStyle As System.Int16, ByRef iColor As System.Int16, ByRef iLayer As System.Int16, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
            MyBase.New()
            Me.lHandle = lHandle
            Me.x1 = x1
            Me.y1 = y1
            Me.z1 = z1
            Me.x2 = x2
            Me.y2 = y2
            Me.z2 = z2
            Me.xc = xc
            Me.yc = yc
            Me.zc = zc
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
    ''' Converts the fixed twip extent to pixels; at the common 15 twips per pixel, 180900 / 15 =
    ''' 12060.
    ''' </summary>
    Public ReadOnly Property MaxHeight() As System.Int16
        Get
            MaxHeight = 180900 / VB6.TwipsPerPixelY
        End Get
    End Property
    ''' <summary>
    ''' Must run before SetProps. It applies the UI font, stores the host panel and replaces each
    ''' caption with its translation, using the control's Tag as the key; an empty translation
    ''' leaves the designer caption in place. It also sets the width spinner's minimum to 1 and lets
    ''' the elevation and height spinners step in decimals.
    ''' </summary>
    Public Sub Initialize(ByRef oPic As System.Windows.Forms.Panel, ByRef iLineStylesCount As System.Int16)
        m_bPauseEvents = True
        Call pChangeControlsFont()
        m_oPic = oPic
        Dim sTmp As String
        sTmp = g_oTranslator.GetText(Frame1.Tag)
        If Len(sTmp) Then Frame1.Text = sTmp
        sTmp = g_oTranslator.GetText(Frame2.Tag)
        If Len(sTmp) Then Frame2.Text = sTmp
        sTmp = g_oTranslator.GetText(Frame3.Tag)
        If Len(sTmp) Then Frame3.Text = sTmp
        sTmp = g_oTranslator.GetText(Frame4.Tag)
        If Len(sTmp) Then Frame4.Text = sTmp
        sTmp = g_oTranslator.GetText(Frame5.Tag)
        If Len(sTmp) Then Frame5.Text = sTmp
        sTmp = g_oTranslator.GetText(Frame6.Tag)
        If Len(sTmp) Then Frame6.Text = sTmp
        sTmp = g_oTranslator.GetText(Frame7.Tag)
        If Len(sTmp) Then Frame7.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblColor.Tag))
        If Len(sTmp) Then lblColor.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblWidth.Tag))
        If Len(sTmp) Then lblWidth.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblLayer.Tag))
        If Len(sTmp) Then lblLayer.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblLineStyle.Tag))
        If Len(sTmp) Then lblLineStyle.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(cmdPickPoint1.Tag))
        If Len(sTmp) Then cmdPickPoint1.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblElevation.Tag))
        If Len(sTmp) Then lblElevation.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblHeight.Tag))
        If Len(sTmp) Then lblHeight.Text = sTmp
        sTmp = g_oTranslator.GetText(CStr(lblKey.Tag))
        If Len(sTmp) Then lblKey.Text = sTmp
        UDWidth.MinValue = 1
        UDElevation.DecimalStep = True
        UDHeight.DecimalStep = True
        m_bPauseEvents = False
    End Sub
    ''' <summary>
    ''' The handle stored here is the one every later SetArc carries in lHandle, so it must match
    ''' the arc currently shown.
    ''' </summary>
    Public Sub SetHandle(ByRef lHandle As Integer)
        m_lHandle = lHandle
    End Sub
    ''' <summary>
    ''' Loads an arc into the panel. Coordinates are rounded to 6 decimals before they are stored
    ''' and shown. Radius and angles are derived from the rounded points, and then the colour,
    ''' width, style and layer controls are filled. m_bPauseEvents stays True throughout, so setting
    ''' SelectedIndex or spinner values raises no SetArc.
    ''' </summary>
    Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef xc As Single, ByRef yc As Single, ByRef zc As Single, ByRef iWidth As System.Int16, ByRef iStyle As System.Int16, ByRef iColor As System.Int16, ByRef iLayer As System.Int16, ByRef sLayerNames() As String, ByRef dElevation As Single, ByRef dHeight As Single, ByRef sKey As String)
        m_bPauseEvents = True
        m_oCyrazo = oCyrazo
        ' A fresh math helper is made on every load; every calc* method depends on it, so no
        ' geometry edit can run before SetProps.
        oMath = New Cyrazo.avMath.cCyrazoMath
        m_x1 = Math.Round(x1, 6)
        m_y1 = Math.Round(y1, 6)
        m_z1 = Math.Round(z1, 6)
        m_x2 = Math.Round(x2, 6)
        m_y2 = Math.Round(y2, 6)
        m_z2 = Math.Round(z2, 6)
        m_xc = Math.Round(xc, 6)
        m_yc = Math.Round(yc, 6)
        m_zc = Math.Round(zc, 6)
        m_iColor = iColor
        m_iWidth = iWidth
        m_iStyle = iStyle
        m_iLayer = iLayer
        m_3DElevation = dElevation
        m_3DHeight = dHeight
        m_sKey = sKey
        txtX1.Text = CStr(m_x1)
        txtY1.Text = CStr(m_y1)
        txtZ1.Text = CStr(m_z1)
        txtX2.Text = CStr(m_x2)
        txtY2.Text = CStr(m_y2)
        txtZ2.Text = CStr(m_z2)
        txtXc.Text = CStr(m_xc)
        txtYc.Text = CStr(m_yc)
        txtZc.Text = CStr(m_zc)
        txtKey.Text = m_sKey
        ' The order matters: the angles are measured around the centre using the points, and the
        ' radius comes from point 1 alone.
        calcRadius()
        calcStartAngle()
        calcEndAngle()
        txtRadius.Text = CStr(m_radius)
        txtStartAngle.Text = CStr(m_startAngle)
        txtEndAngle.Text = CStr(m_endAngle)
        PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)
        Dim aPal() As Integer
        ' For a non-negative index, a pure white button on a black canvas, or pure black on white,
        ' is replaced with the raw palette entry aPal(index) read from GetPalette.
        If m_iColor > -1 Then
            If (PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) And m_oCyrazo.BackColor.Equals(System.Drawing.Color.Black)) _
            Or (PaletteButton1.BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) And m_oCyrazo.BackColor.Equals(System.Drawing.Color.White)) Then
                m_oCyrazo.GetPalette(aPal)
                PaletteButton1.BackColor = aPal(CInt(m_iColor))
            End If
        End If
        ' Whatever colour ends up on the button becomes the fallback that PaletteButton1_Click
        ' restores on cancel.
        m_lColor = PaletteButton1.BackColor
        UDWidth.Value = m_iWidth
        LineStylesCombo.Items.Clear()
        Dim i As System.Int16
        ' The style list is rebuilt from g_picLineStyles, the same image list that
        ' LineStylesCombo_DrawItem paints from, so item index and image index line up.
        PrepareLineStyles(m_oCyrazo, False)
        FillPictureCombo(LineStylesCombo, g_picLineStyles)
        LineStylesCombo.MaxDropDownItems = 8
        ' m_iStyle must be a valid item index here; an out-of-range SelectedIndex makes the
        ' ComboBox throw.
        If LineStylesCombo.Items.Count > 0 Then LineStylesCombo.SelectedIndex = m_iStyle
        LayersCombo.Items.Clear()
        ' Each layer name is listed as "index:name", in order from 0, so a combo index equals a
        ' layer number and LayersCombo_SelectedIndexChanged can store the index directly as
        ' m_iLayer.
        For i = 0 To ALen(sLayerNames)
            LayersCombo.Items.Add((CStr(i) & ":" & sLayerNames(i)))
        Next i
        If LayersCombo.Items.Count > 0 Then LayersCombo.SelectedIndex = m_iLayer
        UDElevation.Value = m_3DElevation
        UDHeight.Value = m_3DHeight
        m_bPauseEvents = False
    End Sub
    ''' <summary>
    ''' For a transformed arc, frames 1 to 5 are hidden, and frames 6 and 7 move up to 120 and 3135
    ''' twips so that no gap is left. Otherwise all frames show and those two return to 7635 and
    ''' 10680 twips.
    ''' </summary>
    Public Sub ChangeVisibility(ByRef bHasBeenTransformed As Boolean)
        If bHasBeenTransformed = False Then
            Frame1.Visible = True
            Frame2.Visible = True
            Frame3.Visible = True
            Frame4.Visible = True
            Frame5.Visible = True
            Frame6.Top = VB6.TwipsToPixelsY(7635)
            Frame7.Top = VB6.TwipsToPixelsY(10680)
        Else
            Frame1.Visible = False
            Frame2.Visible = False
            Frame3.Visible = False
            Frame4.Visible = False
            Frame5.Visible = False
            Frame6.Top = VB6.TwipsToPixelsY(120)
            Frame7.Top = VB6.TwipsToPixelsY(3135)
        End If
    End Sub
    ''' <summary>
    ''' The start point and the centre are passed in that order, and the result lands in
    ''' m_startAngle, the field SetProps then displays and txtStartAngle_Leave compares against.
    ''' </summary>
    Private Sub calcStartAngle()
        oMath.LineInclination(m_x1, m_y1, m_xc, m_yc, m_startAngle)
    End Sub
    Private Sub calcEndAngle()
        oMath.LineInclination(m_x2, m_y2, m_xc, m_yc, m_endAngle)
    End Sub
    ''' <summary>
    ''' Planar distance from the centre to point 1; for example, point 1 at (3,4) with centre (0,0)
    ''' gives sqrt(9+16) = 5. Point 2 is not consulted.
    ''' </summary>
    Private Sub calcRadius()
        m_radius = Math.Sqrt(Math.Pow((m_x1 - m_xc), 2) + Math.Pow((m_y1 - m_yc), 2))
    End Sub
    ''' <summary>
    ''' Places point 1 on the current circle at m_startAngle around the centre, overwriting m_x1 and
    ''' m_y1; m_z1 is left as it was.
    ''' </summary>
    Private Sub calcStartPoint()
        oMath.PolarPoint(m_xc, m_yc, m_radius, m_startAngle, m_x1, m_y1)
    End Sub
    Private Sub calcEndPoint()
        oMath.PolarPoint(m_xc, m_yc, m_radius, m_endAngle, m_x2, m_y2)
    End Sub
    ''' <summary>
    ''' Keeps both end points fixed and moves the centre so that the arc has radius m_radius. The
    ''' centre lies on the perpendicular bisector of the chord, at distance sqrt(r² − (q/2)²) from
    ''' the chord midpoint. The unit normal used is (y1−y2, x2−x1)/q.
    ''' </summary>
    Private Sub calcCenter()
        Dim xm As Single
        Dim ym As Single
        oMath.LineCenter(m_x1, m_y1, m_x2, m_y2, xm, ym)
        ' Recomputes q, the chord length; txtRadius_Leave later reads this same field as its
        ' minimum radius.
        oMath.Distance(m_x1, m_y1, m_x2, m_y2, q)
        Dim a As Single
        Dim b As Single
        Dim c As Single
        ' A circle through both points needs r ≥ q/2. Radii below that go to the Else branch.
        If m_radius > (q / 2) Or m_radius = (q / 2) Then
            oMath.LineEquation(m_x1, m_y1, m_x2, m_y2, a, b, c)
            ' The sign of the old centre in the chord's line equation selects which of the two
            ' candidate centres (plus or minus the normal) is used.
            If (a * m_xc + b * m_yc + c > 0) Then
                ' Example: P1 (0,0), P2 (4,0) and r = 5 give midpoint (2,0), q = 4 and offset
                ' sqrt(25−4) ≈ 4.583 along normal (0,1). The centre becomes (2, 4.583) here, or
                ' (2, −4.583) in the Else branch.
                m_xc = xm + Math.Sqrt(Math.Pow(m_radius, 2) - (Math.Pow((q / 2), 2))) * (m_y1 - m_y2) / q
                m_yc = ym + Math.Sqrt(Math.Pow(m_radius, 2) - (Math.Pow((q / 2), 2))) * (m_x2 - m_x1) / q
            Else
                m_xc = xm - Math.Sqrt(Math.Pow(m_radius, 2) - (Math.Pow((q / 2), 2))) * (m_y1 - m_y2) / q
                m_yc = ym - Math.Sqrt(Math.Pow(m_radius, 2) - (Math.Pow((q / 2), 2))) * (m_x2 - m_x1) / q
            End If
        Else
            ' The radius is raised to half the chord, and the recursion then takes the first
            ' branch with zero offset, so the centre becomes the chord midpoint. For example, r =
            ' 1 on a chord of 4 gives r = 2 and centre (2,0).
            txtRadius.Text = CStr(q / 2)
            m_radius = q / 2
            calcCenter()
        End If
    End Sub
    ''' <summary>
    ''' The line-style combo is owner-drawn. Index −1 (no item) draws nothing, and each other item
    ''' is painted as the image at the same index in g_picLineStyles.
    ''' </summary>
    Private Sub LineStylesCombo_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem
        If e.Index = -1 Then Exit Sub
        e.Graphics.DrawImage(g_picLineStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
    End Sub
    ''' <summary>
    ''' Like every MouseMove handler below, this one only resets the host panel's cursor to the
    ''' default while the pointer is over this panel. The decoded Button, Shift, X and y values are
    ''' not read.
    ''' </summary>
    Private Sub cmdPickPoint1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' These Frame handlers repeat the same cursor reset, but they have no Handles clause and take
    ''' VB6-style ByRef arguments.
    ''' </summary>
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
    Private Sub Frame7_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblColor.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblElevation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblElevation.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblHeight_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblHeight.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblLayer_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLayer.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblLineStyle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLineStyle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblWidth_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblWidth.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblX2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblXc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblXc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblY2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblYc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblYc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblZ2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblZc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblStartAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblStartAngle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub lblEndAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblEndAngle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Starts an interactive pick of a new center. The result arrives in
    ''' m_oCyrazo_SelectedPoints, tagged with C_sSelectID_1.
    ''' </summary>
    Private Sub cmdPickPoint1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint1.Click
        ' The arrays run 0 to 1. Slot 1 carries the current centre as the starting point, z1 stays
        ' 0, and the reply handler reads the picked point from index 2.
        Dim lPointNumber As Integer = 2
        Dim x1(1) As Single
        Dim y1(1) As Single
        Dim z1(1) As Single
        x1(1) = m_xc
        y1(1) = m_yc
        m_oCyrazo.SelectPoints(C_sSelectID_1, lPointNumber, x1, y1, z1)
    End Sub
    Private Sub LineStylesCombo_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LineStylesCombo.MouseMove
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub LayersCombo_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayersCombo.MouseMove
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' A layer choice is stored as the combo index, which equals the layer number because SetProps
    ''' lists layers in order from 0.
    ''' </summary>
    Private Sub LayersCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged
        If Not m_bPauseEvents Then
            m_iLayer = LayersCombo.SelectedIndex
            pSetAttributes()
        End If
    End Sub
    Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged
        If Not m_bPauseEvents Then
            m_iStyle = LineStylesCombo.SelectedIndex
            pSetAttributes()
        End If
    End Sub
    ''' <summary>
    ''' Keeps this panel 15 pixels narrower than its host. On Error Resume Next absorbs the call
    ''' from VisibleChanged, which can arrive before Initialize, while m_oPic is still Nothing.
    ''' </summary>
    Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
        On Error Resume Next
        Me.Width = m_oPic.Width - 15
    End Sub
    ''' <summary>
    ''' Handles replies to the centre pick. A reply is ignored unless its tag is C_sSelectID_1 and
    ''' it holds two points. The picked point becomes the centre, and both end points shift by the
    ''' same offset, so radius and angles stay as they were.
    ''' </summary>
    Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As System.Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints
        If e.SelectId = C_sSelectID_1 Then
            If e.lPointNumber = 2 Then
                ' Example: centre (10,10) and picked (12,7) give dx = 2 and dy = −3; point 1 at
                ' (15,10) then moves to (17,7).
                dx = e.x1(2) - m_xc
                dy = e.y1(2) - m_yc
                m_xc = e.x1(2)
                m_yc = e.y1(2)
                m_x1 = m_x1 + dx
                m_x2 = m_x2 + dx
                m_y1 = m_y1 + dy
                m_y2 = m_y2 + dy
                txtX1.Text = CStr(m_x1)
                txtY1.Text = CStr(m_y1)
                txtX2.Text = CStr(m_x2)
                txtY2.Text = CStr(m_y2)
                txtXc.Text = CStr(m_xc)
                txtYc.Text = CStr(m_yc)
                ' The guard is cleared before raising, so the SetArc goes out even if a load was
                ' in progress.
                m_bPauseEvents = False
                pSetAttributes()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the palette modally. The dialog receives PaletteButton1 itself, so on cancel the
    ''' button's colour is reset from m_lColor. On OK, both the colour value and the palette index
    ''' are stored and SetArc is raised. The form is disposed either way.
    ''' </summary>
    Private Sub PaletteButton1_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PaletteButton1.Click
        m_frmPalette = New frmPalette()
        m_frmPalette.PaletteButton1 = PaletteButton1
        PreparePalette(m_frmPalette)
        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)
        BeforeLoadForm()
        m_frmPalette.ShowDialog(Me)
        AfterLoadForm()
        If m_frmPalette.m_fOk Then
            m_lColor = m_frmPalette.m_ColorPickedClr
            m_iColor = m_frmPalette.m_ColorPickedIndex
            pSetAttributes()
        Else
            PaletteButton1.BackColor = m_lColor
        End If
        m_frmPalette.Dispose()
        m_frmPalette = Nothing
    End Sub
    ''' <summary>
    ''' Return commits the key at once, exactly as leaving the box does.
    ''' </summary>
    Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtKey_Leave(txtKey, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' SetArc is raised only when the text differs from the stored key, so leaving the box
    ''' unchanged sends nothing.
    ''' </summary>
    Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave
        If m_bPauseEvents Then Exit Sub
        If txtKey.Text <> m_sKey Then
            m_sKey = txtKey.Text
            pSetAttributes()
        End If
    End Sub
    Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ1.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtX2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtY2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtZ2_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ2.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Return in a numeric box calls its Leave handler directly. The same pattern is used for the
    ''' centre, radius and angle boxes.
    ''' </summary>
    Private Sub txtXc_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtXc.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtXc_Leave(txtXc, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' Commas become dots before parsing because Val reads only a dot as the decimal separator;
    ''' "2,5" becomes "2.5", which parses as 2.5. Text that is not numeric is replaced with the
    ''' stored value and nothing is sent.
    ''' </summary>
    Private Sub txtXc_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtXc.Leave
        If Not m_bPauseEvents Then
            Dim sTmp As String = Replace(txtXc.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtXc.Text = CStr(m_xc)
            Else
                Dim xc As Single
                xc = Val(Replace(txtXc.Text, ",", "."))
                If xc <> m_xc Then
                    ' A new centre x moves both end points by the same dx, so the radius and both
                    ' angles are kept. For example, xc 10→12 moves x1 from 3 to 5 and x2 from 7 to
                    ' 9.
                    dx = xc - m_xc
                    m_x1 = m_x1 + dx
                    m_x2 = m_x2 + dx
                    m_xc = xc
                    pSetAttributes()
                End If
            End If
        End If
    End Sub
    Private Sub txtXc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtXc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtYc_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtYc.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtYc_Leave(txtYc, New System.EventArgs)
    End Sub
    Private Sub txtYc_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtYc.Leave
        If Not m_bPauseEvents Then
            Dim sTmp As String = Replace(txtYc.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtYc.Text = CStr(m_yc)
            Else
                Dim yc As Single
                yc = Val(Replace(txtYc.Text, ",", "."))
                If yc <> m_yc Then
                    ' Same translation rule as for x: both end points move by the change in centre
                    ' y.
                    dy = yc - m_yc
                    m_y1 = m_y1 + dy
                    m_y2 = m_y2 + dy
                    m_yc = yc
                    pSetAttributes()
                End If
            End If
        End If
    End Sub
    Private Sub txtYc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtYc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtZc_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZc.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtZc_Leave(txtZc, New System.EventArgs)
    End Sub
    Private Sub txtZc_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZc.Leave
        If Not m_bPauseEvents Then
            Dim sTmp As String = Replace(txtZc.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtZc.Text = CStr(m_zc)
            Else
                Dim zc As Single
                zc = Val(Replace(txtZc.Text, ",", "."))
                ' Only the centre's z changes; z1 and z2 are not shifted with it.
                If zc <> m_zc Then
                    m_zc = zc
                    pSetAttributes()
                End If
            End If
        End If
    End Sub
    Private Sub txtZc_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZc.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtRadius_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtRadius.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtRadius_Leave(txtRadius, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' A radius edit keeps the end points and moves the centre through calcCenter. Values below
    ''' half of the stored chord q are raised to q/2 first, and calcCenter also applies this lower
    ''' bound after recomputing q.
    ''' </summary>
    Private Sub txtRadius_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRadius.Leave
        If Not m_bPauseEvents Then
            Dim sTmp As String = Replace(txtRadius.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtRadius.Text = CStr(m_radius)
            Else
                Dim r As Single
                r = Val(Replace(txtRadius.Text, ",", "."))
                If r <> m_radius Then
                    If r < (q / 2) Then
                        txtRadius.Text = CStr(q / 2)
                        m_radius = q / 2
                    Else
                        m_radius = r
                    End If
                    calcCenter()
                    pSetAttributes()
                End If
            End If
        End If
    End Sub
    Private Sub txtRadius_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtRadius.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtStartAngle_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtStartAngle.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtStartAngle_Leave(txtStartAngle, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' A new start angle moves point 1 along the current circle at the same radius. Point 2 and the
    ''' centre stay put.
    ''' </summary>
    Private Sub txtStartAngle_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStartAngle.Leave
        If Not m_bPauseEvents Then
            Dim sTmp As String = Replace(txtStartAngle.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtStartAngle.Text = CStr(m_startAngle)
            Else
                Dim ang As Single
                ang = Val(Replace(txtStartAngle.Text, ",", "."))
                ' The comparison is against the value last computed or typed, so retyping the
                ' displayed number raises no SetArc.
                If ang <> m_startAngle Then
                    m_startAngle = ang
                    calcStartPoint()
                    pSetAttributes()
                End If
            End If
        End If
    End Sub
    Private Sub txtStartAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtStartAngle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub txtEndAngle_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtEndAngle.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.Return Then txtEndAngle_Leave(txtEndAngle, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' Same rule for the end angle: point 2 is moved onto the circle at the new angle, and nothing
    ''' else changes.
    ''' </summary>
    Private Sub txtEndAngle_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEndAngle.Leave
        If Not m_bPauseEvents Then
            Dim sTmp As String = Replace(txtEndAngle.Text, ",", ".")
            If Not IsNumeric(sTmp) Then
                txtEndAngle.Text = CStr(m_endAngle)
            Else
                Dim ang As Single
                ang = Val(Replace(txtEndAngle.Text, ",", "."))
                If ang <> m_endAngle Then
                    m_endAngle = ang
                    calcEndPoint()
                    pSetAttributes()
                End If
            End If
        End If
    End Sub
    Private Sub txtEndAngle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtEndAngle.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        If m_oPic IsNot Nothing Then m_oPic.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' The spinner value goes through text with the comma swapped for a dot, so Val reads the
    ''' decimal part correctly whatever the current culture's separator.
    ''' </summary>
    Private Sub UDElevation_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDElevation.Change
        If Not m_bPauseEvents Then
            m_3DElevation = Val(Replace(CStr(UDElevation.Value), ",", "."))
            pSetAttributes()
        End If
    End Sub
    Private Sub UDHeight_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDHeight.Change
        If Not m_bPauseEvents Then
            m_3DHeight = Val(Replace(CStr(UDHeight.Value), ",", "."))
            pSetAttributes()
        End If
    End Sub
    ''' <summary>
    ''' The width takes the spinner's value, which Initialize restricts to a minimum of 1.
    ''' </summary>
    Private Sub UDWidth_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDWidth.Change
        If Not m_bPauseEvents Then
            m_iWidth = Val(CStr(UDWidth.Value))
            pSetAttributes()
        End If
    End Sub
    ''' <summary>
    ''' Reapplies the host-width rule each time the panel is shown or hidden.
    ''' </summary>
    Private Sub ArcProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        m_oPic_Resize(sender, e)
    End Sub
    ''' <summary>
    ''' Each frame is stretched to the panel width minus twice its own left offset, so its right
    ''' margin equals its left one. Frames keep their width when the result would be zero or less;
    ''' for example, a 300-pixel panel with a frame at left 8 gives a width of 284.
    ''' </summary>
    Private Sub ArcProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame1.Left) > 0 Then Frame1.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame1.Left))
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame2.Left) > 0 Then Frame2.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame2.Left))
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame3.Left) > 0 Then Frame3.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame3.Left))
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame4.Left) > 0 Then Frame4.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame4.Left))
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame5.Left) > 0 Then Frame5.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame5.Left))
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame6.Left) > 0 Then Frame6.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame6.Left))
        If VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame7.Left) > 0 Then Frame7.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 2 * VB6.PixelsToTwipsX(Frame7.Left))
    End Sub
    ''' <summary>
    ''' Drops the references to the palette form, engine, math helper and host panel.
    ''' </summary>
    Private Sub UserControl_Terminate()
        If m_frmPalette IsNot Nothing Then m_frmPalette = Nothing
        m_oCyrazo = Nothing
        oMath = Nothing
        m_oPic = Nothing
    End Sub
    ''' <summary>
    ''' Every accepted edit ends here. SetArc is suppressed while fProgramIsTerminating is set;
    ''' otherwise it carries the handle, the three points and all attributes as they stand now.
    ''' </summary>
    Private Sub pSetAttributes()
        If Not fProgramIsTerminating Then
            RaiseEvent SetArc(Me, New SetArcEventArgs(m_lHandle, m_x1, m_y1, m_z1, m_x2, m_y2, m_z2, m_xc, m_yc, m_zc, m_iWidth, m_iStyle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_sKey))
        End If
    End Sub
    ''' <summary>
    ''' Applies the program's font name and charset to each control directly in Me.Controls;
    ''' controls nested inside those are not visited by this loop. On Error Resume Next skips any
    ''' control that rejects the change.
    ''' </summary>
    Private Sub pChangeControlsFont()
        On Error Resume Next
        Dim oControl As System.Windows.Forms.Control
        For Each oControl In Me.Controls
            oControl.Font = VB6.FontChangeName(oControl.Font, GetFontName())
            oControl.Font = VB6.FontChangeGdiCharSet(oControl.Font, GetFontCharset())
        Next
    End Sub
End Class

' Shows and edits the properties of one polyline or shape drawn through a cCyrazo object.
' SetHandle must come before SetProps, because SetProps reads the shape fill for m_lHandle.
' SetProps then copies coordinates, color, width, style, layer, 3D values, z-order, key and fill
' data into private fields and controls, with m_bPauseEvents holding back the change handlers.
' Each later user edit updates one field and calls pSetAttributes, which raises SetPolyline with a
' full snapshot for the host to apply. Vertex picking runs through SelectPoints, and its reply
' arrives in the SelectedPoints handler, matched by selection id.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Xml

Friend Class PolylineProperties
	Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Panel hosting this control; its Resize sets this control's width, and the MouseMove handlers
    ''' reset its cursor.
    ''' </summary>
    Private WithEvents m_oPic As System.Windows.Forms.Panel
    ''' <summary>
    ''' Palette dialog, alive only while PaletteButton1_Click runs; it is created and disposed on
    ''' each click.
    ''' </summary>
    Private m_frmPalette As frmPalette
    ''' <summary>
    ''' Drawing object supplying palette, line styles and fill data; declared WithEvents so picked
    ''' points come back through m_oCyrazo_SelectedPoints.
    ''' </summary>
    Private WithEvents m_oCyrazo As Cyrazo.cCyrazo

    'Local variable(s) to hold property value(s)
    Private m_x() As Single
    ''' <summary>
    ''' m_x above, m_y and m_z hold the coordinates indexed by vertex number from 1, matching
    ''' UDVertex. For a closed polyline the last element repeats vertex 1, so every edit of vertex 1
    ''' is also written to UBound.
    ''' </summary>
    Private m_y() As Single
    Private m_z() As Single
    ''' <summary>
    ''' Shown on PaletteButton1; kept so that cancelling the palette dialog can put the previous
    ''' color back.
    ''' </summary>
    Private m_lColor As Integer 'BGR
    ''' <summary>
    ''' Palette index sent in SetPolyline; SetProps tries the raw palette entry only when it is
    ''' above -1.
    ''' </summary>
    Private m_iColor As Short 'index to palette
    Private m_iWidth As Short
    Private m_iStyle As Short
    Private m_iLayer As Short
    ''' <summary>
    ''' Identifies the drawing item in GetShapeFill, in every SetPolyline and in the XML lookup of
    ''' GetShapeImage.
    ''' </summary>
    Private m_lHandle As Integer
    Private m_bIsShape As Boolean
    Private m_bClosed As Boolean
    ''' <summary>
    ''' True while Initialize or SetProps fill the controls, so that the change handlers return
    ''' early and do not raise SetPolyline for values just loaded.
    ''' </summary>
    Private m_bPauseEvents As Boolean
    Private m_3DElevation As Single
    Private m_3DHeight As Single
    Private m_lZOrder As Integer
    'fill properties
    Private m_Fill_iType As Byte
    ''' <summary>
    ''' The fill fields are never assigned in this control itself; for shapes SetProps passes them
    ''' to GetShapeFill, and every SetPolyline carries them back to the host.
    ''' </summary>
    Private m_Fill_lHatchIndex As Integer
    Private m_Fill_iInForeColor As Short
    Private m_Fill_iInBackColor As Short
    Private m_Fill_sPattern As String
    Private m_Fill_zOrder As Integer
    Private m_Fill_lFlags As Integer
    'key
    Private m_sKey As String

    'selection id for select points
    Const C_sSelectID As String = "Select Polyline"

    ''' <summary>
    ''' Raised by pSetAttributes after every accepted edit, carrying all current values rather than
    ''' just the changed one.
    ''' </summary>
    Public Event SetPolyline(ByVal Sender As Object, ByVal e As SetPolylineEventArgs)
    ''' <summary>
    ''' Raised by cmdFill_Click; the host handles the actual fill form.
    ''' </summary>
    Public Event LoadFrmFill(ByVal Sender As Object, ByVal e As System.EventArgs)

	''' <summary>
	''' Converts 8160 twips to pixels and rounds; at 15 twips per pixel this gives 544.
	''' </summary>
	Public ReadOnly Property MaxHeight() As Short
		Get
			'Hides the lower frame (offset)
        MaxHeight = System.Math.Round((8160) / VB6.TwipsPerPixelY)
		End Get
    End Property

    ''' <summary>
    ''' Prepares fonts, translated captions and spinner ranges once, and stores the panel that hosts
    ''' this control.
    ''' </summary>
    Public Sub Initialize(ByRef oPic As System.Windows.Forms.Panel, ByRef iLineStylesCount As Short)

        Dim lRet As Integer
        Dim sCaption As String

        ' Paused so that setting spinner limits here does not raise SetPolyline.
        m_bPauseEvents = True

        Call pChangeControlsFont()

        'save the picture box
        m_oPic = oPic

        ' Each caption is replaced only when the translator returns non-empty text for the
        ' control's Tag, so the designer text stays as the fallback.
        sCaption = g_oTranslator.GetText(Frame1.Tag)
        If Len(sCaption) Then Frame1.Text = sCaption

        sCaption = g_oTranslator.GetText(Frame2.Tag)
        If Len(sCaption) Then Frame2.Text = sCaption

        sCaption = g_oTranslator.GetText(Frame3.Tag)
        If Len(sCaption) Then Frame3.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblColor.Tag))
        If Len(sCaption) Then lblColor.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblWidth.Tag))
        If Len(sCaption) Then lblWidth.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblLayer.Tag))
        If Len(sCaption) Then lblLayer.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblLineStyle.Tag))
        If Len(sCaption) Then lblLineStyle.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblElevation.Tag))
        If Len(sCaption) Then lblElevation.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblHeight.Tag))
        If Len(sCaption) Then lblHeight.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblZOrder.Tag))
        If Len(sCaption) Then lblZOrder.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(cmdPickPoint.Tag))
        If Len(sCaption) Then cmdPickPoint.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(cmdFill.Tag))
        If Len(sCaption) Then cmdFill.Text = sCaption

        sCaption = g_oTranslator.GetText(CStr(lblKey.Tag))
        If Len(sCaption) Then lblKey.Text = sCaption

        'initialize width/zorder spin control
        UDWidth.MinValue = 1
        ' Width may not go below 1 and z-order is kept within 1 to 1000.
        UDZOrder.MinValue = 1
        UDZOrder.MaxValue = 1000

        ' Elevation and height are Single values read back through Val, so only these two spinners
        ' get DecimalStep.
        UDElevation.DecimalStep = True
        UDHeight.DecimalStep = True

        'vertex
        UDVertex.Repeat = True

        ' Events are resumed only after all settings are in place.
        m_bPauseEvents = False

    End Sub

    ''' <summary>
    ''' Must be called before SetProps, which uses the handle to fetch shape fill data.
    ''' </summary>
    Public Sub SetHandle(ByRef lHandle As Integer)

        'set the handle
        m_lHandle = lHandle

    End Sub

    ''' <summary>
    ''' Loads one item into the control: copies the values to fields, splits the flat point array
    ''' into m_x, m_y and m_z, and sets every control to match. Nothing is raised, because events
    ''' stay paused until the end.
    ''' </summary>
    Public Sub SetProps(ByRef oCyrazo As Cyrazo.cCyrazo, ByRef points() As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef sLayerNames() As String, ByRef dElevation As Single, ByRef dHeight As Single, ByRef lZOrder As Integer, ByRef bIsShape As Boolean, ByRef sKey As String)

        Dim iCount As Short
        Dim i As Short
        Dim iVertexCount As Short
        Dim lPalColors() As Integer
        Dim lHatchIndex As Integer

        'initialize
        m_bClosed = False
        ' Keeps the Change and SelectedIndexChanged handlers from firing SetPolyline while
        ' controls are being set below.
        m_bPauseEvents = True

        'set the properties
        m_oCyrazo = oCyrazo
        m_iColor = iColor
        m_iWidth = iWidth
        m_iStyle = iStyle
        m_iLayer = iLayer
        m_3DElevation = dElevation
        m_3DHeight = dHeight
        m_lZOrder = lZOrder
        m_bIsShape = bIsShape
        m_sKey = sKey

        ' Shapes are always treated as closed and get their fill attributes; polylines report
        ' closure through GetPolylineCoordinates.
        If m_bIsShape Then
            GetShapeCoordinates(points, m_x, m_y, m_z)
            ' The quotient is rounded on assignment to Short. With UBound(points) = 12 a shape
            ' gets 12/3 = 4 vertices, while a polyline gets 12/6 - 1 = 1.
            iVertexCount = UBound(points) / 3
            m_bClosed = True

            'get fill attributes
            m_oCyrazo.GetShapeFill(m_lHandle, m_Fill_iType, m_Fill_lHatchIndex, m_Fill_iInForeColor, m_Fill_iInBackColor, m_Fill_sPattern, m_Fill_zOrder, m_Fill_lFlags)
        Else
            GetPolylineCoordinates(points, m_x, m_y, m_z, m_bClosed)
            ' With UBound(points) = 12 this gives 1, and the vertex spinner below then allows 2
            ' vertices if closed or 3 if open.
            iVertexCount = UBound(points) / 6 - 1
        End If

        ' Z-order is shown only for shapes, and the image export button only for shapes whose fill
        ' type is 254.
        If bIsShape Then
            lblZOrder.Visible = True
            UDZOrder.Visible = True

            If m_Fill_iType = 254 Then
                cmdSavePhoto.Visible = True
            Else
                cmdSavePhoto.Visible = False
            End If
        Else
            lblZOrder.Visible = False
            UDZOrder.Visible = False
            cmdSavePhoto.Visible = False
        End If

        ' Fill is offered only for closed outlines, which includes every shape.
        If m_bClosed Then
            cmdFill.Enabled = True
        Else
            cmdFill.Enabled = False
        End If

        'set vertex props
        UDVertex.Value = 1
        UDVertex.MinValue = 1

        ' The spinner's maximum is the last vertex the user may pick; lblVertexCount shows it as
        ' "/n".
        If m_bIsShape Then
            UDVertex.MaxValue = iVertexCount
        Else
            If m_bClosed Then
                UDVertex.MaxValue = iVertexCount + 1
            Else
                UDVertex.MaxValue = iVertexCount + 2
            End If
        End If

        lblVertexCount.Text = "/" & UDVertex.MaxValue

        'set point x and y
        txtX1.Text = m_x(1)
        ' Assumes the arrays have an element at index 1, since vertex 1 is shown first.
        txtY1.Text = m_y(1)
        txtZ1.Text = m_z(1)

        'set the key
        txtKey.Text = m_sKey

        'get the color
        PaletteButton1.BackColor = m_oCyrazo.GetPalColor(m_iColor)

        If (m_iColor > -1) Then
            ' When the palette color is white on a black canvas, or black on a white one, the raw
            ' entry from GetPalette replaces it for the button.
            If (PaletteButton1.BackColor = ColorTranslator.ToOle(Color.White) And (m_oCyrazo.BackColor.Equals(Color.Black))) Or (PaletteButton1.BackColor = ColorTranslator.ToOle(Color.Black) And (m_oCyrazo.BackColor.Equals(Color.White))) Then
                m_oCyrazo.GetPalette(lPalColors)
                PaletteButton1.BackColor = lPalColors(m_iColor)
            End If
        End If

        ' The color finally shown becomes the value restored if the palette dialog is cancelled.
        m_lColor = PaletteButton1.BackColor

        'set width
        UDWidth.Value = m_iWidth

        'set z-order
        UDZOrder.Value = m_lZOrder

        'set line styles
        LineStylesCombo.Items.Clear()
        ' Builds the style images into g_picLineStyles; FillPictureCombo then adds items whose
        ' order must match those images for DrawItem.
        Call PrepareLineStyles(m_oCyrazo, False)

        FillPictureCombo(LineStylesCombo, g_picLineStyles)


        'Set the max drop down to 8
        LineStylesCombo.MaxDropDownItems = 8

        'set present style
        If (LineStylesCombo.Items.Count > 0) Then
            ' Assumes m_iStyle is a valid index into the style list.
            LineStylesCombo.SelectedIndex = m_iStyle
        End If

        'set layers
        LayersCombo.Items.Clear()
        ' Items are added in layer order from 0 and labelled "index:name", so a list index equals
        ' a layer number and m_iLayer can be used as SelectedIndex.
        For i = 0 To ALen(sLayerNames)
            LayersCombo.Items.Add((CStr(i) & ":") + sLayerNames(i))
        Next i

        'set present layer
        If (LayersCombo.Items.Count > 0) Then LayersCombo.SelectedIndex = m_iLayer

        'the 3d attributes
        UDElevation.Value = m_3DElevation
        UDHeight.Value = m_3DHeight

        ' From here on user changes raise SetPolyline.
        m_bPauseEvents = False

    End Sub

    ''' <summary>
    ''' Owner-draws each style item as the image of the same index; an index of -1 means there is no
    ''' item to draw.
    ''' </summary>
    Private Sub LineStylesCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LineStylesCombo.DrawItem

        If e.Index <> -1 Then
            e.Graphics.DrawImage(g_picLineStyles.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
        End If

    End Sub

    ''' <summary>
    ''' Every item is sized to one image of the style list.
    ''' </summary>
    Private Sub LineStylesCombo_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles LineStylesCombo.MeasureItem

        e.ItemHeight = g_picLineStyles.ImageSize.Height
        e.ItemWidth = g_picLineStyles.ImageSize.Width

    End Sub

    ''' <summary>
    ''' Each MouseMove handler here only resets the host panel's cursor to default, so any other
    ''' cursor set on the panel is cleared while the mouse is over this control.
    ''' </summary>
    Private Sub cmdFill_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdFill.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub cmdPickPoint_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles cmdPickPoint.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub Frame1_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    Private Sub Frame2_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    Private Sub Frame3_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    Private Sub Frame5_MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef y As Single)

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    Private Sub lblColor_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblColor.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblElevation_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblElevation.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblHeight_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblHeight.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblKey.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblLayer_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLayer.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblLineStyle_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblLineStyle.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblVertexCount_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblVertexCount.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblWidth_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblWidth.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblX1.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblY1.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub lblZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lblZ1.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub


    Private Sub LineStylesCombo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LineStylesCombo.MouseMove

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Raised only while the program is not shutting down.
    ''' </summary>
    Private Sub cmdFill_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFill.Click

        If Not fProgramIsTerminating Then
        'fire load frm fill event
        RaiseEvent LoadFrmFill(Me, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Asks cCyrazo to let the user pick a new position for the vertex shown in UDVertex.
    ''' </summary>
    Private Sub cmdPickPoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickPoint.Click
        ' Index 1 carries the current vertex. The reply in m_oCyrazo_SelectedPoints is accepted
        ' only with two points, and the picked point is read from index 2.
        Dim lPointNumber As Integer = 2
        Dim sId As String
        Dim x1(1), y1(1), z1(1) As Single

        'this the only point to pick
        x1(1) = m_x(UDVertex.Value)
        y1(1) = m_y(UDVertex.Value)

        'z1 is unchanged
        sId = C_sSelectID

        'select the point
        m_oCyrazo.SelectPoints(sId, lPointNumber, x1, y1, z1)

    End Sub

    ''' <summary>
    ''' The selected index is the layer number, as SetProps adds layers in order.
    ''' </summary>
    Private Sub LayersCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayersCombo.SelectedIndexChanged

        If m_bPauseEvents Then Exit Sub

        m_iLayer = LayersCombo.SelectedIndex

        Call pSetAttributes()

    End Sub

    ''' <summary>
    ''' The selected index is the line style number, matching the image order in g_picLineStyles.
    ''' </summary>
    Private Sub LineStylesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineStylesCombo.SelectedIndexChanged

        If m_bPauseEvents Then Exit Sub

        m_iStyle = LineStylesCombo.SelectedIndex

        Call pSetAttributes()

    End Sub

    ''' <summary>
    ''' Applies a picked point to the vertex currently shown in UDVertex.
    ''' </summary>
    Private Sub m_oCyrazo_SelectedPoints(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.SelectedPointsEventArgs) Handles m_oCyrazo.SelectedPoints

        ' Replies to selection requests with another id are ignored, so other users of the same
        ' cCyrazo do not move this vertex.
        If e.SelectId <> C_sSelectID Then Exit Sub

        ' Only a two-point reply is used, matching the request made in cmdPickPoint_Click; the new
        ' position is taken from index 2.
        If (e.lPointNumber = 2) Then
            m_x(UDVertex.Value) = e.x1(2)
            m_y(UDVertex.Value) = e.y1(2)
            If Not m_bIsShape Then
                ' On a closed polyline the last element repeats vertex 1, so both are moved
                ' together; shapes skip this.
                If (m_bClosed And (UDVertex.Value = 1)) Then
                    m_x(UBound(m_x)) = e.x1(2)
                    m_y(UBound(m_y)) = e.y1(2)
                End If
            End If
            txtX1.Text = CStr(m_x(UDVertex.Value))
            txtY1.Text = CStr(m_y(UDVertex.Value))

            ' Events are left on, and pSetAttributes raises SetPolyline even if the picked point
            ' equals the old one.
            m_bPauseEvents = False

            Call pSetAttributes()
        End If

    End Sub

    ''' <summary>
    ''' Errors are ignored because this also runs from VisibleChanged, possibly before Initialize
    ''' has set m_oPic.
    ''' </summary>
    Private Sub m_oPic_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_oPic.Resize
        On Error Resume Next

        ' Keeps this control 15 pixels narrower than the hosting panel.
        Me.Width = m_oPic.Width - 15

    End Sub

    ''' <summary>
    ''' Shows the palette dialog modally and keeps the new color only when the user confirms.
    ''' </summary>
    Private Sub PaletteButton1_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles PaletteButton1.Click

        ' A new dialog is made on each click and disposed at the end of this method.
        m_frmPalette = New frmPalette()

        m_frmPalette.PaletteButton1 = PaletteButton1

        Call PreparePalette(m_frmPalette)

        m_frmPalette.SetBounds(0, 0, m_frmPalette.Width, m_frmPalette.Height)

        Call BeforeLoadForm()

        'show
        m_frmPalette.ShowDialog(Me)

        Call AfterLoadForm()

        ' Both the color and the palette index are taken from the dialog, and SetPolyline is
        ' raised with them.
        If m_frmPalette.m_fOk Then
            m_lColor = m_frmPalette.m_ColorPickedClr
            m_iColor = m_frmPalette.m_ColorPickedIndex

            Call pSetAttributes()
        Else
            ' The dialog holds this control's PaletteButton1, so on cancel the button gets
            ' m_lColor back in case its color was changed.
            PaletteButton1.BackColor = m_lColor
        End If

        'unload the form
        m_frmPalette.Dispose()
        m_frmPalette = Nothing

    End Sub


    ''' <summary>
    ''' Enter commits through the Leave handler, so typing Enter and moving focus apply the same
    ''' checks.
    ''' </summary>
    Private Sub txtKey_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKey.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtKey_Leave(txtKey, New System.EventArgs())
        End If
    End Sub

    Private Sub txtKey_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKey.Leave

        If m_bPauseEvents Then Exit Sub

        ' SetPolyline is raised only when the key text actually differs from the stored key.
        If txtKey.Text <> m_sKey Then
            m_sKey = txtKey.Text

            Call pSetAttributes()
        End If
    End Sub

    Private Sub txtKey_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtKey.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub txtX1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtX1.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtX1_Leave(txtX1, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Validates and applies the typed X value for the vertex shown in UDVertex.
    ''' </summary>
    Private Sub txtX1_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtX1.Leave
        Dim dValue As Single
        Dim sTemp As String

        If m_bPauseEvents Then Exit Sub

        ' A comma is turned into a dot so both decimal separators are accepted; "12,5" becomes
        ' "12.5", which Val reads as 12.5.
        sTemp = VB.Replace(txtX1.Text, ",", ".")


        ' Text that is not a number is replaced by the stored value and nothing is raised.
        If (Not IsNumeric(sTemp)) Then
            txtX1.Text = CStr(m_x(UDVertex.Value))
            Exit Sub
        End If

        dValue = CSng(Val(Replace(txtX1.Text, ",", ".")))

        ' Only a changed value is stored and raised, so leaving the box without editing does
        ' nothing.
        If m_x(UDVertex.Value) <> dValue Then
            m_x(UDVertex.Value) = dValue
            ' Keeps the repeated last point of a closed polyline equal to vertex 1.
            If Not m_bIsShape Then
                If (m_bClosed And (UDVertex.Value = 1)) Then
                    m_x(UBound(m_x)) = dValue
                End If
            End If
            Call pSetAttributes()
        End If
    End Sub

    Private Sub txtX1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtX1.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub txtY1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtY1.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtY1_Leave(txtY1, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Same rules as txtX1_Leave, applied to the Y coordinate.
    ''' </summary>
    Private Sub txtY1_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtY1.Leave
        Dim dValue As Single
        Dim sTemp As String

        If m_bPauseEvents Then Exit Sub

        sTemp = VB.Replace(txtY1.Text, ",", ".")


        If (Not IsNumeric(sTemp)) Then
            txtY1.Text = CStr(m_y(UDVertex.Value))
            Exit Sub
        End If

        dValue = CSng(Val(Replace(txtY1.Text, ",", ".")))


        If m_y(UDVertex.Value) <> dValue Then
            m_y(UDVertex.Value) = dValue
            If Not m_bIsShape Then
                If (m_bClosed And (UDVertex.Value = 1)) Then
                    m_y(UBound(m_y)) = dValue
                End If
            End If
            Call pSetAttributes()
        End If
    End Sub

    Private Sub txtY1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtY1.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    Private Sub txtZ1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtZ1.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtZ1_Leave(txtZ1, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Same rules as txtX1_Leave, applied to the Z coordinate.
    ''' </summary>
    Private Sub txtZ1_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZ1.Leave
        Dim dValue As Single
        Dim sTemp As String

        If m_bPauseEvents Then Exit Sub

        sTemp = VB.Replace(txtZ1.Text, ",", ".")


        If (Not IsNumeric(sTemp)) Then
            txtZ1.Text = CStr(m_z(UDVertex.Value))
            Exit Sub
        End If

        dValue = CSng(Val(Replace(txtZ1.Text, ",", ".")))


        If m_z(UDVertex.Value) <> dValue Then
            m_z(UDVertex.Value) = dValue
            If Not m_bIsShape Then
                If (m_bClosed And (UDVertex.Value = 1)) Then
                    m_z(UBound(m_z)) = dValue
                End If
            End If
            Call pSetAttributes()
        End If
    End Sub

    Private Sub txtZ1_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtZ1.MouseMove
        Dim Shift As Short = eventArgs.Button \ &H100000
        Dim Button As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        If Not m_oPic Is Nothing Then
            m_oPic.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Shows the coordinates of the newly selected vertex; it has no pause check, so it also runs
    ''' while SetProps and pSetAttributes set UDVertex.
    ''' </summary>
    Private Sub UDVertex_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDVertex.Change

        'if async painting then exit
        If m_x Is Nothing Then
            Exit Sub
        End If

        ' UDVertex.Value is used directly as the array index, so its range from SetProps must fit
        ' the arrays.
        txtX1.Text = m_x(UDVertex.Value)
        txtY1.Text = m_y(UDVertex.Value)
        txtZ1.Text = m_z(UDVertex.Value)

    End Sub

    Private Sub UDElevation_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDElevation.Change

        If m_bPauseEvents Then Exit Sub

        ' The spinner value passes through text with commas turned into dots so Val reads it; 2,5
        ' becomes 2.5.
        m_3DElevation = CSng(Val(VB.Replace(UDElevation.Value, ",", ".")))

        'set attributes
        Call pSetAttributes()

    End Sub

    Private Sub UDHeight_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDHeight.Change

        If m_bPauseEvents Then Exit Sub

        m_3DHeight = CSng(Val(VB.Replace(UDHeight.Value, ",", ".")))

        'set attributes
        Call pSetAttributes()

    End Sub

    ''' <summary>
    ''' Width is read through text and Val and stored as Short.
    ''' </summary>
    Private Sub UDWidth_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDWidth.Change

        If m_bPauseEvents Then Exit Sub

        m_iWidth = CShort(Val(CStr(UDWidth.Value)))

        Call pSetAttributes()

    End Sub

    ''' <summary>
    ''' Z-order is read through text and Val; the spinner keeps it within 1 to 1000.
    ''' </summary>
    Private Sub UDZOrder_Change(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles UDZOrder.Change

        If m_bPauseEvents Then Exit Sub

        m_lZOrder = CInt(Val(CStr(UDZOrder.Value)))

        Call pSetAttributes()

    End Sub

    ''' <summary>
    ''' Errors are ignored so that a layout step failing during early resizing does not stop the
    ''' rest.
    ''' </summary>
    Private Sub PolylineProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next

        ' Each frame is stretched to leave the same margin on both sides as on the left: width 300
        ' with Left 8 gives 284. Non-positive results are skipped.
        If (Me.Width - 2 * Frame1.Left) > 0 Then Frame1.Width = Me.Width - 2 * Frame1.Left
        If ((Me.Width - 2 * Frame2.Left) > 0) Then Frame2.Width = Me.Width - 2 * Frame2.Left
        If ((Me.Width - 2 * Frame3.Left) > 0) Then Frame3.Width = Me.Width - 2 * Frame3.Left
        If ((Me.Width - 2 * Frame5.Left) > 0) Then Frame5.Width = Me.Width - 2 * Frame5.Left

        ' Spinners and combos are placed relative to their frame or label so they follow the new
        ' widths.
        UDVertex.Left = Frame2.Left + 20

        'frame 3
        UDWidth.Left = lblWidth.Left + lblWidth.Width + 10
        LineStylesCombo.Width = Frame3.Width - 40
        LayersCombo.Width = Frame3.Width - 40

        LineStylesCombo.Left = Frame3.Left + 20
        LayersCombo.Left = Frame3.Left + 20

        UDElevation.Left = lblElevation.Left + lblElevation.Width + 10
        UDHeight.Left = lblHeight.Left + lblHeight.Width + 10

        'z-order
        UDZOrder.Left = lblZOrder.Left + lblZOrder.Width + 10

    End Sub

    ''' <summary>
    ''' Drops the references to the palette dialog, the drawing object and the host panel.
    ''' </summary>
    Private Sub UserControl_Terminate()

        If Not (m_frmPalette Is Nothing) Then
            m_frmPalette = Nothing
        End If

        m_oCyrazo = Nothing
        m_oPic = Nothing

    End Sub

    ''' <summary>
    ''' Sends the whole current state to the host through SetPolyline; every edit handler ends here.
    ''' </summary>
    Private Sub pSetAttributes()

        Dim iVertex As Short

        ' The selected vertex is saved first, because any handler that reloads the control through
        ' SetProps resets UDVertex to 1.
        iVertex = CShort(UDVertex.Value)

        If Not fProgramIsTerminating Then
            ' The coordinate arrays are passed as array references, so the event arguments share
            ' them with m_x, m_y and m_z.
            RaiseEvent SetPolyline(Me, New SetPolylineEventArgs(m_lHandle, m_x, m_y, m_z, m_iWidth, m_iStyle, m_iColor, m_iLayer, m_3DElevation, m_3DHeight, m_lZOrder, m_bClosed, m_bIsShape, m_Fill_iType, m_Fill_lHatchIndex, m_Fill_iInForeColor, m_Fill_iInBackColor, m_Fill_sPattern, m_Fill_zOrder, m_Fill_lFlags, m_sKey))
        End If

        'keep the vertex
        UDVertex.Value = iVertex

    End Sub

    ''' <summary>
    ''' Applies the application font name and charset to the direct child controls; errors from any
    ''' one control are ignored.
    ''' </summary>
    Private Sub pChangeControlsFont()
        On Error Resume Next

        Dim oCtls As System.Windows.Forms.Control

        'change the font for all controls
        For Each oCtls In Me.Controls
            oCtls.Font = VB6.FontChangeName(oCtls.Font, GetFontName())
            oCtls.Font = VB6.FontChangeGdiCharSet(oCtls.Font, CByte(GetFontCharset()))
        Next

    End Sub

    ''' <summary>
    ''' Reruns the width fit whenever the control is shown or hidden.
    ''' </summary>
    Private Sub PolylineProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        Call m_oPic_Resize(sender, e)

    End Sub

#Region "Save Image as WMF"

    ''' <summary>
    ''' Asks for a WMF file name and exports the shape's fill image to it; any error jumps to
    ''' Save_Error and ends silently.
    ''' </summary>
    Private Sub cmdSavePhoto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSavePhoto.Click
        Dim sFilename As String
        Dim sPhotoTitle As String

        sPhotoTitle = g_oTranslator.GetText("SAVEFILEAS")
        ' Falls back to a fixed English title when the translator has no text.
        If sPhotoTitle = "" Then sPhotoTitle = "Save As..."


        With SaveFileDialog1
            .FileName = ""
            .Title = sPhotoTitle
            On Error GoTo Save_Error
            .OverwritePrompt = True
            .CheckPathExists = True
            .Filter = "WMF (*.WMF)|*.WMF"

            'Show dialog
            .ShowDialog()

            'save
            sFilename = .FileName

        End With

        ' FileName was cleared before the dialog opened, so an empty name means the user
        ' cancelled.
        If sFilename <> "" Then
            Call GetShapeImage(sFilename)
        End If
        Exit Sub
Save_Error:

    End Sub

    ''' <summary>
    ''' Exports the fill image of the current shape by writing the drawing to temporary XML, finding
    ''' the image data there and writing it as bytes. Errors are skipped statement by statement, so
    ''' the temporary file is still deleted at the end.
    ''' </summary>
    Public Sub GetShapeImage(ByVal sImageFile As String)
        On Error Resume Next

        Dim sTempfile As String
        Dim sName As String
        Dim lType As Long

        ' The temporary file name is fixed, so each call overwrites the previous one.
        sTempFile = GetTempDir() & "~temp.xml"

        'save shape to xml
        m_oCyrazo.PrintToXML(sTempFile)

        'read xml
        Dim oDom As XmlDocument
        Dim oRoot As XmlElement
        Dim oNodes As XmlNodeList
        Dim sImageData As String

        oDom = New XmlDocument()
        ' No resolver is set, so external resources referenced by the XML are not fetched while
        ' loading.
        oDom.XmlResolver = Nothing
        oDom.Load(sTempFile)

        If oDom Is Nothing Then
            MsgBox("Error loading XML file.", MsgBoxStyle.Critical)
        Else
            oRoot = oDom.DocumentElement

            ' Finds the Shape element whose Handle attribute equals this control's handle; its
            ' FillPattern and FillType name the image to export.
            If Not (oRoot.SelectSingleNode("Drawings/Drawing/Shape[@Handle='" & Format(m_lHandle) & "']") Is Nothing) Then

                sName = oRoot.SelectSingleNode("Drawings/Drawing/Shape[@Handle='" & Format(m_lHandle) & "']").Attributes.GetNamedItem("FillPattern").Value
                lType = oRoot.SelectSingleNode("Drawings/Drawing/Shape[@Handle='" & Format(m_lHandle) & "']").Attributes.GetNamedItem("FillType").Value

                ' An empty result means no matching image, and nothing is written.
                sImageData = GetImageData(oRoot, sName, lType)

                If sImageData <> "" Then
                    Dim iFile As Integer
                    iFile = VB.FreeFile

                    ' The old file is deleted first because binary writes over a longer existing
                    ' file would leave its trailing bytes in place.
                    System.IO.File.Delete(sImageFile)
                    VB.FileOpen(iFile, sImageFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)

                    VB.FilePut(iFile, BytesFromHexString(sImageData))

                    VB.FileClose(iFile)

                End If
            End If
        End If

        oNodes = Nothing
        oRoot = Nothing
        oDom = Nothing

        ' The temporary XML is removed whether or not an image was found.
        System.IO.File.Delete(sTempFile)

    End Sub

    ''' <summary>
    ''' Returns the Data attribute of the image whose Name and Type match; with no match the
    ''' function returns its default empty value.
    ''' </summary>
    Public Function GetImageData(ByVal root As XmlElement, ByVal sName As String, ByVal lType As Long) As String
        On Error Resume Next

        If Not (root.SelectSingleNode("Images/Image[@Name='" & sName & "' and @Type='" & lType & "']") Is Nothing) Then
            GetImageData = root.SelectSingleNode("Images/Image[@Name='" & sName & "' and @Type='" & lType & "']").Attributes.GetNamedItem("Data").Value.ToString()
        End If

    End Function

    ''' <summary>
    ''' Turns a string of two hex digits per byte into a byte array; "0AFF" gives the bytes 10 and
    ''' 255.
    ''' </summary>
    Public Function BytesFromHexString(ByVal sString As String) As Byte()
        Dim l As Long
        Dim m As Long
        ' Upper bound is length/2 - 1, rounded by CInt: length 4 gives 1 (two bytes), an empty
        ' string gives -1 and an empty array, and length 5 gives 2 so the last single digit
        ' becomes a byte of its own.
        Dim bValues(CInt(Len(sString) / 2 - 1)) As Byte

        m = 0
        For l = 1 To Len(sString) Step 2
            ' Val reads the "&H" prefix as hexadecimal.
            bValues(m) = CByte(Val("&H" & Mid$(sString, l, 2)))
            m = m + 1
        Next

        BytesFromHexString = bValues

    End Function 'BytesFromHexString
#End Region

#Region "SetPolylineEventArgs"
    ''' <summary>
    ''' Carries the full state of one polyline or shape from pSetAttributes to the SetPolyline
    ''' handler; its fields follow the control's fields one for one.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("SetPolylineEventArgs_NET.SetPolylineEventArgs")> Public NotInheritable Class SetPolylineEventArgs
        Inherits System.EventArgs
        Public lHandle As Integer
        Public X() As Single
        Public y() As Single
        Public z() As Single
        Public iWidth As Short
        Public iStyle As Short
        Public iColor As Short
        Public iLayer As Short
        Public dElevation As Single
        Public dHeight As Single
        Public lZOrder As Integer
        Public bClosed As Boolean
        Public bIsShape As Boolean
        Public Fill_iType As Byte
        Public Fill_lHatchIndex As Integer
        Public Fill_iInForeColor As Short
        Public Fill_iInBackColor As Short
        Public Fill_sPattern As String
        Public Fill_zOrder As Integer
        Public Fill_lFlags As Integer
        Public sKey As String
        ''' <summary>
        ''' Parameters are ByRef but only read; each value is copied into the field of the same
        ''' name.
        ''' </summary>
        Public Sub New(ByRef lHandle As Integer, ByRef X() As Single, ByRef y() As Single, ByRef z() As Single, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iColor As Short, ByRef iLayer As Short, ByRef dElevation As Single, ByRef dHeight As Single, ByRef lZOrder As Integer, ByRef bClosed As Boolean, ByRef bIsShape As Boolean, ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer, ByRef sKey As String)
            MyBase.New()
            Me.lHandle = lHandle
            ' Arrays are reference types, so X, y and z refer to the control's own coordinate
            ' arrays rather than copies.
            Me.X = X
            Me.y = y
            Me.z = z
            Me.iWidth = iWidth
            Me.iStyle = iStyle
            Me.iColor = iColor
            Me.iLayer = iLayer
            Me.dElevation = dElevation
            Me.dHeight = dHeight
            Me.lZOrder = lZOrder
            Me.bClosed = bClosed
            Me.bIsShape = bIsShape
            Me.Fill_iType = Fill_iType
            Me.Fill_lHatchIndex = Fill_lHatchIndex
            Me.Fill_iInForeColor = Fill_iInForeColor
            Me.Fill_iInBackColor = Fill_iInBackColor
            Me.Fill_sPattern = Fill_sPattern
            Me.Fill_zOrder = Fill_zOrder
            Me.Fill_lFlags = Fill_lFlags
            Me.sKey = sKey
        End Sub
    End Class
#End Region
End Class

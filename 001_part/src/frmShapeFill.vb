' Lets the user pick a fill for one ellipse or shape and previews it live in the embedded cCyrazo1
' drawing control. A caller passes the palette with SetCurrentPalette and the geometry with
' InitializeEllipse or InitializeShape, then shows the form. After it closes, the caller reads OK
' and, when it is true, GetProperties. Every user change (fill type, pattern combos, palette
' picks, scale up-down) updates the m_Fill_* fields and calls pDraw, which clears the control and
' adds the single item again with the current fill. m_bPauseDraw keeps pDraw idle while
' initialization and Load fill controls whose change events would otherwise draw too early.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Cyrazo

Friend Class frmShapeFill
  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Palette handed to cCyrazo1.SetPalette in Load, so SetCurrentPalette has to run before the form
  ''' loads.
  ''' </summary>
  Private m_MyPal() As Integer

  Public Sub SetCurrentPalette(ByRef myPal() As Integer)
    ' A copy is kept, so later changes to the caller's array do not reach the preview.
    m_MyPal = VB6.CopyArray(myPal)
  End Sub

  ''' <summary>
  ''' Values equal the item positions inserted into CMB_FillType in Load and are compared with
  ''' SelectedIndex. They differ from the m_Fill_iType codes: PatACAD, at index 2, stores code 6.
  ''' </summary>
  Private Enum FillType
    Solid = 0
    Api_Patterns = 1
    PatACAD = 2
    Image_File = 3
    Shapes_Fill = 4
    No_Fill = 5
  End Enum

  ''' <summary>
  ''' Set only by cmdOK and reset to False in Load, so closing by Cancel, Escape or the window frame
  ''' leaves it False.
  ''' </summary>
  Private m_bOK As Boolean
  Public ReadOnly Property OK() As Boolean
    Get
      OK = m_bOK
    End Get
  End Property

  ''' <summary>
  ''' Geometry and line attributes kept for pDraw; m_iType picks which Add_ call pDraw makes.
  ''' </summary>
  Private m_iType As CyrazoItemType
  Private m_lHandle As Integer
  Private m_xc As Single
  Private m_yc As Single
  Private m_a As Single
  Private m_b As Single
  Private m_Angle As Single
  ''' <summary>
  ''' Vertex arrays copied in InitializeShape; pDraw reads them only for polyline and VB shape
  ''' items.
  ''' </summary>
  Private m_xV() As Single
  Private m_yV() As Single
  Private m_zV() As Single
  Private m_iColor As Short
  Private m_iWidth As Short
  Private m_iStyle As Short
  Private m_iLayer As Short
  Private m_vItemProperties() As Object

  ''' <summary>
  ''' Fill code given to the control and returned by GetProperties, as set by the fill type handler:
  ''' Solid 0, Api 1, No Fill 2, image 4 (5 for a WMF file), PatACAD 6, Shapes 7.
  ''' </summary>
  Private m_Fill_iType As Byte
  ''' <summary>
  ''' Pattern number taken from CMB_Patterns, whose items are "1" to "6".
  ''' </summary>
  Private m_Fill_lHatchIndex As Integer
  ''' <summary>
  ''' Palette indices rather than RGB values; pInitialize defaults them to 5 and 2.
  ''' </summary>
  Private m_Fill_iInForeColor As Short
  Private m_Fill_iInBackColor As Short
  ''' <summary>
  ''' Holds an image path for image fills, or the pattern string built by cCyrazo1 for PatACAD and
  ''' Shapes fills.
  ''' </summary>
  Private m_Fill_sPattern As String
  Private m_Fill_zOrder As Integer
  Private m_Fill_lFlags As Integer

  ''' <summary>
  ''' Pattern names chosen in the two pattern combos and the files they came from; pDraw passes them
  ''' to the pattern builders.
  ''' </summary>
  Private m_sAcadCaption As String
  Private m_sCYRAZOPatCation As String
  Private m_sAcadFile As String
  Private m_sCyrazoPatFile As String

  ''' <summary>
  ''' One palette window per colour, so each window's hover and pick events update only its own
  ''' picture box.
  ''' </summary>
  Private WithEvents m_frmPalBack As frmPalette2
  Private WithEvents m_frmPalFore As frmPalette2
  ''' <summary>
  ''' Last picked RGB values, written back into the picture boxes when a palette window terminates,
  ''' which undoes any hover preview.
  ''' </summary>
  Private m_lForeColor As Integer
  Private m_lBackColor As Integer

  ''' <summary>
  ''' Starts True, so events raised before Load has started cCyrazo1 do not draw.
  ''' </summary>
  Private m_bPauseDraw As Boolean = True

  ''' <summary>
  ''' Creates both palette windows, sets the default colours, loads both pattern files from
  ''' g_sOptDir into their combos and sets the scale range to 1 to 100 with a default of 10. Both
  ''' Initialize methods call it before the form loads. The combo selections made here raise
  ''' SelectedIndexChanged, but pDraw returns at once because drawing is paused.
  ''' </summary>
  Private Sub pInitialize()
    m_frmPalFore = New frmPalette2
    PreparePalette2(m_frmPalFore, g_Cyrazo)

    m_frmPalBack = New frmPalette2
    PreparePalette2(m_frmPalBack, g_Cyrazo)
    m_Fill_iInForeColor = 5
    m_Fill_iInBackColor = 2
    ' The RGB value shown is also stored, so the Terminate handler can restore it after a hover
    ' preview.
    PBForeColor.BackColor = m_frmPalFore.GetColor(m_Fill_iInForeColor)
    m_lForeColor = PBForeColor.BackColor
    PBBackColor.BackColor = m_frmPalBack.GetColor(m_Fill_iInBackColor)
    m_lBackColor = PBBackColor.BackColor

    m_sAcadFile = g_sOptDir & "AcadPatterns.pat"
    pLoadPatFile()

    m_sCyrazoPatFile = g_sOptDir & "CyrazoPatterns.avp"
    pLoadAVPFile()

    UDPatternScale.MinValue = 1
    UDPatternScale.MaxValue = 100
    UDPatternScale.Value = 10
  End Sub


  ''' <summary>
  ''' The arguments are ByRef but are only read. Setting m_iType to itmEllipse sends pDraw down the
  ''' ellipse branch, which rotates by angle around (xc, yc).
  ''' </summary>
  Public Sub InitializeEllipse(ByRef xc As Single, ByRef yc As Single, ByRef a As Single, ByRef b As Single, ByRef angle As Single, ByRef iColor As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short)
    m_bPauseDraw = True
    pInitialize()
    m_xc = xc
    m_yc = yc
    m_a = a
    m_b = b
    m_Angle = angle
    m_iColor = iColor
    m_iWidth = iWidth
    m_iStyle = iStyle
    m_iLayer = iLayer
    m_iType = CyrazoItemType.itmEllipse
    m_bPauseDraw = False
  End Sub

  ''' <summary>
  ''' iType decides the pDraw branch: only itmPolyline and itmVBShape add an item, while itmLine and
  ''' itmText leave the preview empty.
  ''' </summary>
  Public Sub InitializeShape(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, _
                             ByRef iColor As Short, ByRef iWidth As Short, ByRef iStyle As Short, _
                             ByRef iLayer As Short, ByRef iType As CyrazoItemType)
    m_bPauseDraw = True
    pInitialize()
    m_xV = VB6.CopyArray(xV)
    m_yV = VB6.CopyArray(yV)
    m_zV = VB6.CopyArray(zV)
    m_iColor = iColor
    m_iWidth = iWidth
    m_iStyle = iStyle
    m_iLayer = iLayer
    m_iType = iType
    m_bPauseDraw = False
  End Sub

  ''' <summary>
  ''' Copies the chosen fill out through ByRef arguments; callers use it when OK is True.
  ''' </summary>
  Public Sub GetProperties(ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, _
                           ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer)
    Fill_iType = m_Fill_iType
    Fill_lHatchIndex = m_Fill_lHatchIndex
    Fill_iInForeColor = m_Fill_iInForeColor
    Fill_iInBackColor = m_Fill_iInBackColor
    Fill_sPattern = m_Fill_sPattern
    Fill_zOrder = m_Fill_zOrder
    Fill_lFlags = m_Fill_lFlags
  End Sub

  Private Sub CMB_CYRAZOPattern_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_CYRAZOPattern.SelectedIndexChanged
    m_sCYRAZOPatCation = CMB_CYRAZOPattern.Text
    pDraw()
  End Sub

  Private Sub CMB_Patterns_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_Patterns.SelectedIndexChanged
    ' Conversion cannot fail here because the combo holds only the texts "1" to "6".
    m_Fill_lHatchIndex = CShort(CMB_Patterns.Text)
    pDraw()
  End Sub

  Private Sub CMB_AcadPattern_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_AcadPattern.SelectedIndexChanged
    m_sAcadCaption = CMB_AcadPattern.Text
    pDraw()
  End Sub

  ''' <summary>
  ''' Reads the pattern file line by line. Each line starting with "*" names a pattern, and the name
  ''' is the text between "*" and the first comma, or the rest of the line. For "*BRICK,wall", InStr
  ''' returns 7 and Mid(s, 2, 5) gives "BRICK". A missing file exits before the combo is cleared, so
  ''' earlier items stay.
  ''' </summary>
  Private Sub pLoadAVPFile()
    Dim iFile As Short
    iFile = FreeFile()
    If Not IsFile(m_sCyrazoPatFile) Then Exit Sub
    FileOpen(iFile, m_sCyrazoPatFile, OpenMode.Input)
    Dim s As String
    Dim iUBoundPatterns As Short
    Dim iLen As Short
    Dim sPatterns() As String
    While Not EOF(iFile)
      s = LineInput(iFile)
      'IF a new pattern name
      If VB.Left(s, 1) = "*" Then
        ' The array grows by one slot per name: a plain ReDim for the first and ReDim Preserve
        ' after that.
        If iUBoundPatterns = 0 Then
          ReDim sPatterns(0)
        Else
          ReDim Preserve sPatterns(iUBoundPatterns)
        End If
        iLen = InStr(1, s, ",")
        If iLen > 0 Then
          sPatterns(iUBoundPatterns) = Mid(s, 2, iLen - 2)
        Else
          sPatterns(iUBoundPatterns) = VB.Right(s, Len(s) - 1)
        End If

        iUBoundPatterns = iUBoundPatterns + 1
      End If
    End While
    FileClose(iFile)

    'SVUOTA CMB E AGGIUNGE I PATTERNS:
    Dim i As Short

    ' The value from ALen is used as the loop's last index; a negative value leaves the combo
    ' empty.
    iUBoundPatterns = ALen(sPatterns)


    CMB_CYRAZOPattern.Items.Clear()

    If iUBoundPatterns > -1 Then
      For i = 0 To iUBoundPatterns
        CMB_CYRAZOPattern.Items.Add(sPatterns(i))
      Next i
      ' Selecting the first name raises the combo handler, which stores the caption and redraws.
      CMB_CYRAZOPattern.SelectedIndex = 0
    End If
  End Sub

  ''' <summary>
  ''' Same parsing as pLoadAVPFile, applied to m_sAcadFile and filling CMB_AcadPattern.
  ''' </summary>
  Private Sub pLoadPatFile()
    Dim iFile As Short
    iFile = FreeFile()
    If Not IsFile(m_sAcadFile) Then Exit Sub
    FileOpen(iFile, m_sAcadFile, OpenMode.Input)
    Dim s As String
    Dim iUBoundPatterns As Short
    Dim iLen As Short
    Dim sPatterns() As String
    While Not EOF(iFile)
      s = LineInput(iFile)
      'IF a new pattern name
      If VB.Left(s, 1) = "*" Then
        If iUBoundPatterns = 0 Then
          ReDim sPatterns(0)
        Else
          ReDim Preserve sPatterns(iUBoundPatterns)
        End If
        iLen = InStr(1, s, ",")
        If iLen > 0 Then
          sPatterns(iUBoundPatterns) = Mid(s, 2, iLen - 2)
        Else
          sPatterns(iUBoundPatterns) = VB.Right(s, Len(s) - 1)
        End If

        iUBoundPatterns = iUBoundPatterns + 1
      End If
    End While
    FileClose(iFile)

    'SVUOTA CMB E AGGIUNGE I PATTERNS:
    Dim i As Short

    iUBoundPatterns = ALen(sPatterns)
    CMB_AcadPattern.Items.Clear()

    If iUBoundPatterns > -1 Then
      For i = 0 To iUBoundPatterns
        CMB_AcadPattern.Items.Add(sPatterns(i))
      Next i
      CMB_AcadPattern.SelectedIndex = 0
    End If
  End Sub

  ''' <summary>
  ''' The button is visible only for the PatACAD and Shapes fills, whose indices are 2 and 4. A
  ''' chosen file replaces the pattern source, the combo is reloaded (which selects its first
  ''' pattern) and the preview is redrawn. An empty name from a cancelled dialog changes nothing.
  ''' </summary>
  Private Sub CMD_OpenFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD_OpenFile.Click
    Dim sExt As String
    Dim s As String
    Select Case CMB_FillType.SelectedIndex
      Case 2 'FIle AcadPatterns Acad
        sExt = "PAT"
        s = pOpenFile(sExt)
        If s <> "" Then
          m_Fill_sPattern = s
          m_sAcadFile = s
          pLoadPatFile()
          pDraw()
        End If
      Case 4 'FIle CyrazoPatterns Cyrazo
        sExt = "AVP"
        s = pOpenFile(sExt)
        If s <> "" Then
          m_Fill_sPattern = s
          m_sCyrazoPatFile = s
          pLoadAVPFile()
          pDraw()
        End If
    End Select
  End Sub

  Private Sub frmShapeFill_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    ChangeControlsFont(Me)
    KeyPreview = True
    Dim s As String

    ' Each caption is replaced only when the translator returns non-empty text for the control's
    ' Tag; otherwise the designer text stays.
    s = g_oTranslator.GetText(Me.Tag)
    If Len(s) Then
      Me.Text = s
    End If
    s = g_oTranslator.GetText(Me.lblSelectFillTyle.Tag)
    If Len(s) Then
      Me.lblSelectFillTyle.Text = s
    End If
    s = g_oTranslator.GetText(Me.lblForeColor.Tag)
    If Len(s) Then
      Me.lblForeColor.Text = s
    End If
    s = g_oTranslator.GetText(Me.lblBackColor.Tag)
    If Len(s) Then
      Me.lblBackColor.Text = s
    End If
    s = g_oTranslator.GetText(Me.lblPattern.Tag)
    If Len(s) Then
      Me.lblPattern.Text = s
    End If
    s = g_oTranslator.GetText(Me.lblSelectPatFile.Tag)
    If Len(s) Then
      Me.lblSelectPatFile.Text = s
    End If
    s = g_oTranslator.GetText(Me.lblPatternScale.Tag)
    If Len(s) Then
      Me.lblPatternScale.Text = s
    End If
    s = g_oTranslator.GetText(Me.cmdCancel.Tag)
    If Len(s) Then
      Me.cmdCancel.Text = s
    End If

    ' Drawing is paused while the combos below are filled, because each selection raises a handler
    ' that calls pDraw.
    m_bPauseDraw = True

    m_bOK = False
    On Error GoTo 0

    ' The control is started before any of its properties or palette are set. EndCyrazo in
    ' FormClosed closes it.
    cCyrazo1.StartCyrazo()

    ' The stored background value is a string parsed with Val and read as an OLE colour.
    cCyrazo1.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(Val(g_CYRAZOBackColor)))
    InitCyrazoLanguage(cCyrazo1)
    cCyrazo1.SetPalette(m_MyPal)
    cCyrazo1.LockEdit = True
    cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoUseUndoRecorder, True)
    cCyrazo1.SetCyrazoProperty(CyrazoProp.CyrazoOptimizeRedraw, False)


    s = g_oTranslator.GetText("SOLID")
    If s = "" Then s = "Solid"
    ' Items are inserted at their FillType positions so indices and enum values match; a missing
    ' translation falls back to English text.
    CMB_FillType.Items.Insert(FillType.Solid, s)

    CMB_FillType.Items.Insert(FillType.Api_Patterns, "Api Patterns")
    CMB_FillType.Items.Insert(FillType.PatACAD, "PatACAD")

    s = g_oTranslator.GetText("IMAGE_FILES")
    If s = "" Then s = "Image files"
    CMB_FillType.Items.Insert(FillType.Image_File, s)

    s = g_oTranslator.GetText("SHAPES_FILL")
    If s = "" Then s = "Shapes"
    CMB_FillType.Items.Insert(FillType.Shapes_Fill, s)

    s = g_oTranslator.GetText("NO_FILL")
    If s = "" Then s = "No Fill"
    CMB_FillType.Items.Insert(FillType.No_Fill, s)

    ' Defaults to No Fill. The handler hides the option controls and sets code 2, and pDraw is
    ' still paused.
    CMB_FillType.SelectedIndex = 5

    CMB_Patterns.Items.Insert(0, "1")
    CMB_Patterns.Items.Insert(1, "2")
    CMB_Patterns.Items.Insert(2, "3")
    CMB_Patterns.Items.Insert(3, "4")
    CMB_Patterns.Items.Insert(4, "5")
    CMB_Patterns.Items.Insert(5, "6")
    ' Selecting "1" sets m_Fill_lHatchIndex to 1 through the combo handler.
    CMB_Patterns.SelectedIndex = 0

    ' Drawing resumes and the first preview is drawn with the initial selections.
    m_bPauseDraw = False
    pDraw()

    Exit Sub

  End Sub
  ''' <summary>
  ''' Shows only the controls the chosen fill type needs, sets the fill code and redraws.
  ''' </summary>
  Private Sub CMB_FillType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_FillType.SelectedIndexChanged
    Dim s As String


GFT:
    Select Case CMB_FillType.SelectedIndex
      Case FillType.Solid
        CMB_CYRAZOPattern.Visible = False
        lblBackColor.Visible = False
        lblForeColor.Visible = True
        lblPattern.Visible = False
        lblSelectPatFile.Visible = False
        lblAcadPattern.Visible = False
        lblPatternScale.Visible = False
        PBBackColor.Visible = False
        PBForeColor.Visible = True
        CMB_Patterns.Visible = False
        CMD_OpenFile.Visible = False
        CMB_AcadPattern.Visible = False
        UDPatternScale.Visible = False
        m_Fill_iType = 0

      Case FillType.Api_Patterns
        CMB_CYRAZOPattern.Visible = False
        lblBackColor.Visible = True
        lblForeColor.Visible = True
        lblPattern.Visible = True
        lblSelectPatFile.Visible = False
        lblAcadPattern.Visible = False
        lblPatternScale.Visible = False
        PBBackColor.Visible = True
        PBForeColor.Visible = True
        CMB_Patterns.Visible = True
        CMD_OpenFile.Visible = False
        CMB_AcadPattern.Visible = False
        UDPatternScale.Visible = False
        m_Fill_iType = 1

      Case FillType.PatACAD
        CMB_CYRAZOPattern.Visible = False
        lblBackColor.Visible = True
        lblForeColor.Visible = True
        lblPattern.Visible = False
        lblSelectPatFile.Visible = True
        lblAcadPattern.Visible = True
        lblPatternScale.Visible = True
        PBBackColor.Visible = True
        PBForeColor.Visible = True
        CMB_Patterns.Visible = False
        CMD_OpenFile.Visible = True
        CMB_AcadPattern.Visible = True
        UDPatternScale.Visible = True
        ' The PatACAD and Shapes branches put their pattern combos in the same slot and lay out
        ' the scale and file rows at the same heights; each branch hides the other's combo.
        lblAcadPattern.Top = 120
        CMB_AcadPattern.Top = 144
        lblPatternScale.Top = 171
        UDPatternScale.Top = 171
        lblSelectPatFile.Top = 198
        CMD_OpenFile.Top = 198

        m_Fill_sPattern = s
        m_Fill_iType = 6

      Case FillType.Image_File
        CMB_CYRAZOPattern.Visible = False
        lblBackColor.Visible = False
        lblForeColor.Visible = False
        lblPattern.Visible = False
        lblSelectPatFile.Visible = False
        lblAcadPattern.Visible = False
        lblPatternScale.Visible = False
        PBBackColor.Visible = False
        PBForeColor.Visible = False
        CMB_Patterns.Visible = False
        CMD_OpenFile.Visible = False
        CMB_AcadPattern.Visible = False
        UDPatternScale.Visible = False
        s = pOpenImageFile()
        If s <> "" Then
          m_Fill_sPattern = s
          ' The extension decides the code. For "logo.wmf", Right gives "wmf" and UCase gives
          ' "WMF", so the code is 5. Any other image gives 4.
          If UCase(VB.Right(s, 3)) = "WMF" Then
            m_Fill_iType = 5
          Else
            m_Fill_iType = 4
          End If
        Else
          ' A cancelled image dialog switches the combo to No Fill, and GoTo GFT runs the Select
          ' again so the No Fill branch sets the controls and code 2.
          CMB_FillType.SelectedIndex = 5
          GoTo GFT
        End If

      Case FillType.Shapes_Fill
        lblBackColor.Visible = True
        lblForeColor.Visible = True
        lblPattern.Visible = False
        lblSelectPatFile.Visible = True
        lblAcadPattern.Visible = True
        lblPatternScale.Visible = True
        PBBackColor.Visible = True
        PBForeColor.Visible = True
        CMB_Patterns.Visible = False
        CMD_OpenFile.Visible = True
        CMB_AcadPattern.Visible = False
        CMB_CYRAZOPattern.Visible = True
        UDPatternScale.Visible = True
        lblAcadPattern.Top = 120
        CMB_CYRAZOPattern.Top = 144
        lblPatternScale.Top = 171
        UDPatternScale.Top = 171
        lblSelectPatFile.Top = 198
        CMD_OpenFile.Top = 198

        m_Fill_sPattern = s
        m_Fill_iType = 7

      Case FillType.No_Fill
        CMB_CYRAZOPattern.Visible = False
        lblBackColor.Visible = False
        lblForeColor.Visible = False
        lblPattern.Visible = False
        lblSelectPatFile.Visible = False
        lblAcadPattern.Visible = False
        lblPatternScale.Visible = False
        PBBackColor.Visible = False
        PBForeColor.Visible = False
        CMB_Patterns.Visible = False
        CMD_OpenFile.Visible = False
        CMB_AcadPattern.Visible = False
        UDPatternScale.Visible = False
        m_Fill_iType = 2
    End Select
    pDraw()
  End Sub
  ''' <summary>
  ''' Gathers the fill arguments for the chosen type, then deletes every item and adds the single
  ''' shape again. Locals that a branch does not set keep their defaults (hatch index 0, colour 0,
  ''' empty pattern), so No Fill and image fills pass those.
  ''' </summary>
  Private Sub pDraw()
    Dim iHatchIndex As Integer
    Dim iInForeColor As Short
    Dim iInBackColor As Short
    Dim sPattern As String
    Dim lFlags As Integer
    Dim allEnt(1) As Integer

    If m_bPauseDraw Then Exit Sub

    Select Case CMB_FillType.SelectedIndex
      Case FillType.Solid
        iInForeColor = m_Fill_iInForeColor
        iInBackColor = m_Fill_iInBackColor
        m_Fill_lFlags = 0
        lFlags = m_Fill_lFlags

      Case FillType.Api_Patterns
        sPattern = ""
        iInForeColor = m_Fill_iInForeColor
        iInBackColor = m_Fill_iInBackColor
        iHatchIndex = m_Fill_lHatchIndex
        m_Fill_lFlags = 0
        lFlags = m_Fill_lFlags

      Case FillType.PatACAD
        ' The pattern string is rebuilt on every draw from the file, the caption and the up-down
        ' scale, so scale changes take effect.
        m_Fill_sPattern = cCyrazo1.CreateACADHatchPattern(m_sAcadFile, m_sAcadCaption, 0, CShort(UDPatternScale.Value))
        m_Fill_lFlags = cCyrazo1.CreatePatternFlags(False, False, True, False, False)
        sPattern = m_Fill_sPattern
        lFlags = m_Fill_lFlags
        iInForeColor = m_Fill_iInForeColor
        iInBackColor = m_Fill_iInBackColor

      Case FillType.Image_File
        sPattern = m_Fill_sPattern
        m_Fill_lFlags = 0 'ImageAttached
        lFlags = m_Fill_lFlags

      Case FillType.Shapes_Fill
        m_Fill_iType = 7
        m_Fill_sPattern = cCyrazo1.CreateExVectorHatchPattern(m_sCyrazoPatFile, m_sCYRAZOPatCation, 0, 0, 0, CShort(UDPatternScale.Value))
        sPattern = m_Fill_sPattern
        iInForeColor = m_Fill_iInForeColor
        m_Fill_lFlags = cCyrazo1.CreatePatternFlags(False, False, True, False, False)
        lFlags = m_Fill_lFlags
        iInBackColor = m_Fill_iInBackColor

      Case FillType.No_Fill
    End Select

    ' Auto redraw is off while items are deleted and added, and is switched back on once the item
    ' is in place.
    cCyrazo1.AutoRedraw = False
    cCyrazo1.DeleteAllItems()

    Select Case m_iType
      Case CyrazoItemType.itmPolyline, CyrazoItemType.itmVBShape
        cCyrazo1.Add_Shape(m_xV, m_yV, m_zV, m_vItemProperties, m_Fill_iType, iHatchIndex, iInForeColor, iInBackColor, sPattern, m_Fill_zOrder, m_Fill_lFlags, m_iColor, m_iWidth, m_iStyle, m_iLayer, CyrazoPolylineType.ItmPolyline, True)

      Case CyrazoItemType.itmLine
    'Se per caso un giorno xcad lo gestirà...

      Case CyrazoItemType.itmEllipse
        ' The new item's handle goes into index 1 of the array that RotateItems receives.
        allEnt(1) = cCyrazo1.Add_ShapeEllipse(m_xc, m_yc, m_a, m_b, m_vItemProperties, m_Fill_iType, iHatchIndex, iInForeColor, iInBackColor, sPattern, m_Fill_zOrder, m_Fill_lFlags, -1, m_iColor, m_iWidth, m_iStyle, m_iLayer, True)
        ' A zero angle skips rotation; any other value rotates around the ellipse centre.
        If Not m_Angle = 0 Then
          cCyrazo1.RotateItems(allEnt, m_xc, m_yc, m_Angle)
        End If

      Case CyrazoItemType.itmText

    End Select

    cCyrazo1.AutoRedraw = True
    cCyrazo1.Command = CyrazoCommand.PreparePrint
  End Sub

  ''' <summary>
  ''' Sets OK before closing so the caller knows to read GetProperties.
  ''' </summary>
  Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
    m_bOK = True
    Me.Close()
    Exit Sub

  End Sub
  Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
    Me.Close()
  End Sub
  ''' <summary>
  ''' EndCyrazo pairs with the StartCyrazo call in Load; the palette window references are dropped.
  ''' </summary>
  Private Sub frmShapeFill_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    cCyrazo1.EndCyrazo()
    m_frmPalBack = Nothing
    m_frmPalFore = Nothing
  End Sub

  ''' <summary>
  ''' Hover preview: the box shows the hovered colour until a pick or Terminate. Errors from the
  ''' assignment are ignored.
  ''' </summary>
  Private Sub m_frmPalBack_ColorOver(ByRef lClr As Integer) Handles m_frmPalBack.ColorOver
    On Error Resume Next
    PBBackColor.BackColor = lClr
  End Sub

  ''' <summary>
  ''' A pick stores both the RGB value for later restores and the palette index used for drawing,
  ''' then redraws.
  ''' </summary>
  Private Sub m_frmPalBack_ColorPicked(ByRef lClr As Integer, ByRef iIndex As Short) Handles m_frmPalBack.ColorPicked
    m_lBackColor = lClr
    m_Fill_iInBackColor = iIndex
    pDraw()
  End Sub

  ''' <summary>
  ''' Restores the last picked colour, so hovering without picking leaves no trace.
  ''' </summary>
  Private Sub m_frmPalBack_Terminate() Handles m_frmPalBack.Terminate
    PBBackColor.BackColor = m_lBackColor
  End Sub

  Private Sub m_frmPalFore_ColorOver(ByRef lClr As Integer) Handles m_frmPalFore.ColorOver
    On Error Resume Next
    PBForeColor.BackColor = lClr
  End Sub

  Private Sub m_frmPalFore_ColorPicked(ByRef lClr As Integer, ByRef iIndex As Short) Handles m_frmPalFore.ColorPicked
    m_lForeColor = lClr
    m_Fill_iInForeColor = iIndex
    pDraw()
  End Sub

  Private Sub m_frmPalFore_Terminate() Handles m_frmPalFore.Terminate
    PBForeColor.BackColor = m_lForeColor
  End Sub

  ''' <summary>
  ''' Opens the palette modally (style 1) at the screen origin with this form as owner.
  ''' </summary>
  Private Sub PBBackColor_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PBBackColor.Click
    With m_frmPalBack
      .SetBounds(0, 0, .Width, .Height)
      BeforeLoadForm()
      VB6.ShowForm(m_frmPalBack, 1, Me)
      AfterLoadForm()
    End With
  End Sub

  Private Sub PBForeColor_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles PBForeColor.Click
    With m_frmPalFore
      .SetBounds(0, 0, .Width, .Height)
      BeforeLoadForm()
      VB6.ShowForm(m_frmPalFore, 1, Me)
      AfterLoadForm()
    End With
  End Sub

  ''' <summary>
  ''' Redraws so PatACAD and Shapes patterns are rebuilt at the new scale.
  ''' </summary>
  Private Sub UDPatternScale_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UDPatternScale.Change
    pDraw()
  End Sub

  'UPGRADE_WARNING: Form event frmShapeFill.KeyPress has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
  Private Sub frmShapeFill_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    ' KeyPreview, set in Load, lets the form see keys before its controls. Escape closes the form,
    ' and the zeroed key code marks the event handled.
    Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
    Select Case KeyAscii
      Case System.Windows.Forms.Keys.Escape 'Handles Me.Escape
        KeyAscii = 0
        Me.Close()
      Case Else
        ' Do nothing
    End Select

    eventArgs.KeyChar = Chr(KeyAscii)
    If KeyAscii = 0 Then
      eventArgs.Handled = True
    End If
  End Sub

  ''' <summary>
  ''' Shows the open dialog filtered to one extension; for "PAT" the filter is "PAT Files
  ''' (*.PAT)|*.PAT". FileName is reset first, so a cancelled dialog returns "". An error jumps past
  ''' Return and yields Nothing, which the callers' s &lt;&gt; "" test also treats as no file.
  ''' </summary>
  Private Function pOpenFile(ByRef sExt As String) As String
    On Error GoTo ErrorHandler
    With CommonDialog1Open
      .InitialDirectory = g_AVXDir
      .FileName = ""
      .ShowReadOnly = False
      .CheckPathExists = True
      .CheckPathExists = True
      Dim s As String
      s = g_oTranslator.GetText("OPEN_FILE")
      If s = "" Then s = "Open File"

      .Title = s & " " & sExt
      s = g_oTranslator.GetText("FILES")
      If s = "" Then s = "Files"
      .Filter = sExt & " " & s & " (*." & sExt & ")|*." & sExt
      .ShowDialog()
    End With
    Return CommonDialog1Open.FileName
ErrorHandler:
  End Function

  ''' <summary>
  ''' Same dialog set-up as pOpenFile, but the filter lists the BMP, JPG, ICO, GIF and WMF
  ''' extensions together; a cancelled dialog returns "".
  ''' </summary>
  Private Function pOpenImageFile() As String
    Dim sExt As String
    On Error GoTo ErrorHandler
    With CommonDialog1Open
      .InitialDirectory = g_AVXDir
      .FileName = ""
      .ShowReadOnly = False
      .CheckPathExists = True
      .CheckPathExists = True
      Dim s As String
      s = g_oTranslator.GetText("IMAGE_FILE")
      If s = "" Then s = "Open image files"

      .Title = s & " " & sExt
      s = g_oTranslator.GetText("IMAGE_FILES")
      If s = "" Then s = "Image Files"
      sExt = "*.BMP;*.JPG;*.ICO;*.GIF;*.WMF"
      .Filter = s & " (" & sExt & ")|" & sExt
      .ShowDialog()
    End With
    Return CommonDialog1Open.FileName
ErrorHandler:
  End Function

End Class

' Hosts one drawing in a form: the cCyrazo1 canvas, a horizontal strip CMibeMex1 along the top, a
' vertical strip CMibeMex2 down the left, and a status bar. Load sizes the controls, applies
' global options through InitCyrazo, starts a blank canvas with LoadFile(""), then lays everything
' out with ResizeControls. Opening, switching, starting a new drawing and closing share one
' pattern before anything is replaced. If cCyrazo1.IsChanged, AskForSaveFile decides between
' abandoning, saving through SaveDrawing, or going on. Mouse and zoom events from the canvas keep
' the strips and the coordinate panels in step.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports WF = System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports Cyrazo

Partial Friend Class frmCyrazo
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Order matters here. InitCyrazo runs before LoadFile("") so that, on a touch screen with no
	''' options XML yet, the default properties are written first. Palette, fonts and line styles
	''' are loaded after LoadFile. ResizeControls runs last, once m_bIsLoading is False, so the
	''' status bar and scroll bar allowances are actually applied.
	''' </summary>
	Private Sub frmCyrazo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		ChangeControlsFont(Me)

		Timer1.Interval = 60000 '1 min

		' Counts opened drawing forms in a global shared by all of them.
		g_FormCyrazoCnt = g_FormCyrazoCnt + 1
		
		Picture1.Visible = False
		
		' These fixed sizes and positions are only a starting layout; ResizeControls at the end
		' recomputes every one of them from the client area.
		Me.Width = 503
		Me.Height = 386
		CMibeMex1.Width = 462
		CMibeMex1.Height = 26
		CMibeMex2.Width = 25
		CMibeMex2.Height = 296
		
		cCyrazo1.Width = 459
		cCyrazo1.Height = 293
		StatusBar1.Width = 487
		StatusBar1.Height = 26
		StatusBar1.Location = New System.Drawing.Point(0, 322)
		
		CMibeMex1.Location = New System.Drawing.Point(25, 0)
		CMibeMex2.Location = New System.Drawing.Point(0, 25)
		cCyrazo1.Location = New System.Drawing.Point(25, 25)

		' Colour options are kept as OLE colour numbers stored in strings, so Val converts them
		' before FromOle.
		cCyrazo1.BackColor = System.Drawing.ColorTranslator.FromOle(Val(g_CYRAZOBackColor))
		
		CMibeMex1.BackColor = System.Drawing.ColorTranslator.FromOle(Val(g_RulerBackColor))
		CMibeMex1.ForeColor = System.Drawing.ColorTranslator.FromOle(Val(g_RulerForeColor))
		
		CMibeMex2.BackColor = System.Drawing.ColorTranslator.FromOle(Val(g_RulerBackColor))
		CMibeMex2.ForeColor = System.Drawing.ColorTranslator.FromOle(Val(g_RulerForeColor))
		
		CMibeMex1.Font = VB6.FontChangeBold(CMibeMex1.Font, True)
		CMibeMex2.Font = VB6.FontChangeBold(CMibeMex2.Font, True)
		
		_NativeWindowListener = New WindowsFormNativeWindowListener(Me)

		maximizeMe()

		InitCyrazo()

		LoadFile("")


		'Load colors, fonts and line styles using now loaded files
		'These are settings that are not in the XML, never appear in the options and that apply to all drawings
		cCyrazo1.LoadPalette(g_sPaletteFile)
		
		cCyrazo1.LoadFonts(g_sFontsFile)
		
		Dim bLS As Boolean
		' The line-style file is first tried with LoadACADLineStyles; only when that returns False
		' is the same file retried with LoadLineStyles.
		bLS = cCyrazo1.LoadACADLineStyles(g_sLineStyles)
		If bLS = False Then
			bLS = cCyrazo1.LoadLineStyles(g_sLineStyles)
		End If
		
		
		pInitPopupMenu()
		
		InitMenuEvnt()

		' The setup above changes canvas properties; clearing IsChanged here keeps a fresh form
		' from asking to save an untouched drawing.
		cCyrazo1.IsChanged = False


		' Timer1 ticks every minute; m_TimerMinutes keeps the configured count from g_SaveTime and
		' m_TimerCntMinutes restarts from zero.
		m_TimerMinutes = Val(g_SaveTime)
		m_TimerCntMinutes = 0
		
		sPICFile = g_sOptDir & "Snap.bmp"
		sSourcePICFile = g_sOptDir & "SnapSource.bmp"

		m_bIsLoading = False
				
		ResizeControls()
		
	End Sub

	Private Sub InitCyrazo()

		' The auto-snap status is always remembered in m_C_AutoOsnapStatus, but it is pushed into
		' the canvas only when g_AutoOsnapOn is exactly 1.
		m_C_AutoOsnapStatus = Val(g_AutoOsnapStatus)

		If Val(g_AutoOsnapOn) = 1 Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dAutoOsnapStatus, g_AutoOsnapStatus)
		End If

		cCyrazo1.SetCyrazoProperty(CyrazoProp.dLineWidth, 1)

		cCyrazo1.SetCyrazoProperty(CyrazoProp.dShowLineWidth, True)

		cCyrazo1.SetCyrazoProperty(CyrazoProp.dShowSnapMarks, True)

		cCyrazo1.SetCyrazoProperty(CyrazoProp.dSnapMarkSizePixels, 35)

		cCyrazo1.SetCyrazoProperty(CyrazoProp.dOSnapTolerance, 25)

		' Option flags are strings compared through Val, so "1" switches a feature on and any
		' other value switches it off. The pixel width is passed only in the on branch; with the
		' option off the previous width is left as it was.
		If Val(g_DisplayScreenPixelWidth) = 1 Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dZoomScreenPixelWidth, True)
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dScreenPixelWidth, CSng(Val(g_ScreenPixelWidth)))
		Else
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dZoomScreenPixelWidth, False)
		End If

		If Val(g_PicturesAllwaysAtBottom) = 1 Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dPicturesAllwaysAtBottom, True)
		Else
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dPicturesAllwaysAtBottom, False)
		End If

		cCyrazo1.SetCyrazoProperty(CyrazoProp.dShowText, True)

		If g_TouchScreenOn = True Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dTouchScreen, True)
			' With no options XML yet, the current properties, including touch screen, are written
			' to it before Load calls LoadFile(""), which then reads them back.
			If Not IsFile(g_sCyrazoXMLOptions) Then
				SaveDefaultCyrazoPropertiesToXML()
			End If
		End If

	End Sub
	
	''' <summary>
	''' For a temporary drawing the form caption is offered to the save prompt instead of the canvas
	''' file name; LoadFile leaves that caption unchanged for such files.
	''' </summary>
	Private Function CurrentFileName() As String
        Dim sNewName As String
        If IsTemporaryFile() Then
            sNewName = Me.Text
        Else
            sNewName = cCyrazo1.filename
        End If
        CurrentFileName = sNewName
	End Function
	
	''' <summary>
	''' Returns True only when a file was chosen and LoadFile succeeded. A cancelled dialog leaves
	''' FileName empty and returns False. Any runtime error jumps to OpenFileCancel, which also
	''' returns False.
	''' </summary>
	Private Function OpenFile() As Boolean
		Dim bQuit As Boolean
		Dim sOpenFile As String
		
		On Error GoTo OpenFileCancel
		
		Dim sMsg As String
		sMsg = g_oTranslator.GetText("OPENFILE")
		If sMsg = "" Then
			sMsg = "Open File..."
		End If

        With CommonDialog1Open
            .InitialDirectory = g_AVXDir
            .FileName = ""
            .ShowReadOnly = False
            .CheckPathExists = True

            .CheckPathExists = True
            .Title = sMsg
            .Filter = "AVX Files (*.AVX)|*.AVX"
            .ShowDialog()
        End With
        ' Lets pending window messages, such as repainting the area the dialog covered, run before
        ' the load starts.
        System.Windows.Forms.Application.DoEvents()

		If (CommonDialog1Open.FileName <> "") Then
			' The save prompt is offered only when the canvas already has a file name and has been
			' changed.
			If (cCyrazo1.filename <> "") Then
				If cCyrazo1.IsChanged = True Then
					Dim sFileToSave As String
					Dim bCancel As Boolean
					sFileToSave = CurrentFileName()
					' AskForSaveFile sets bQuit to abandon the whole open. When it returns True
					' the drawing is saved first, and a save that returns False also stops the
					' open.
					bCancel = AskForSaveFile(sFileToSave, bQuit)
					If bQuit = True Then
						Exit Function
					End If
					If bCancel = True Then
						If SaveDrawing() = False Then
							Exit Function
						End If
					End If
				End If
			End If
			sOpenFile = RTrim(CommonDialog1Open.FileName)

            OpenFile = LoadFile(sOpenFile)

            ' LoadFile already chose a default command; it is set again after loading from
            ' m_C_SelectSub: Select when it is True, Line otherwise.
            If m_C_SelectSub = False Then
                cCyrazo1.Command = Cyrazo.CyrazoCommand.dLine
            Else
                cCyrazo1.Command = Cyrazo.CyrazoCommand.dSelect
            End If

		End If
OpenFileCancel: 
		Exit Function
		
	End Function
	
	''' <summary>
	''' Reopening the file already shown does nothing, and the comparison ignores case, so
	''' "C:\A\PLAN.AVX" and "c:\a\plan.avx" count as the same file. Unsaved changes are handled as
	''' in OpenFile before LoadFile replaces the drawing.
	''' </summary>
	Public Sub ChangeFile(ByRef sFile As String)
		
		If cCyrazo1.filename <> "" Then
			If UCase(sFile) = UCase(cCyrazo1.filename) Then
				Exit Sub
			End If
			
			If cCyrazo1.IsChanged = True Then
				Dim sFileToSave As String
				Dim bQuit As Boolean
				Dim bCancel As Boolean
				sFileToSave = CurrentFileName()
				bCancel = AskForSaveFile(sFileToSave, bQuit)
				If bQuit = True Then
					Exit Sub
				End If
				If bCancel = True Then
					If SaveDrawing() = False Then
						Exit Sub
					End If
				End If
			End If
			
		End If
		
		LoadFile(sFile)
		
	End Sub
	
	''' <summary>
	''' Starts the canvas on sFile and re-applies global display options on top. For a named file,
	''' the palette, line styles, fonts, layers, line-style scale and point radius are read before
	''' the options XML is loaded, then written back afterwards, so the file's own tables win over
	''' the XML. bLoadProperties False skips reading or creating the options XML. Returns True, or
	''' False with nothing done when g_FileToOpen is set.
	''' </summary>
	Friend Function LoadFile(ByVal sFile As String, Optional ByVal bLoadProperties As Boolean = True) As Boolean
		Dim iIndex As Integer

		Dim iPaletteCount As Integer
		Dim lPaletteColor() As Integer

        Dim iLineStylesCount As Integer
		Dim sLineStyles() As String

		Dim iFontsCount As Integer
		Dim sFonts() As String		
        Dim lFontCharset() As Integer

        Dim iLayerCount As Integer
        Dim sLayers() As String
        Dim lLayerAtts() As Short

		Dim fLineStyleScale, fPointRadius As Single

		' Keep this
		SVGWidthCM = 10
		SVGHeightCM = 10

		SWFWidth = 5000
		SWFHeight = 5000

		' With error handling off, a failure in StartCyrazo or while loading the options XML
		' propagates to the caller.
		On Error GoTo 0

		'If Multidrawing of AVX files...cancel loading
		If g_FileToOpen <> "" Then
			Exit Function
		End If

		'------------------------------------------------------
		'When starting a file working in shared mode the file
		'is READONLY. We have to remove this flag
		ChangeAttributeReadOnlyToArchive(sFile)


		With cCyrazo1
			.StartCyrazo(sFile)

			If sFile <> "" Then

				'Fill in arrays
				iPaletteCount = .GetPalette(lPaletteColor)
                iLineStylesCount = .GetLineStyles(sLineStyles)
                iFontsCount = .GetFonts(sFonts, lFontCharset)

                iLayerCount = .GetLayers(sLayers, lLayerAtts)

                fLineStyleScale = .PenLineStyleScale
                fPointRadius = .PenPointRadius
			End If

			GetFileLabel(.filename, g_FileLabel)
			
			InitCyrazoLanguage(cCyrazo1)

			.PenColor = 0 'The bylayer color
			.PenWidth = 1 'The bylayer line weight.  We assume all devices have a minimum line width
			.PenLineStyle = 0 'The bylayer line style
			.PenPointStyle = 0

			.IsChanged = False

			'Add all properties to xml file

			If bLoadProperties = True Then
				If Not IsFile(g_sCyrazoXMLOptions) Then
					SaveDefaultCyrazoPropertiesToXML()
				Else
					Dim oXML As Xml.XmlDocument
					oXML = New Xml.XmlDocument
					oXML.Load(g_sCyrazoXMLOptions)

					' Load the default properties, then options XML will override any specified
					.LoadCyrazoPropertiesFromXML(oXML)

					oXML = Nothing

				End If
			End If

		End With

		InitCyrazoLanguage(cCyrazo1)

		cCyrazo1.BackColor = System.Drawing.ColorTranslator.FromOle(Val(g_CYRAZOBackColor))
		
		' Grid visibility follows g_GridLines, and the grid colour then depends on a pure black or
		' pure white background. On black it is 8289918 with grid lines on and white otherwise; on
		' white it is black. Any other background keeps the grid colour it already has.
		cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.dShowGrid, (g_GridLines = "1"))

		If Val(g_CYRAZOBackColor) = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) Then
			If g_GridLines = "1" Then
				cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.dGridColor, 8289918)
			Else
				cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.dGridColor, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White))
			End If
			
		Else
			If Val(g_CYRAZOBackColor) = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White) Then
				cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.dGridColor, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black))
			End If
		End If
				   
		cCyrazo1.DirsSet("", "", g_BlocksDir, "")

		cCyrazo1.FontCharset = Val(g_DrawingLanguage)

		If sFile <> "" Then
			If iPaletteCount Then
				cCyrazo1.SetPalette(lPaletteColor)
			End If

			If iLineStylesCount Then
				cCyrazo1.SetLineStyles(sLineStyles)
			End If

			' Every font is forced to the drawing-language charset. With g_DrawingLanguage "1" and
			' three fonts, lFontCharset(1) to lFontCharset(3) all become 1 before SetFonts.
			If iFontsCount Then

				For iIndex = 1 To iFontsCount
                    lFontCharset(iIndex) = Val(g_DrawingLanguage)
                Next iIndex

                cCyrazo1.SetFonts(sFonts, lFontCharset)
				
			End If

            If iLayerCount Then
                cCyrazo1.SetLayers(sLayers, lLayerAtts)
            End If
			
			cCyrazo1.PenLineStyleScale = fLineStyleScale
			cCyrazo1.PenPointRadius = fPointRadius
		End If

		m_C_Bold = False
		m_C_Italic = False
		m_C_Underline = False
		m_C_Strike = False
		
		' A temporary file or a new drawing keeps the current caption, which CurrentFileName later
		' offers in the save prompt.
		If IsTemporaryFile Or (sFile = "") Then
			'form caption stays the same
		Else
			Me.Text = sFile
		End If
				
		' The file is added to the recent list on every load, including the blank load made for a
		' new drawing.
		AddToFilesHistory(sFile, g_RecentFiles)

		CyrazoCommand(Cyrazo.CyrazoCommand.dZoomExtents)

		'Set default command
		CyrazoCommand(Cyrazo.CyrazoCommand.dLine)
		If m_C_SelectSub = False Then
			cCyrazo1.Command = Cyrazo.CyrazoCommand.dLine
		Else
			cCyrazo1.Command = Cyrazo.CyrazoCommand.dSelect
		End If

		' These options repeat InitCyrazo. Re-applying them after StartCyrazo and the XML
		' properties means the global options, not the file or the XML, decide them for each
		' loaded drawing.
		m_C_AutoOsnapStatus = Val(g_AutoOsnapStatus)

		If Val(g_DisplayScreenPixelWidth) = 1 Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dZoomScreenPixelWidth, True)
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dScreenPixelWidth, CSng(Val(g_ScreenPixelWidth)))
		Else
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dZoomScreenPixelWidth, False)
		End If

		If Val(g_PicturesAllwaysAtBottom) = 1 Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dPicturesAllwaysAtBottom, True)
		Else
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dPicturesAllwaysAtBottom, False)
		End If
		
		If g_TouchScreenOn = True Then
			cCyrazo1.SetCyrazoProperty(CyrazoProp.dTouchScreen, True)
		End If

		' Everything above changed canvas properties, so the drawing is marked unchanged only once
		' loading is complete.
		cCyrazo1.IsChanged = False
		
		LoadFile = True
		
	End Function

	''' <summary>
	''' Sets six canvas properties to fixed values, then writes the whole current property set to
	''' g_sCyrazoXMLOptions, replacing any file already there.
	''' </summary>
	Private Sub SaveDefaultCyrazoPropertiesToXML()
		Dim oXML As System.Xml.XmlDocument
	       
		cCyrazo1.SetCyrazoProperty(CyrazoProp.dTangentOSnapStatus, 1)
		cCyrazo1.SetCyrazoProperty(CyrazoProp.dPerpendicularOSnapStatus, 1)
		cCyrazo1.SetCyrazoProperty(CyrazoProp.dUseArchitectFont, False)
		cCyrazo1.SetCyrazoProperty(CyrazoProp.dAreaAccumulateMode, 1)
		cCyrazo1.SetCyrazoProperty(CyrazoProp.dPerimeterAccumulateMode, 1)
		cCyrazo1.SetCyrazoProperty(CyrazoProp.dShowArrowWhenCursorOutOfScreen, False)

		oXML = cCyrazo1.SaveCyrazoPropertiesToXML()
		oXML.Save(g_sCyrazoXMLOptions)
		oXML = Nothing

	End Sub

	''' <summary>
	''' Starts a new drawing after the usual unsaved-changes prompt. EndCyrazo is called on the
	''' current drawing before LoadFile("") restarts the canvas with no file.
	''' </summary>
	Private Sub NewFile()

	    Dim bQuit As Boolean
	    If cCyrazo1.IsChanged = True Then
			Dim bCancel As Boolean
			bCancel = AskForSaveFile(CurrentFileName(), bQuit)
			If bQuit = True Then
				Exit Sub
			End If
			If bCancel = True Then
				If SaveDrawing() = False Then
					Exit Sub
				End If
			End If
		End If
		
		Call cCyrazo1.EndCyrazo()
		LoadFile("")
		
	End Sub
	
	Private Function IsTemporaryFile() As Boolean
		Dim sFileName As String
		Dim iIndex1 As Integer
		Dim iIndex2 As Integer
		sFileName = UCase(cCyrazo1.filename)
		iIndex1 = InStr(sFileName, "\@AV")
		iIndex2 = InStr(sFileName, "\TEMP.AVX")
		If iIndex1 <> 0 And iIndex2 <> 0 Then
			IsTemporaryFile = True
		End If
	End Function
	
	''' <summary>
	''' Returns True when the drawing was written. A temporary drawing goes through the Save As
	''' dialog and is reopened from the new file without reloading the XML options; a cancelled
	''' dialog returns False. Any other drawing runs the dWBlock command and reports True.
	''' </summary>
	Private Function SaveDrawing() As Boolean
		Dim sFile As String
		If IsTemporaryFile Then
			sFile = SaveFileAs()
			If sFile <> "" Then
				LoadFile(sFile, False)
				SaveDrawing = True
				AddToFilesHistory(sFile, g_RecentFiles)
			End If
		Else
			CyrazoCommand(Cyrazo.CyrazoCommand.dWBlock)
			SaveDrawing = True
		End If
	End Function

    ''' <summary>
    ''' Returns the path written, or "" when the dialog is cancelled, SaveAs returns False, or any
    ''' error jumps to JP1. On success the canvas file name, the file label and the caption all
    ''' switch to the new path.
    ''' </summary>
    Public Function SaveFileAs() As String

        Dim sDefaultPath As String

        Dim sMsg As String
        sMsg = g_oTranslator.GetText("SAVEFILEAS")
        If sMsg = "" Then
            sMsg = "Save As..."
        End If

        With CommonDialog1Save
            .InitialDirectory = g_AVXDir
            .FileName = ""

            .Title = sMsg

            On Error GoTo JP1

            .OverwritePrompt = True

            .CheckPathExists = True

            .CheckPathExists = True

            .Filter = "Cyrazo Files (*.AVX)|*.AVX"

            .ShowDialog()


            ' An extension of avx in any letter case is replaced by its last three characters in
            ' capitals, so "C:\D\plan.avx" becomes "C:\D\plan.AVX".
            sDefaultPath = .FileName
            ' The drawing is written with the extension in capitals (cCyrazo.SaveAs), and kept so.
            If UCase(FParseExt(sDefaultPath)) = "AVX" Then sDefaultPath = Mid(sDefaultPath, 1, Len(sDefaultPath) - 3) & "AVX"

        End With

        If sDefaultPath <> "" Then

            If cCyrazo1.SaveAs(sDefaultPath) = True Then

                SaveFileAs = sDefaultPath
                cCyrazo1.filename = sDefaultPath
                SetFileLabel(sDefaultPath, g_FileLabel)
                Me.Text = sDefaultPath
            End If

        End If

JP1:
    End Function
	
	''' <summary>
	''' AskForSaveFile writes its quit flag straight into eventArgs.Cancel, so choosing to quit
	''' keeps the form open, and a save that returns False also cancels the close. Only a close that
	''' goes ahead tells the MDI parent that this child is deactivating.
	''' </summary>
	Private Sub frmCyrazo_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		If cCyrazo1 Is Nothing Then
			Exit Sub
		End If
		
		If cCyrazo1.IsChanged = True Then
			Dim bCancel As Boolean
			Dim sFileToSave As String
			sFileToSave = CurrentFileName()
			bCancel = AskForSaveFile(sFileToSave, eventArgs.Cancel)

			If eventArgs.Cancel Then
				Exit Sub
			End If
			If bCancel = True Then
				If SaveDrawing() = False Then
					eventArgs.Cancel = 1
				End If
			End If
		End If


		If eventArgs.Cancel = False Then
			If Not m_frmParentMDI Is Nothing Then
				m_frmParentMDI.MDIChildDeactivate(Me)
			End If
		End If
		
	End Sub
	
	Private Sub frmCyrazo_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
		' Layout errors are ignored here, and the Nothing check skips layout until the canvas
		' exists.
		On Error Resume Next
		If cCyrazo1 Is Nothing Then
			Exit Sub
		End If
		ResizeControls()
	End Sub

	''' <summary>
	''' Keys typed on the canvas go to m_oPrompt, as a character code, only while that prompt object
	''' is set.
	''' </summary>
	Private Sub cCyrazo1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cCyrazo1.KeyPress
		If Not m_oPrompt Is Nothing Then
			Call KeyPressToPrompt(cCyrazo1, m_oPrompt, Asc(e.KeyChar))
		End If
	End Sub
	
	''' <summary>
	''' Builds m_oCol from g_sCyrazoCommandFile. The first line holds the number of entries, and
	''' each following line maps a command to an id, stored under the upper-cased command as key. A
	''' repeated command name makes Collection.Add raise an error, and a count larger than the file
	''' makes LineInput fail at end of file.
	''' </summary>
	Private Sub pLoadCommands()
		Dim iFile As Short
		Dim sNumLines As String
		Dim sLine As String
		Dim sCommand As String
		Dim sId As String
		Dim iNumLines As Short
		Dim iCount As Short
		
		iFile = FreeFile
		
		m_oCol = New Collection
		
		FileOpen(iFile, g_sCyrazoCommandFile, OpenMode.Input)
		
		sNumLines = LineInput(iFile)
		iNumLines = CType(sNumLines, Short)
		For iCount = 1 To iNumLines
			sLine = LineInput(iFile)
			pSplit(sLine, sCommand, sId)
			m_oCol.Add(sId, UCase(sCommand), Nothing, Nothing)
		Next iCount
		
		FileClose(iFile)
		
	End Sub
	
	''' <summary>
	''' " = " is tried before "=", so "ZOOM = 12" gives command "ZOOM" and id "12", while "ZOOM =12"
	''' splits on "=" and keeps the trailing space in "ZOOM ". Only the first two parts are used,
	''' and a line without "=" clears both outputs.
	''' </summary>
	Private Sub pSplit(ByRef sLine As String, ByRef sCommand As String, ByRef sId As String)
		
		Dim sSpl() As String
		
		If InStr(sLine, " = ") Then
			sSpl = Split(sLine, " = ")
		Else
			If InStr(sLine, "=") Then
				sSpl = Split(sLine, "=")
			Else
				sCommand = ""
				sId = ""
				Exit Sub
			End If
		End If
		
		sCommand = sSpl(0)
		sId = sSpl(1)
		
	End Sub
	
	''' <summary>
	''' Places the single handle at index 1 of a two-slot array and returns the type GetAttributes
	''' reports at index 1. When GetAttributes returns False the result is the enum's default value,
	''' 0.
	''' </summary>
	Private Function pGetObjectType(ByRef avHandle As Integer) As CyrazoItemType
		Dim aInt2(1) As Integer
		Dim aObjType() As CyrazoItemType
		Dim aWidth() As Short
		Dim aColor() As Short
		Dim aLStyl() As Short
		Dim aPtSty() As Short
		Dim aLStyl_Orig() As Single
		Dim aPtRad_Orig() As Single
		
		aInt2(1) = avHandle
		
		If cCyrazo1.GetAttributes(aInt2, aObjType, aWidth, aColor, aLStyl, aPtSty, aLStyl_Orig, aPtRad_Orig) Then
			pGetObjectType = aObjType(1)
		End If

    End Function
	

    'Manage Resizing the form/cyrazo/ruler tool
    Public Sub ResizeControls()
        On Error Resume Next

        ' The strip thickness is fixed at 23 pixels. The status bar and scroll bar allowances
        ' below are set only when not loading; during loading both stay 0.
        Dim lRulerThickness As Integer = CSng(23) 'Too small on the screen to show numbers
        Dim lScrollBarDim As Integer
        Dim lStatusBarDim As Integer

        If g_DisplayStatusBar = "1" Then
            If m_bIsLoading = False Then
                StatusBar1.Visible = True
                lStatusBarDim = StatusBar1.Height
            End If
        Else
            If m_bIsLoading = False Then
                StatusBar1.Visible = False
                lStatusBarDim = 0
            End If
        End If

        If g_DisplayScrollBars = "1" Then
            If m_bIsLoading = False Then
                lScrollBarDim = 16
                cCyrazo1.ScrollBars = CyrazoScrollBarsStatus.dCyrazoScrollBarBoth
            End If
        Else
            If m_bIsLoading = False Then
                lScrollBarDim = 0
                cCyrazo1.ScrollBars = CyrazoScrollBarsStatus.dCyrazoScrollBarNone
            End If
        End If

        If g_DisplayRulers = "1" Then
            CMibeMex1.Visible = True
            CMibeMex2.Visible = True

            ' The canvas size is derived from the strip sizes. For example, with a 487 x 348
            ' client area, a status bar 26 high and scroll bars on, the top strip is 487 - (23 +
            ' 16) = 448 wide and the side strip 348 - (23 + 26 + 16) = 283 high. The canvas then
            ' sits at (23, 23), sized 464 x 299.
            CMibeMex1.SetBounds(lRulerThickness, 0, Me.ClientRectangle.Width - (lRulerThickness + lScrollBarDim), lRulerThickness)
            CMibeMex2.SetBounds(0, lRulerThickness, lRulerThickness, Me.ClientRectangle.Height - (lRulerThickness + lStatusBarDim + lScrollBarDim))

            cCyrazo1.SetBounds(lRulerThickness, lRulerThickness, CMibeMex1.Width + lScrollBarDim, CMibeMex2.Height + lScrollBarDim)
        Else
            CMibeMex1.Visible = False
            CMibeMex2.Visible = False

            ' Hidden strips are still sized because the canvas size is computed from them. Adding
            ' the strip thickness back makes the canvas fill that space, 487 x 322 in the example
            ' above.
            CMibeMex1.SetBounds(lRulerThickness, 0, Me.ClientRectangle.Width - (lRulerThickness + lScrollBarDim), lRulerThickness)
            CMibeMex2.SetBounds(0, lRulerThickness, lRulerThickness, Me.ClientRectangle.Height - (lRulerThickness + lStatusBarDim + lScrollBarDim))

            cCyrazo1.SetBounds(0, 0, CMibeMex1.Width + lScrollBarDim + lRulerThickness, CMibeMex2.Height + lScrollBarDim + lRulerThickness)
        End If

        cCyrazo1.Refresh()
    End Sub
	
	''' <summary>
	''' Shows the cursor's drawing coordinates in the first two status panels and marks both strips
	''' at the pixel position from SingleToLong. If that conversion fails, the marks are removed but
	''' the panels keep their last text; with no current position at all, both are cleared.
	''' </summary>
	Private Sub RefreshRulers()
		Dim fx As Single
		Dim fy As Single
		Dim lx As Integer
		Dim ly As Integer
		With cCyrazo1
			If .CurrentXY(fx, fy) Then
				If .SingleToLong(fx, fy, lx, ly) Then
					' The "####.####" pattern shows up to four decimals without padding zeros, so
					' 12.3 appears as "12.3".
					Me.StatusBar1.Panels(0).Text = VB6.Format(fx, "####.####")
					Me.StatusBar1.Panels(1).Text = VB6.Format(fy, "####.####")
					Me.CMibeMex1.DrawRulerLine(lx, ly)
					Me.CMibeMex2.DrawRulerLine(lx, ly)
				Else
					Me.CMibeMex1.DeleteRulerLine()
					Me.CMibeMex2.DeleteRulerLine()
				End If
			Else
				Me.StatusBar1.Panels(0).Text = ""
				Me.StatusBar1.Panels(1).Text = ""
				Me.CMibeMex1.DeleteRulerLine()
				Me.CMibeMex2.DeleteRulerLine()
			End If
		End With
	End Sub
	
	''' <summary>
	''' Leaving the canvas runs the same refresh as a mouse move, so the strips and panels reflect
	''' whatever CurrentXY reports at that point.
	''' </summary>
	Private Sub cCyrazo1_MouseOut() Handles cCyrazo1.MouseOut
		RefreshRulers()
	End Sub
	
	''' <summary>
	''' Both strips get the larger of their two suggested steps so they share one step; suggestions
	''' of 2.5 and 5 give both a step of 5. The extents from the event are passed to each strip
	''' unchanged.
	''' </summary>
	Private Sub cCyrazo1_ZoomChange(ByVal Sender As Object, ByVal e As Cyrazo.cCyrazo.ZoomChangeEventArgs) Handles cCyrazo1.ZoomChange
		Dim fAutoStep1 As Single
		Dim fAutoStep2 As Single
		Dim fAutoStep As Single
		fAutoStep1 = CMibeMex1.GetAutoStep(e.xMin, e.yMin, e.xMax, e.yMax)
		fAutoStep2 = CMibeMex2.GetAutoStep(e.xMin, e.yMin, e.xMax, e.yMax)
		If fAutoStep1 > fAutoStep2 Then
			fAutoStep = fAutoStep1
		Else
			fAutoStep = fAutoStep2
		End If
		CMibeMex1.SetRulerDimensions(e.xMin, e.yMin, e.xMax, e.yMax, fAutoStep)
		CMibeMex2.SetRulerDimensions(e.xMin, e.yMin, e.xMax, e.yMax, fAutoStep)
	End Sub
	
	Private Sub cCyrazo1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cCyrazo1.MouseMove
		RefreshRulers()
	End Sub
	
    ''' <summary>
    ''' Adds the AVX file to the current drawing through Add_AVX, passing the drawing bounds that
    ''' CalcBoundsDrawing computes first. Redraw is suspended and a wait cursor shown meanwhile, and
    ''' a successful import zooms to show everything. Returns False when the file does not exist or
    ''' Add_AVX fails.
    ''' </summary>
    Public Function ImportAVX(ByRef sAVXFile As String) As Boolean
        Dim X1, Y1, X2, Y2, X3, Y3 As Single
        Dim Xt, Yt As Single
        Dim saAVX() As String
        If IsFile(sAVXFile) Then
            cCyrazo1.CalcBoundsDrawing()
            cCyrazo1.GetBoundsDrawing(X1, Y1, X2, Y2, X3, Y3)
            cCyrazo1.AutoRedraw = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If cCyrazo1.Add_AVX(sAVXFile, X1, Y1, X2, saAVX, Xt, Yt) Then
                ImportAVX = True
                CyrazoCommand(Cyrazo.CyrazoCommand.dZoomAll)
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            cCyrazo1.AutoRedraw = True
        End If
    End Function

    ''' <summary>
    ''' Adds a picture at its own size with its first corner at the drawing's (X1, Y1) bound; a 200
    ''' x 100 picture with X1 = 10 and Y1 = 5 spans (10, 5) to (210, 105). The file name goes in
    ''' slot 1 of saFiles. Returns False when the file is missing, its size cannot be read, or
    ''' Add_Picture fails.
    ''' </summary>
    Public Function ImportPicture(ByRef sPictureFile As String) As Boolean
        Dim X1, Y1, X2, Y2, X3, Y3 As Single
        Dim lPictureIndex As Integer
        Dim saPictures() As String
        Dim saFiles(1) As String
        lPictureIndex = 0
        Dim fPictureWidth, fPictureHeight As Single
        If IsFile(sPictureFile) Then
            If cCyrazo1.GetPictureSize(sPictureFile, fPictureWidth, fPictureHeight) Then
                cCyrazo1.CalcBoundsDrawing()
                cCyrazo1.GetBoundsDrawing(X1, Y1, X2, Y2, X3, Y3)
                saFiles(1) = sPictureFile
                cCyrazo1.AutoRedraw = False
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                If cCyrazo1.Add_Picture(saFiles, X1, Y1, X1 + fPictureWidth, Y1 + fPictureHeight, lPictureIndex, saPictures, 0, 8) Then
                    ImportPicture = True
                    CyrazoCommand(Cyrazo.CyrazoCommand.dZoomAll)
                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                cCyrazo1.AutoRedraw = True
            End If
        End If
    End Function
End Class

Option Strict Off
Option Explicit On

''' <summary>
''' Main MDI window: hosts the drawing windows (frmCyrazo), the command line (Prompt with
''' cPromptItem) and the property panels, and runs the commands of the menu and the command line.
''' A plain MenuStrip stands where the Windows ribbon stood; _ribbon only answers Minimized.
''' </summary>
Partial Friend Class MDIFormMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Stand-in for the ribbon: the code only asks whether it is minimized.
	''' </summary>
	Friend Class RibbonStandIn
		Public Minimized As Boolean
	End Class

	Friend _ribbon As New RibbonStandIn

	Private Shared m_Instance As MDIFormMain
	Private m_oPromptItem As cPromptItem
	Private m_ShownPanel As System.Windows.Forms.Control
	' The one position, in Cyrazo's item data, of the text shown in a panel, so
	' that an edit of it moves the item by the difference.
	Private m_PropX, m_PropY As Single

	Private Const WM_SETTEXT As Integer = &HC

	' Menus of the menu bar. Entries are command names for pExecCommand; a number stands for the
	' command GetAVAXCADCommnad gives for it; "-" is a separator. The Draw menu also gets the
	' drawing commands of Commands.txt (ids up to 1000).
	Private Shared ReadOnly m_sMenus()() As String = { _
		New String() {"FILE", "1001", "1002", "SAVE", "SAVE_AS", "1003", "-", "1005", "1006", "1004", "PRINT", "-", "1007", "1008", "1009", "-", "EXIT"}, _
		New String() {"EDIT", "1010", "1011", "1012", "-", "1039", "1040", "SELECTADD", "SELECTSUB", "-", "SET", "CHANGE_COLOR", "CHANGE_LAYER", "CHANGE_WIDTH", "CHANGE_LTYPE", "CHANGE_PTYPE", "1025", "1026", "1028", "1029"}, _
		New String() {"TEXT", "TEXT", "CHANGE_TEXT", "CHANGE_FONT", "1027", "-", "1013", "1014", "1015", "1016"}, _
		New String() {"VIEW", "1017", "1018"}, _
		New String() {"DRAW", "1020", "INSERT_BLOCK", "1021", "1022", "HATCH", "ARRAY", "1051", "-", "1037", "1030", "1031", "1036", "1038", "1032", "1035", "1034", "1033", "-"}, _
		New String() {"TOOLS", "1050", "1024", "1049", "1041", "-", "1042", "1043", "1044", "-", "1045", "LANGUAGE"}, _
		New String() {"HELP", "1046", "1047", "ENTER_KEY", "-", "1048"}}

	Public Shared Function Instance() As MDIFormMain
		If m_Instance Is Nothing Then m_Instance = My.Forms.MDIFormMain
		Instance = m_Instance
	End Function

	Private Sub MDIFormMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim sPrefix As String
		Dim sUnknown As String
		Dim oPanel As System.Windows.Forms.Control

		ChangeControlsFont(Me)

		ReadOptionsData()
		GetRecentFiles(g_RecentFiles)
		g_AddOnsDir = App_Path() & "Add-Ons\"

		' Palette, fonts and line styles shared by the dialogs (g_Cyrazo) and the drawing of the
		' line and point style samples (g_TempCyrazo).
		g_Cyrazo = cCyrazoMain
		g_Cyrazo.StartCyrazo("")
		g_Cyrazo.LoadPalette(g_sPaletteFile)
		g_Cyrazo.LoadFonts(g_sFontsFile)
		If Not g_Cyrazo.LoadACADLineStyles(g_sLineStyles) Then g_Cyrazo.LoadLineStyles(g_sLineStyles)
		g_TempCyrazo = cCyrazoTemp
		g_TempCyrazo.StartCyrazo("")
		PrepareLineStyles(Nothing, False)
		PreparePointStyles()

		' Command line
		Prompt1.Backcolor = System.Drawing.ColorTranslator.FromOle(Val(g_PromptBackColor))
		Prompt1.Forecolor = System.Drawing.ColorTranslator.FromOle(Val(g_PromptForeColor))
		sPrefix = g_oTranslator.GetText("PROMPT_PREFIX")
		If sPrefix = "" Then sPrefix = "Command: "
		sUnknown = g_oTranslator.GetText("UNKNOWN_COMMAND")
		If sUnknown = "" Then sUnknown = "Unknown command"
		m_oPromptItem = New cPromptItem
		m_oPromptItem.Initialize(Me, Prompt1, pnlPrompt, sPrefix, sUnknown, SplitAlign.BottomAlign)

		' Property panels
		For Each oPanel In pnlProperties.Controls
			oPanel.Visible = False
			oPanel.Location = New System.Drawing.Point(0, 0)
		Next oPanel
		CyrazoProperties1.Initialize(pnlProperties)
		CommonProperties1.Initialize(pnlProperties, pStylesCount(g_picLineStyles), pStylesCount(g_picPointStyles))
		LineProperties1.Initialize(pnlProperties, pStylesCount(g_picLineStyles))
		ArcProperties1.Initialize(pnlProperties, pStylesCount(g_picLineStyles))
		EllipseProperties1.Initialize(pnlProperties, pStylesCount(g_picLineStyles))
		PolylineProperties1.Initialize(pnlProperties, pStylesCount(g_picLineStyles))
		PointProperties1.Initialize(pnlProperties, pStylesCount(g_picPointStyles))
		TextProperties1.Initialize(pnlProperties, pStylesCount(g_picLineStyles))
		BlockProperties1.Initialize(pnlProperties)
		pShowPanel(CyrazoProperties1)
		pShowBars()

		pBuildMenu()
		MinimizeRibbon()

		' A second start finds this window's handle here and sends it its file (modMain).
		On Error Resume Next
		Microsoft.Win32.Registry.LocalMachine.CreateSubKey(c_key).SetValue("ActiveWindow", CStr(Me.Handle.ToInt32))
		On Error GoTo 0
	End Sub

	Private Sub MDIFormMain_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		Dim sFile As String
		Dim oChild As frmCyrazo

		sFile = g_FileToOpen : g_FileToOpen = ""
		oChild = pNewDrawing()
		' While g_FileToOpen is set the new drawing loads nothing, so it is cleared first.
		If sFile <> "" Then
			oChild.ChangeFile(sFile)
		End If
		Prompt1.Focus()
	End Sub

	Private Sub MDIFormMain_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		fProgramIsTerminating = True
		SaveRecentFiles(g_RecentFiles)
		cCyrazoTemp.EndCyrazo()
		cCyrazoMain.EndCyrazo()
	End Sub

	''' <summary>
	''' Another start hands over its file, or "&lt;&lt;NEW&gt;&gt;" for an empty drawing, as the text of
	''' WM_SETTEXT (modMain.LoadinPrevInst).
	''' </summary>
	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		Dim sFile As String
		If m.Msg = WM_SETTEXT And m.LParam <> System.IntPtr.Zero And Me.Visible Then
			sFile = System.Runtime.InteropServices.Marshal.PtrToStringAuto(m.LParam)
			If sFile = "<<NEW>>" Then
				pNewDrawing()
				Exit Sub
			ElseIf IsFile(sFile) Then
				pOpenFile(sFile)
				Exit Sub
			End If
		End If
		MyBase.WndProc(m)
	End Sub

	Private Function pStylesCount(ByRef oList As System.Windows.Forms.ImageList) As Short
		If Not oList Is Nothing Then pStylesCount = oList.Images.Count
	End Function

	Private Sub pShowBars()
		pnlProperties.Visible = (g_DisplayProperties = "1")
		Splitter2.Visible = (g_DisplayProperties = "1")
		pnlPrompt.Visible = (g_DisplayCommandLine = "1")
		Splitter1.Visible = (g_DisplayCommandLine = "1")
	End Sub

	Public Sub MinimizeRibbon()
		_ribbon.Minimized = (g_DisplayIconToolbar <> "1")
	End Sub

#Region "Drawing windows"
	Private Function pActiveChild() As frmCyrazo
		pActiveChild = TryCast(Me.ActiveMdiChild, frmCyrazo)
	End Function

	Private Function pNewDrawing() As frmCyrazo
		Dim oChild As New frmCyrazo
		Dim sCaption As String

		g_iChild = g_iChild + 1
		sCaption = g_oTranslator.GetText("DRAWING")
		If sCaption = "" Then sCaption = "Drawing"
		oChild.Text = sCaption & " " & g_iChild
		oChild.MdiParent = Me
		oChild.Initialize(Me, Prompt1)
		AddHandler oChild.ItemSelected, AddressOf pShowProperties
		AddHandler oChild.Cancel, AddressOf pShowProperties
		oChild.Show()
		oChild.Timer1.Enabled = (Val(g_AutomaticSave) = 1)
		pNewDrawing = oChild
	End Function

	''' <summary>
	''' Opens the file in the active drawing, or in a new one when none is open.
	''' </summary>
	Private Sub pOpenFile(ByVal sFile As String)
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then oChild = pNewDrawing()
		oChild.ChangeFile(sFile)
	End Sub

	Public Sub MDIChildFormActivate(ByVal frm As System.Windows.Forms.Form)
		m_ActiveForm = frm
		pShowProperties()
	End Sub

	Public Sub MDIChildDeactivate(ByVal frm As System.Windows.Forms.Form)
		If m_ActiveForm Is frm Then m_ActiveForm = Nothing
		pShowPanel(CyrazoProperties1)
	End Sub
#End Region

#Region "Commands"
	''' <summary>
	''' Runs a command of the menu or the command line: the names GetAVAXCADCommnad gives, the
	''' command-line keywords and the other menu entries. Anything else goes to the active
	''' drawing's ExecCommand.
	''' </summary>
	Public Sub pExecCommand(ByVal sCommand As String)
		Dim oChild As frmCyrazo = pActiveChild()
		Dim sText As String

		Select Case sCommand
			Case "NEW"
				pNewDrawing()
				Exit Sub
			Case "OPEN"
				If oChild Is Nothing Then oChild = pNewDrawing()
				oChild.ExecCommand(sCommand)
				Exit Sub
			Case "RECENT_FILES"
				Dim oRecent As New FrmRecentFiles
				BeforeLoadForm()
				oRecent.ShowDialog()
				AfterLoadForm()
				sText = oRecent.m_File
				oRecent.Dispose()
				If sText <> "" And IsFile(sText) Then pOpenFile(sText)
				Exit Sub
			Case "PROGRAM_OPTIONS", "SETUP"
				pGeneralOptions()
				Exit Sub
			Case "COLOR_PALETTE"
				Dim oPal As New FrmCreatePalette
				Dim lPal() As Integer
				If g_Cyrazo.GetPalette(lPal) Then oPal.SetPalette(lPal)
				pShowDialog(oPal)
				Exit Sub
			Case "FONT_LIST"
				Dim oFonts As New FrmCreateFontList
				Dim sFonts() As String
				Dim lCharset() As Integer
				If g_Cyrazo.GetFonts(sFonts, lCharset) Then oFonts.SetFonts(sFonts, lCharset)
				pShowDialog(oFonts)
				Exit Sub
			Case "LINETYPE_LIST"
				Dim oStyles As New FrmCreateLineStyles
				Dim sStyles() As String
				If g_Cyrazo.GetLineStyles(sStyles) Then oStyles.SetLineStyles(sStyles)
				pShowDialog(oStyles)
				Exit Sub
			Case "ADD-ONS_MANAGER"
				' The add-ons the Add-Ons folder names (LoadAAddOns), one a line with its status.
				Dim sNames() As String, sDescriptions() As String, sKeys() As String, sCommands() As String, sStatus() As String
				Dim i As Integer
				For i = 1 To LoadAAddOns(sNames, sDescriptions, sKeys, sCommands, sStatus)
					sText = sText & sNames(i) & " - " & sDescriptions(i) & " (" & sStatus(i) & ")" & vbCrLf
				Next i
				MsgBox(sText, MsgBoxStyle.Information, pCaption(sCommand))
				Exit Sub
			Case "WEB_SITE"
				OpenWeb(pWebSite(), Me.Handle.ToInt32)
				Exit Sub
			Case "CHECK_FOR_UPDATES"
				Dim oUpdates As New FrmUpdates
				sText = oUpdates.GetLastVersion(pWebSite())
				oUpdates.Dispose()
				If sText <> "" Then MsgBox(sText, MsgBoxStyle.Information, Nothing)
				Exit Sub
			Case "ABOUT"
				If g_StudentEdition Then
					pShowDialog(New frmAboutStudentEdition)
				ElseIf g_DemoMode And Not g_ErgoApps And Not g_CNCApps Then
					pShowDialog(New frmAboutTrialEdition)
				Else
					pShowDialog(New frmAbout)
				End If
				Exit Sub
			Case "LANGUAGE"
				pShowDialog(New FrmLanguage)
				Exit Sub
			Case "ENTER_KEY"
				pEnterSN()
				Exit Sub
			Case "EXIT"
				Me.Close()
				Exit Sub
		End Select

		' The rest work on the active drawing.
		If oChild Is Nothing Then Exit Sub

		Select Case sCommand
			Case "CLOSE_FILE"
				oChild.Close()
			Case "SAVE_AS"
				sText = oChild.SaveFileAs()
				If sText <> "" Then AddToFilesHistory(sText, g_RecentFiles)
			Case "PRINT_PREVIEW"
				oChild.PrintPreview()
			Case "IMPORT"
				oChild.ImportFromFile()
			Case "EXPORT"
				oChild.ExportToFile()
			Case "SEND_MAIL"
				Dim oMail As New FrmEmail
				oMail.m_Subject = oChild.Text
				oMail.m_FileToAttach = oChild.cCyrazo1.filename
				oMail.SendEmail()
				oMail.Dispose()
			Case "FILE_PROPERTIES"
				Dim oProps As New FRMProperties
				oProps.m_Cyrazo = oChild.cCyrazo1
				pShowDialog(oProps)
			Case "TEXT_BOLD"
				oChild.m_C_Bold = Not oChild.m_C_Bold
			Case "TEXT_ITALIC"
				oChild.m_C_Italic = Not oChild.m_C_Italic
			Case "TEXT_UNDERLINE"
				oChild.m_C_Underline = Not oChild.m_C_Underline
			Case "TEXT_STRIKE"
				oChild.m_C_Strike = Not oChild.m_C_Strike
			Case "POINTCOOR", "INSERT_POINT"
				oChild.pInsertPoint()
			Case "INSERT_BLOCK"
				oChild.pInsertBlock()
			Case "ARRAY"
				oChild.pArray()
			Case "SHAPE"
				oChild.pShape()
			Case "CHANGE_SHAPE"
				oChild.pChangeShape()
			Case "SELECT_LIBRARY"
				Dim oLib As New frmLibraries
				oLib.Initialize(Me)
				BeforeLoadForm()
				oLib.ShowDialog()
				AfterLoadForm()
				If oLib.m_fOk And oLib.File <> "" Then
					If oLib.m_fEdit Then
						pOpenFile(oLib.File)
					Else
						' Its point is typed at the command line, to which the drawing's canvas hands its keys.
						oChild.ActiveControl = oChild.cCyrazo1
						oChild.ImportLibrary(oLib.File, oLib.m_Angle, oLib.m_Scale)
					End If
				End If
				oLib.Dispose()
			Case "AUTOOSNAP"
				Dim oSnap As New FrmAutoOSnap
				oSnap.m_AutoOsnapStatus = oChild.m_C_AutoOsnapStatus
				BeforeLoadForm()
				oSnap.ShowDialog()
				AfterLoadForm()
				If oSnap.m_fOk Then
					oChild.m_C_AutoOsnapStatus = oSnap.m_AutoOsnapStatus
					oChild.cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.dAutoOsnapStatus, oSnap.m_AutoOsnapStatus)
				End If
				oSnap.Dispose()
			Case "CHANGE_COLOR"
				pChange("COLOR")
			Case "CHANGE_LAYER"
				pChange("LAYER")
			Case "CHANGE_WIDTH"
				pChange("PENWIDTH")
			Case "CHANGE_LTYPE"
				pChange("LINETYPE")
			Case "CHANGE_PTYPE"
				pChange("POINTTYPE")
			Case "CHANGE_FONT", "CHANGE_TEXT", "CHANGE_3DELEVATION", "CHANGE_3DHEIGHT", "CHANGE_TEXTHEIGHT"
				pChange(Mid(sCommand, 8))
			Case "CHANGE_FILL"
				pShapeFill()
			Case "TOP_MIDDLE", "TOP_RIGHT", "RIGHT_MIDDLE", "BOTTOM_RIGHT", "BOTTOM_MIDDLE", "BOTTOM_LEFT", "LEFT_MIDDLE", "TOP_LEFT", "CENTER"
				oChild.align(Microsoft.VisualBasic.Left(sCommand, 1) & LCase(Mid(sCommand, 2)))
			Case "FIND"
				Dim oFind As New FRMFind
				oFind.m_Cyrazo = oChild.cCyrazo1
				pShowDialog(oFind)
			Case "MATCH_PROPERTIES"
				oChild.pMatchProperties()
			Case "LIST"
				sText = pList()
				If sText <> "" Then
					Prompt1.Command = sText
					Prompt1.KeyPressPrompt(New Prompt.KeyPressEventArgs(13))
				End If
			Case "LAYERS_MANAGER"
				Dim oLayers As New frmLayers
				oLayers.m_Cyrazo = oChild.cCyrazo1
				pShowDialog(oLayers)
			Case "TAKE_PHOTO"
				oChild.TakePhoto()
			Case "SELECTADD", "SELECTSUB"
				oChild.m_C_SelectSub = (sCommand = "SELECTSUB")
				If oChild.m_C_SelectSub Then
					oChild.cCyrazo1.Command = Cyrazo.CyrazoCommand.dSelect
				Else
					oChild.cCyrazo1.Command = Cyrazo.CyrazoCommand.dLine
				End If
			Case "SET"
				pOptions()
			Case "TEXT"
				pAddText()
			Case "HATCH"
				pHatch()
			Case Else
				oChild.ExecCommand(sCommand)
		End Select
	End Sub

	Private Function pWebSite() As String
		pWebSite = g_oTranslator.GetText("CYRAZO_WEB_SITE")
		If pWebSite = "" Then pWebSite = "http://www.vendor.example/"
	End Function

	Private Sub pShowDialog(ByVal oForm As System.Windows.Forms.Form)
		BeforeLoadForm()
		oForm.ShowDialog()
		AfterLoadForm()
		oForm.Dispose()
	End Sub

	''' <summary>
	''' Program options; the bars and the open drawings follow the new settings.
	''' </summary>
	Public Sub pGeneralOptions()
		Dim oForm As New FrmGeneralOptions
		Dim oChild As System.Windows.Forms.Form
		BeforeLoadForm()
		oForm.ShowDialog()
		AfterLoadForm()
		If oForm.m_fOk Then
			pShowBars()
			For Each oChild In Me.MdiChildren
				If TypeOf oChild Is frmCyrazo Then
					CType(oChild, frmCyrazo).ResizeControls()
					CType(oChild, frmCyrazo).Timer1.Enabled = (Val(g_AutomaticSave) = 1)
					CType(oChild, frmCyrazo).m_TimerMinutes = Val(g_SaveTime)
				End If
			Next oChild
		End If
		oForm.Dispose()
	End Sub

	''' <summary>
	''' Pen settings of the active drawing.
	''' </summary>
	Public Sub pOptions()
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim oForm As New FrmSet
		oForm.m_Cyrazo = oChild.cCyrazo1
		pShowDialog(oForm)
	End Sub

	''' <summary>
	''' Asks for a text, then for the point where the drawing places it ("Add Text").
	''' </summary>
	Public Sub pAddText()
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim oForm As New FrmText
		g_propText = ""
		oForm.m_Cyrazo = oChild.cCyrazo1
		oForm.m_TextHandle = 0
		oForm.InitProps()
		pShowDialog(oForm)
		If g_propText <> "" Then oChild.cCyrazo1.SelectPoints("Add Text", 1, Nothing, Nothing, Nothing)
	End Sub

	''' <summary>
	''' Hatches the selected items of the active drawing with the settings of the hatch dialog.
	''' </summary>
	Public Sub pHatch()
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim oForm As New FrmHatch
		oForm.m_Distance = g_HatchDistance
		oForm.m_Angle = g_HatchAngle
		oForm.m_Inside = IIf(g_HatchInside, 1, 0)
		oForm.m_Border = IIf(g_HatchBorder, 1, 0)
		oForm.m_Mask = g_HatchMask
		BeforeLoadForm()
		oForm.ShowDialog()
		AfterLoadForm()
		If oForm.m_fOk Then
			With oChild.cCyrazo1
				.SetCyrazoProperty(Cyrazo.CyrazoProp.HatchInside, oForm.m_Inside = 1)
				.SetCyrazoProperty(Cyrazo.CyrazoProp.HatchBorder, oForm.m_Border = 1)
				.SetCyrazoProperty(Cyrazo.CyrazoProp.HatchAngle, oForm.m_Angle)
				.SetCyrazoProperty(Cyrazo.CyrazoProp.HatchDistance, oForm.m_Distance)
				.SetCyrazoProperty(Cyrazo.CyrazoProp.HatchUserMask, oForm.m_Mask)
			End With
			oChild.CyrazoCommand(Cyrazo.CyrazoCommand.CyrazoHatch)
		End If
		oForm.Dispose()
	End Sub

	''' <summary>
	''' Command list; returns the chosen command, or "".
	''' </summary>
	Public Function pList() As String
		Dim oForm As New FrmList
		BeforeLoadForm()
		oForm.ShowDialog()
		AfterLoadForm()
		pList = oForm.m_Command
		oForm.Dispose()
	End Function

	''' <summary>
	''' Changes one property (COLOR, LAYER, PENWIDTH, LINETYPE, POINTTYPE, FONT, TEXTHEIGHT, TEXT,
	''' 3DELEVATION, 3DHEIGHT) of the selected items, starting from the first one's value.
	''' </summary>
	Public Sub pChange(ByVal sType As String)
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim c As Cyrazo.cCyrazo = oChild.cCyrazo1
		Dim h() As Integer
		Dim iType() As Cyrazo.CyrazoItemType
		Dim iColor(), iWidth(), iStyle(), iLayer() As Short
		Dim dElev(), dHeight() As Single
		Dim x, y, w, dTextHeight, dAngle As Single
		Dim lLines As Integer
		Dim n, i As Integer

		n = c.GetSelectedHandlesArr(h)
		If n <= 0 Then Exit Sub
		If Not c.GetAttributes(h, iType, iColor, iWidth, iStyle, iLayer, dElev, dHeight) Then Exit Sub

		If sType = "TEXT" Then
			If iType(1) <> Cyrazo.CyrazoItemType.Text_i Then Exit Sub
			Dim oText As New FrmText
			oText.m_Cyrazo = c
			oText.m_TextHandle = h(1)
			oText.InitProps()
			pShowDialog(oText)
			Exit Sub
		End If

		Dim oForm As New FrmSet
		oForm.m_Cyrazo = c
		oForm.m_SetType = sType
		Select Case sType
			Case "COLOR"
				oForm.m_InData = iColor(1)
			Case "LAYER"
				oForm.m_InData = iLayer(1)
			Case "PENWIDTH"
				oForm.m_InData = iWidth(1)
			Case "LINETYPE", "POINTTYPE"
				oForm.m_InData = iStyle(1)
			Case "3DELEVATION"
				oForm.m_InData = dElev(1)
			Case "3DHEIGHT"
				oForm.m_InData = dHeight(1)
			Case "FONT"
				oForm.m_InData = c.GetTextFontNumber(h(1))
			Case "TEXTHEIGHT"
				c.GetTextGeometry(h(1), x, y, w, dTextHeight, dAngle, lLines)
				oForm.m_InData = dTextHeight / c.GetCyrazoProperty(Cyrazo.CyrazoProp.avAutoCadFontHScale)
			Case Else
				Exit Sub
		End Select
		BeforeLoadForm()
		oForm.ShowDialog()
		AfterLoadForm()
		If oForm.m_fOk Then
			Select Case sType
				Case "COLOR"
					c.ChangeColor(h, CShort(oForm.m_OutData))
				Case "LAYER"
					c.ChangeLayer(h, CShort(oForm.m_OutData))
				Case "PENWIDTH"
					c.ChangeWidth(h, CShort(oForm.m_OutData))
				Case "LINETYPE"
					c.ChangeLineStyle(h, CShort(oForm.m_OutData))
				Case "POINTTYPE"
					c.ChangePointStyle(h, CShort(oForm.m_OutData))
				Case "3DELEVATION"
					c.ChangeElevation3D(h, CSng(oForm.m_OutData))
				Case "3DHEIGHT"
					c.ChangeHeight3D(h, CSng(oForm.m_OutData))
				Case "FONT", "TEXTHEIGHT"
					For i = 1 To n
						If iType(i) = Cyrazo.CyrazoItemType.Text_i Then
							If sType = "FONT" Then
								oChild.ChangeTextFontNumber(h(i), CShort(oForm.m_OutData))
							Else
								oChild.ChangeTextHeight(h(i), CSng(oForm.m_OutData))
							End If
						End If
					Next i
			End Select
		End If
		oForm.Dispose()
	End Sub

	''' <summary>
	''' Fill of the first selected ellipse or shape.
	''' </summary>
	Private Sub pShapeFill()
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim c As Cyrazo.cCyrazo = oChild.cCyrazo1
		Dim h() As Integer
		Dim iType() As Cyrazo.CyrazoItemType
		Dim iColor(), iWidth(), iStyle(), iLayer() As Short
		Dim dElev(), dHeight() As Single
		Dim vProps(), vData() As Object
		Dim xV(), yV(), zV() As Single
		Dim cx, cy, a, b, dAngle As Single
		Dim lPal() As Integer
		Dim i, n As Integer
		Dim Fill_iType As Byte
		Dim Fill_lHatchIndex, Fill_zOrder, Fill_lFlags As Integer
		Dim Fill_iInForeColor, Fill_iInBackColor As Short
		Dim Fill_sPattern As String

		n = c.GetSelectedHandlesArr(h)
		If n <= 0 Then Exit Sub
		If Not c.GetAttributes(h, iType, iColor, iWidth, iStyle, iLayer, dElev, dHeight) Then Exit Sub
		For i = 1 To n
			If iType(i) = Cyrazo.CyrazoItemType.Ellipse_i Or iType(i) = Cyrazo.CyrazoItemType.Shape_i Then Exit For
		Next i
		If i > n Then Exit Sub

		Dim oForm As New frmShapeFill
		g_Cyrazo.GetPalette(lPal)
		oForm.SetCurrentPalette(lPal)
		If iType(i) = Cyrazo.CyrazoItemType.Ellipse_i Then
			c.GetEllipseGeometry(h(i), cx, cy, a, b, dAngle)
			oForm.InitializeEllipse(cx, cy, a, b, dAngle, iColor(i), iWidth(i), iStyle(i), iLayer(i))
		Else
			Dim hOne(1) As Integer
			hOne(1) = h(i)
			If Not c.GetProperties(hOne, iType, vProps, vData) Then Exit Sub
			Dim oMath As New Cyrazo.avMath.cCyrazoMath
			If Not oMath.GetCyrazoShapeVertices(vData(1), xV, yV, zV, True) Then Exit Sub
			oForm.InitializeShape(xV, yV, zV, iColor(i), iWidth(i), iStyle(i), iLayer(i), Cyrazo.CyrazoItemType.Shape_i)
		End If
		BeforeLoadForm()
		oForm.ShowDialog()
		AfterLoadForm()
		If oForm.OK Then
			oForm.GetProperties(Fill_iType, Fill_lHatchIndex, Fill_iInForeColor, Fill_iInBackColor, Fill_sPattern, Fill_zOrder, Fill_lFlags)
			c.ChangeShapeFill(h(i), Fill_iType, Fill_lHatchIndex, Fill_iInForeColor, Fill_iInBackColor, Fill_sPattern, Fill_zOrder, Fill_lFlags)
		End If
		oForm.Dispose()
	End Sub
#End Region

#Region "Menu"
	Private Sub pBuildMenu()
		Dim sMenu() As String
		Dim oTop As System.Windows.Forms.ToolStripMenuItem
		Dim i, l As Integer

		MenuStrip1.Items.Clear()
		For Each sMenu In m_sMenus
			oTop = New System.Windows.Forms.ToolStripMenuItem(pCaption(sMenu(0)))
			For i = 1 To UBound(sMenu)
				If sMenu(i) = "-" Then
					oTop.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
				ElseIf IsNumeric(sMenu(i)) Then
					pAddMenuItem(oTop, GetAVAXCADCommnad(CInt(sMenu(i))), GetAVAXCADCommnad(CInt(sMenu(i))))
				Else
					pAddMenuItem(oTop, sMenu(i), sMenu(i))
				End If
			Next i
			' Drawing commands of Commands.txt go to the active drawing's CyrazoCommand.
			If sMenu(0) = "DRAW" Then
				For l = 1 To g_lMaxCommands
					If Val(g_CYRAZOCommandID(l)) > 0 And Val(g_CYRAZOCommandID(l)) <= 1000 Then
						pAddMenuItem(oTop, g_CYRAZOCommandCaption(l), CStr(CInt(Val(g_CYRAZOCommandID(l)))))
					End If
				Next l
			End If
			MenuStrip1.Items.Add(oTop)
		Next sMenu
	End Sub

	Private Sub pAddMenuItem(ByVal oTop As System.Windows.Forms.ToolStripMenuItem, ByVal sName As String, ByVal sTag As String)
		Dim oItem As New System.Windows.Forms.ToolStripMenuItem(pCaption(sName))
		oItem.Tag = sTag
		AddHandler oItem.Click, AddressOf MenuItem_Click
		oTop.DropDownItems.Add(oItem)
	End Sub

	Private Function pCaption(ByVal sName As String) As String
		pCaption = g_oTranslator.GetText(sName)
		If pCaption = "" Then pCaption = StrConv(Replace(sName, "_", " "), VbStrConv.ProperCase)
	End Function

	''' <summary>
	''' Every menu item: a number is a drawing command of the active drawing, a name goes to
	''' pExecCommand.
	''' </summary>
	Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim sTag As String = CStr(CType(sender, System.Windows.Forms.ToolStripItem).Tag)
		Dim oChild As frmCyrazo = pActiveChild()
		If IsNumeric(sTag) Then
			If Not oChild Is Nothing Then oChild.CyrazoCommand(CInt(sTag))
		Else
			pExecCommand(sTag)
		End If
	End Sub
#End Region

#Region "Property panels"
	Private Sub pShowPanel(ByVal oPanel As System.Windows.Forms.Control)
		If Not m_ShownPanel Is Nothing Then
			If Not m_ShownPanel Is oPanel Then m_ShownPanel.Visible = False
		End If
		m_ShownPanel = oPanel
		oPanel.Visible = True
	End Sub

	''' <summary>
	''' Shows the panel that fits the selection of the active drawing: the item's own panel for one
	''' line, polyline, shape, ellipse, point, text or block, the common panel for the rest, the
	''' drawing panel when nothing is selected.
	''' </summary>
	Private Sub pShowProperties()
		Dim oChild As frmCyrazo = pActiveChild()
		Dim c As Cyrazo.cCyrazo
		Dim h() As Integer
		Dim iType() As Cyrazo.CyrazoItemType
		Dim iColor(), iWidth(), iStyle(), iLayer() As Short
		Dim dElev(), dHeight() As Single
		Dim sLayers() As String
		Dim iLayerStatus() As Short
		Dim vProps(), vData() As Object
		Dim p() As Single
		Dim sKey As String
		Dim n, i As Integer

		If fProgramIsTerminating Then Exit Sub
		If oChild Is Nothing Then
			pShowPanel(CyrazoProperties1)
			Exit Sub
		End If
		c = oChild.cCyrazo1
		n = c.GetSelectedHandlesArr(h)
		If n <= 0 Then
			pShowPanel(CyrazoProperties1)
			Exit Sub
		End If
		If Not c.GetAttributes(h, iType, iColor, iWidth, iStyle, iLayer, dElev, dHeight) Then
			pShowPanel(CyrazoProperties1)
			Exit Sub
		End If
		c.GetLayers(sLayers, iLayerStatus)

		If n = 1 Then
			sKey = c.GetHandleKey(h(1))
			If c.GetProperties(h, iType, vProps, vData) Then
				p = vData(1)
				Select Case iType(1)
					Case Cyrazo.CyrazoItemType.Line_i
						LineProperties1.SetHandle(h(1))
						LineProperties1.SetProps(c, p(1), p(2), p(3), p(4), p(5), p(6), iWidth(1), iStyle(1), iColor(1), iLayer(1), sLayers, dElev(1), dHeight(1), sKey)
						pShowPanel(LineProperties1)
						Exit Sub
					Case Cyrazo.CyrazoItemType.Polyline_i, Cyrazo.CyrazoItemType.Shape_i
						PolylineProperties1.SetHandle(h(1))
						PolylineProperties1.SetProps(c, p, iWidth(1), iStyle(1), iColor(1), iLayer(1), sLayers, dElev(1), dHeight(1), c.GetShapezOrder(h(1)), iType(1) = Cyrazo.CyrazoItemType.Shape_i, sKey)
						pShowPanel(PolylineProperties1)
						Exit Sub
					Case Cyrazo.CyrazoItemType.Ellipse_i
						Dim cx, cy, a, b, dAngle As Single
						If c.GetEllipseGeometry(h(1), cx, cy, a, b, dAngle) Then
							EllipseProperties1.SetHandle(h(1))
							EllipseProperties1.SetProps(c, cx, cy, p(9), a, b, dAngle, iWidth(1), iStyle(1), iColor(1), iLayer(1), sLayers, dElev(1), dHeight(1), sKey)
							pShowPanel(EllipseProperties1)
							Exit Sub
						End If
					Case Cyrazo.CyrazoItemType.Point_i
						PointProperties1.SetHandle(h(1))
						PointProperties1.SetProps(c, p(1), p(2), p(3), iWidth(1), iStyle(1), iColor(1), iLayer(1), sLayers, dElev(1), dHeight(1), sKey)
						pShowPanel(PointProperties1)
						Exit Sub
					Case Cyrazo.CyrazoItemType.Text_i
						Dim x, y, w, dTextHeight, dAngle As Single
						Dim lLines, lCharset As Integer
						Dim sFont, sText As String
						Dim bBold, bItalic, bUnderline, bStrike As Boolean
						If c.GetTextGeometry(h(1), x, y, w, dTextHeight, dAngle, lLines) Then
							sText = c.GetTextAttributes(h(1), sFont, bBold, bItalic, bUnderline, bStrike, lCharset)
							m_PropX = x : m_PropY = y
							TextProperties1.SetHandle(h(1))
							TextProperties1.SetProps(c, x, y, p(15), sText, c.GetTextFontNumber(h(1)), dTextHeight / c.GetCyrazoProperty(Cyrazo.CyrazoProp.avAutoCadFontHScale), bBold, bItalic, bUnderline, bStrike, dAngle, iColor(1), iLayer(1), sLayers, dElev(1), dHeight(1), sKey)
							pShowPanel(TextProperties1)
							Exit Sub
						End If
					Case Cyrazo.CyrazoItemType.Block_i
						BlockProperties1.SetHandle(h(1))
						BlockProperties1.SetProps(c, p(1), p(2), p(3), sKey)
						pShowPanel(BlockProperties1)
						Exit Sub
				End Select
			End If
		End If

		Dim bPoints, bTexts, bShapes, bPolylines, bEllipses, bLines As Boolean
		For i = 1 To n
			Select Case iType(i)
				Case Cyrazo.CyrazoItemType.Point_i
					bPoints = True
				Case Cyrazo.CyrazoItemType.Text_i
					bTexts = True
				Case Cyrazo.CyrazoItemType.Shape_i
					bShapes = True
				Case Cyrazo.CyrazoItemType.Polyline_i
					bPolylines = True
				Case Cyrazo.CyrazoItemType.Ellipse_i
					bEllipses = True
				Case Cyrazo.CyrazoItemType.Line_i
					bLines = True
			End Select
		Next i
		CommonProperties1.SetHandle(h)
		CommonProperties1.SetProps(c, iWidth(1), iStyle(1), iColor(1), iLayer(1), sLayers, dElev(1), dHeight(1), c.GetShapezOrder(h(1)), bPoints, bTexts, bShapes, bPolylines, bEllipses, bLines, False)
		pShowPanel(CommonProperties1)
	End Sub

	''' <summary>
	''' Applies a panel's values to one item: colour, width, style, layer and 3D values, its key,
	''' and a move of the item by the change of its position. Its writes go in as one recording,
	''' which continues the caller's undo step (the caller raises ContinueUndo after the first write
	''' of its edit), so that one Undo takes back the whole edit.
	''' </summary>
	Private Sub pSetItem(ByVal lHandle As Integer, ByVal iColor As Short, ByVal iWidth As Short, ByVal iStyle As Short, ByVal iLayer As Short, ByVal dElev As Single, ByVal dHeight As Single, ByVal sKey As String, ByVal bPointStyle As Boolean, ByVal dx As Single, ByVal dy As Single)
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim c As Cyrazo.cCyrazo = oChild.cCyrazo1
		Dim h(1) As Integer
		h(1) = lHandle
		c.UndoRecorderOn = True
		c.ChangeColor(h, iColor)
		If iWidth > 0 Then c.ChangeWidth(h, iWidth)
		If bPointStyle Then
			c.ChangePointStyle(h, iStyle)
		ElseIf iStyle >= 0 Then
			c.ChangeLineStyle(h, iStyle)
		End If
		c.ChangeLayer(h, iLayer)
		c.ChangeElevation3D(h, dElev)
		c.ChangeHeight3D(h, dHeight)
		If dx <> 0 Or dy <> 0 Then c.MoveItems(h, dx, dy)
		c.UndoRecorderOn = False
		c.SetHandleKey(h(1), sKey)
	End Sub

	''' <summary>
	''' Writes new coordinates of one item back through the drawing's item data.
	''' </summary>
	Private Sub pSetCoordinates(ByVal lHandle As Integer, ByVal p() As Single)
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim h(1) As Integer
		Dim iType() As Cyrazo.CyrazoItemType
		Dim vProps(), vData() As Object
		h(1) = lHandle
		With oChild.cCyrazo1
			If .GetProperties(h, iType, vProps, vData) Then
				vData(1) = p
				.SetProperties(h, iType, vProps, vData)
			End If
		End With
	End Sub

	''' <summary>
	''' Selects the item the drawing wrote last (LastHandle), so that the panel goes on showing an
	''' item written again (moved, turned or set) under a new handle; its handle.
	''' </summary>
	Private Function pSelectLast() As Integer
		Dim c As Cyrazo.cCyrazo = pActiveChild().cCyrazo1
		pSelectLast = c.LastHandle
		c.SelectItems(New Integer() {0, pSelectLast})
	End Function

	''' <summary>
	''' The data of one item as the drawing hands it (GetProperties).
	''' </summary>
	Private Function pGetData(ByVal lHandle As Integer) As Single()
		Dim iType() As Cyrazo.CyrazoItemType
		Dim vProps(), vData() As Object
		If pActiveChild().cCyrazo1.GetProperties(New Integer() {0, lHandle}, iType, vProps, vData) Then Return vData(1)
		Return Nothing
	End Function

	Private Sub LineProperties1_SetLine(ByVal Sender As Object, ByVal e As Object) Handles LineProperties1.SetLine
		Dim p() As Single = {0, e.x1, e.y1, e.z1, e.x2, e.y2, e.z2}
		' One undo step: the writes after the first continue its record (ContinueUndo).
		pSetCoordinates(e.lHandle, p) : pActiveChild().cCyrazo1.ContinueUndo = True
		pSetItem(pActiveChild().cCyrazo1.LastHandle, e.iColor, e.iWidth, e.iStyle, e.iLayer, e.dElevation, e.dHeight, e.sKey, False, 0, 0)
		pActiveChild().cCyrazo1.ContinueUndo = False
		pSelectLast() : pShowProperties()
	End Sub

	Private Sub ArcProperties1_SetArc(ByVal Sender As Object, ByVal e As Object) Handles ArcProperties1.SetArc
		Dim c As Cyrazo.cCyrazo = pActiveChild().cCyrazo1
		' One undo step: the writes after the first continue its record (ContinueUndo).
		c.DeleteItems(New Integer() {0, e.lHandle}) : c.ContinueUndo = True
		ArcProperties1.SetHandle(c.Add_Arc(e.x1, e.y1, e.z1, e.x2, e.y2, e.z2, e.xc, e.yc, e.zc))
		pSetItem(c.LastHandle, e.iColor, e.iWidth, e.iStyle, e.iLayer, e.dElevation, e.dHeight, e.sKey, False, 0, 0)
		c.ContinueUndo = False
	End Sub

	Private Sub EllipseProperties1_SetEllipse(ByVal Sender As Object, ByVal e As Object) Handles EllipseProperties1.SetEllipse
		Dim c As Cyrazo.cCyrazo = pActiveChild().cCyrazo1
		' One undo step: the writes after the first continue its record (ContinueUndo).
		c.DeleteItems(New Integer() {0, e.lHandle}) : c.ContinueUndo = True
		' Its axes turned by the angle about its centre: the ellipse's matrix, at 19 to 27 of its data.
		Dim p() As Single = pGetData(c.Add_Ellipse(e.xc, e.yc, e.zc, e.a, e.b)), m(3, 3) As Single
		Call New Cyrazo.avMath.cCyrazoMath().Rot2dMat(e.angle, e.xc, e.yc, 0, m)
		For i As Integer = 0 To 8 : p(19 + i) = m(1 + i \ 3, 1 + i Mod 3) : Next
		pSetCoordinates(c.LastHandle, p)
		pSetItem(c.LastHandle, e.iColor, e.iWidth, e.iStyle, e.iLayer, e.dElevation, e.dHeight, e.sKey, False, 0, 0)
		c.ContinueUndo = False
		pShowProperties()
	End Sub

	Private Sub PolylineProperties1_SetPolyline(ByVal Sender As Object, ByVal e As Object) Handles PolylineProperties1.SetPolyline
		' The vertices as the item's data: six values a segment, or three a vertex for a shape.
		Dim i As Integer, p(6 * UBound(e.X) - 6) As Single
		For i = 1 To UBound(e.X) - 1
			p(6 * i - 5) = e.X(i) : p(6 * i - 4) = e.y(i) : p(6 * i - 3) = e.z(i)
			p(6 * i - 2) = e.X(i + 1) : p(6 * i - 1) = e.y(i + 1) : p(6 * i) = e.z(i + 1)
		Next i
		If e.bIsShape Then Call New Cyrazo.avMath.cCyrazoMath().SetCyrazoShapeVertices(e.X, e.y, e.z, p)
		' One undo step: the writes after the first continue its record (ContinueUndo).
		pSetCoordinates(e.lHandle, p) : pActiveChild().cCyrazo1.ContinueUndo = True
		Dim lHandle As Integer = pActiveChild().cCyrazo1.LastHandle
		PolylineProperties1.SetHandle(lHandle)
		pSetItem(lHandle, e.iColor, e.iWidth, e.iStyle, e.iLayer, e.dElevation, e.dHeight, e.sKey, False, 0, 0)
		If e.bIsShape Then
			pActiveChild().cCyrazo1.ChangeShapeFill(lHandle, e.Fill_iType, e.Fill_lHatchIndex, e.Fill_iInForeColor, e.Fill_iInBackColor, e.Fill_sPattern, e.lZOrder, e.Fill_lFlags)
		End If
		pActiveChild().cCyrazo1.ContinueUndo = False
	End Sub

	Private Sub PointProperties1_SetPoint(ByVal Sender As Object, ByVal e As Object) Handles PointProperties1.SetPoint
		Dim p() As Single = {0, e.X, e.y, e.z, e.X, e.y, e.z}
		' One undo step: the writes after the first continue its record (ContinueUndo).
		pSetCoordinates(e.lHandle, p) : pActiveChild().cCyrazo1.ContinueUndo = True
		pSetItem(pActiveChild().cCyrazo1.LastHandle, e.iColor, e.iWidth, e.iStyle, e.iLayer, e.dElevation, e.dHeight, e.sKey, True, 0, 0)
		pActiveChild().cCyrazo1.ContinueUndo = False
		pSelectLast() : pShowProperties()
	End Sub

	Private Sub TextProperties1_SetText(ByVal Sender As Object, ByVal e As Object) Handles TextProperties1.SetText
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		' One undo step: the font goes first, as it always writes the text again (a delete and an
		' add), so the edit's first record is a normal one; the writes after it continue that record
		' (ContinueUndo, which ChangeTextFontNumber lowers after its own write).
		Dim lHandle As Integer = oChild.ChangeTextFontNumber(e.lHandle, e.iFontIndex)
		oChild.cCyrazo1.ContinueUndo = True
		Dim x, y, w, dTextHeight, dAngle As Single
		oChild.cCyrazo1.GetTextGeometry(lHandle, x, y, w, dTextHeight, dAngle, 0)
		pSetItem(lHandle, e.iColor, 0, -1, e.iLayer, e.dElevation, e.dHeight, e.sKey, False, e.X - m_PropX, e.y - m_PropY)
		If e.X <> m_PropX Or e.y <> m_PropY Then lHandle = pSelectLast()
		m_PropX = e.X : m_PropY = e.y
		If e.angle <> CSng(System.Math.Round(dAngle, 6)) Then oChild.cCyrazo1.RotateItems(New Integer() {0, lHandle}, e.X, e.y, e.angle - dAngle) : lHandle = pSelectLast()
		' Its Z at 15 of its data.
		Dim p() As Single = pGetData(lHandle)
		If p(15) <> e.z Then p(15) = e.z : pSetCoordinates(lHandle, p) : lHandle = pSelectLast()
		lHandle = oChild.cCyrazo1.ChangeText(lHandle, e.sText, e.bBold, e.bItalic, e.bUnderline, e.bStrikeout, oChild.cCyrazo1.FontCharset)
		If lHandle <> 0 Then oChild.ChangeTextHeight(lHandle, e.dFontScale) : oChild.cCyrazo1.SetHandleKey(pSelectLast(), e.sKey) : pShowProperties()
		oChild.cCyrazo1.ContinueUndo = False
	End Sub

	Private Sub BlockProperties1_SetBlock(ByVal Sender As Object, ByVal e As Object) Handles BlockProperties1.SetBlock
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim p() As Single = {0, e.X, e.y, e.z}
		pSetCoordinates(e.lHandle, p)
		oChild.cCyrazo1.SetHandleKey(oChild.cCyrazo1.LastHandle, e.sKey)
		pSelectLast()
	End Sub

	Private Sub CommonProperties1_SetElements(ByVal Sender As Object, ByVal e As Object) Handles CommonProperties1.SetElements
		Dim oChild As frmCyrazo = pActiveChild()
		If oChild Is Nothing Then Exit Sub
		Dim c As Cyrazo.cCyrazo = oChild.cCyrazo1
		Dim h() As Integer = e.lHandles
		Dim i As Integer
		c.UndoRecorderOn = True
		If e.bColorChanged Then c.ChangeColor(h, e.iColor) : c.ContinueUndo = True
		If e.bWidthChanged Then c.ChangeWidth(h, e.iWidth) : c.ContinueUndo = True
		If e.bStyleChanged Then
			If e.bOnlyPoints Then c.ChangePointStyle(h, e.iStyle) Else c.ChangeLineStyle(h, e.iStyle)
			c.ContinueUndo = True
		End If
		If e.bLayerChanged Then c.ChangeLayer(h, e.iLayer) : c.ContinueUndo = True
		If e.b3DElevationChanged Then c.ChangeElevation3D(h, e.d3Elevation) : c.ContinueUndo = True
		If e.b3DHeightChanged Then c.ChangeHeight3D(h, e.d3Height) : c.ContinueUndo = True
		If e.bZOrderChanged Then
			For i = 1 To UBound(h)
				c.ChangeShapezOrder(h(i), e.lZOrder)
			Next i
		End If
		c.ContinueUndo = False
		c.UndoRecorderOn = False
	End Sub

	Private Sub FillPanels_LoadFrmFill(ByVal Sender As Object, ByVal e As System.EventArgs) Handles EllipseProperties1.LoadFrmFill, PolylineProperties1.LoadFrmFill, CommonProperties1.LoadFrmFill
		pShapeFill()
	End Sub
#End Region
End Class

' Hosts a drawing control (cCyrazo1) as a child window of an MDI parent, and turns typed command
' names into actions on that control. Maximize requests are intercepted so that the window fills
' only the space left by the parent's toolbar or ribbon, properties panel, prompt panel and
' splitters. The saved normal bounds in m_oldBounds and the state in winState let repeated
' maximize requests toggle between the saved bounds and the computed full size. Initialize must
' run before ExecCommand, because it stores the prompt, calls pLoadCommands and takes the first
' saved bounds.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Friend Class frmCyrazo
	Inherits System.Windows.Forms.Form
	
	' local variable(s) to hold property value(s)
	Private WithEvents m_cMenu As ContextMenuStrip

	Private WithEvents _NativeWindowListener As WindowsFormNativeWindowListener
	
	''' <summary>
	''' Each request is handled here instead of by Windows. From Maximized the window goes back to
	''' m_oldBounds, so the request acts as a toggle. From Normal the current bounds are saved
	''' first. From Minimized no bounds are saved, so a later toggle returns to the bounds saved
	''' before the window was minimized.
	''' </summary>
	Private Sub NativeWindowListener_WindowMaximizing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _NativeWindowListener.WindowMaximizing
		e.Cancel = True
		
		Select Case winState
			Case windowStateEnum.Maximized
				Call SetBounds(m_oldBounds.X, m_oldBounds.Y, m_oldBounds.Width, m_oldBounds.Height)
				winState = windowStateEnum.Normal
			Case windowStateEnum.Minimized
				Call maximizeMe()
				RaiseEvent _NativeWindowListener_WindowMaximized(sender, e)
			Case windowStateEnum.Normal
				m_oldBounds = bounds
				Call maximizeMe()
		End Select
	End Sub
	
	''' <summary>
	''' Recording Minimized sends the next maximize request to the branch that leaves m_oldBounds
	''' unchanged, so the minimized size is never saved as the normal size.
	''' </summary>
	Private Sub _NativeWindowListener_WindowMinimized(ByVal sender As System.Object, ByVal e As WindowStateChangedEventArgs) Handles _NativeWindowListener.WindowMinimized
		winState = windowStateEnum.Minimized
	End Sub
	
	''' <summary>
	''' winState is not changed here, so after a restore it still reads Minimized until the next
	''' maximize request.
	''' </summary>
	Private Sub _NativeWindowListener_WindowRestored(ByVal sender As System.Object, ByVal e As WindowStateChangedEventArgs) Handles _NativeWindowListener.WindowRestored
	End Sub
	
	''' <summary>
	''' Sizes the window to the parent's free client area, starting from a toolbar height in twips
	''' converted to pixels by dividing by TwipsPerPixelY.
	''' </summary>
	Public Sub maximizeMe()
		Dim ToolBarHeigth As Integer
		Dim ToolBarWidthProp As Integer
		Dim ToolBarHeigthProp As Integer
		
		' When g_OS is "13" or "12", the height depends on whether the parent's ribbon is
		' minimized. For example, at 15 twips per pixel, 2205 twips becomes 147 pixels.
		If g_OS = CStr(13) OrElse g_OS = CStr(12) Then
			If Not CType(Me.MdiParent, MDIFormMain)._ribbon.Minimized Then
				ToolBarHeigth = 2205 / VB6.TwipsPerPixelY()
			Else
				' At 15 twips per pixel a fixed 53 is used rather than 810 / 15 = 54.
				If VB6.TwipsPerPixelY() = 15 Then
					ToolBarHeigth = 53
				Else
					ToolBarHeigth = 810 / VB6.TwipsPerPixelY()
				End If
			End If
		Else
			' For any other g_OS the height is 375 twips, which is 25 pixels at 15 twips per
			' pixel.
			ToolBarHeigth = 375 / VB6.TwipsPerPixelY()
		End If
		
		' The properties panel width is subtracted only when g_DisplayProperties is "1", and the
		' prompt panel height only when g_DisplayCommandLine is "1". Both splitters are always
		' subtracted. Flag values other than "1" or "0" fall into the last branch and are treated
		' as both hidden. The margin is 5 pixels at 15 twips per pixel; otherwise it is 60 twips
		' for width and 15 twips for height, converted.
		If g_DisplayProperties = "1" And g_DisplayCommandLine = "1" Then
			If VB6.TwipsPerPixelY() = 15 Then
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).pnlProperties.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 5
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - CType(Me.MdiParent, MDIFormMain).pnlPrompt.DisplayRectangle.Height - 5
			Else
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).pnlProperties.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 60 / VB6.TwipsPerPixelY()
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - CType(Me.MdiParent, MDIFormMain).pnlPrompt.DisplayRectangle.Height - 15 / VB6.TwipsPerPixelY()
			End If
		ElseIf g_DisplayProperties = "1" And g_DisplayCommandLine = "0" Then
			If VB6.TwipsPerPixelY() = 15 Then
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).pnlProperties.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 5
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - 5
			Else
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).pnlProperties.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 60 / VB6.TwipsPerPixelY()
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - 15 / VB6.TwipsPerPixelY()
			End If
		ElseIf g_DisplayProperties = "0" And g_DisplayCommandLine = "1" Then
			If VB6.TwipsPerPixelY() = 15 Then
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 5
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - CType(Me.MdiParent, MDIFormMain).pnlPrompt.DisplayRectangle.Height - 5
			Else
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 60 / VB6.TwipsPerPixelY()
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - CType(Me.MdiParent, MDIFormMain).pnlPrompt.DisplayRectangle.Height - 15 / VB6.TwipsPerPixelY()
			End If
		Else
			If VB6.TwipsPerPixelY() = 15 Then
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 5
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - 5
			Else
				ToolBarWidthProp = Me.MdiParent.DisplayRectangle.Width - CType(Me.MdiParent, MDIFormMain).Splitter2.Width - 60 / VB6.TwipsPerPixelY()
				ToolBarHeigthProp = Me.MdiParent.DisplayRectangle.Height - ToolBarHeigth - CType(Me.MdiParent, MDIFormMain).Splitter1.Height - 15 / VB6.TwipsPerPixelY()
			End If
		End If
		
		' Places the window at the top-left of the MDI client area.
		Call SetBounds(0, 0, ToolBarWidthProp, ToolBarHeigthProp)
		
		winState = windowStateEnum.Maximized
	End Sub
	
	''' <summary>
	''' The saved RestoreBounds give the first maximize-toggle a size to return to.
	''' </summary>
	Public Sub Initialize(ByRef frmParentMDI As MDIFormMain, ByRef oPrompt As Prompt)
		
		m_frmParentMDI = frmParentMDI
		m_oPrompt = oPrompt
		m_lPenColor = &HFFFFFF
		
		Call pLoadCommands()
		m_oldBounds = RestoreBounds
	End Sub
	
	''' <summary>
	''' Same as the other overload, but m_frmParentMDI is left unset.
	''' </summary>
	Public Sub Initialize(ByRef oPrompt As Prompt)
		
		m_oPrompt = oPrompt
		m_lPenColor = &HFFFFFF
		
		Call pLoadCommands()
		m_oldBounds = RestoreBounds
	End Sub
	
	
	Property PromptHist() As String
		Get
			PromptHist = m_sPromptHist
		End Get
		Set(ByVal Value As String)
			m_sPromptHist = Value
		End Set
	End Property
	
	Property PromptLastCommand() As String
		Get
			PromptLastCommand = m_sPromptLastCommand
		End Get
		Set(ByVal Value As String)
			m_sPromptLastCommand = Value
		End Set
	End Property
	
	Property PenColor() As Integer
		Get
			PenColor = m_lPenColor
		End Get
		Set(ByVal Value As Integer)
			m_lPenColor = Value
		End Set
	End Property
	
	''' <summary>
	''' Matches command names without regard to case. Some names get dedicated handling; the rest
	''' are looked up in m_oCol by their upper-case name.
	''' </summary>
	Public Function ExecCommand(ByRef sCommand As String) As Boolean
		
		On Error GoTo MyError
		
		Dim sMsg As String
		
		
		If sCommand <> "" Then
			Select Case UCase(sCommand)
				
				' These commands first reinitialise the control's language, then continue through
				' the second Select and reach Case Else for their m_oCol lookup.
				Case "POLYGON", "MEASURE", "DIM", "ANG", "AREA", "OFFSET"
					Call InitCyrazoLanguage(cCyrazo1)
			End Select
			
			Select Case UCase(sCommand)
				
				Case "BLOCK"
					' Makes sure the blocks folder exists, creating it under the documents folder
					' if needed, before pointing the control at it.
					If Not IsDirectory(g_BlocksDir) Then
						sMsg = CyrazoDocumentsDir()
						g_BlocksDir = sMsg & "Blocks\"
						Call MakeDirectory(g_BlocksDir)
					End If
					cCyrazo1.DirsSet("", "", g_BlocksDir, "")
					Call CyrazoCommand(m_oCol.Item(UCase(sCommand)))
				Case "PRINT"
					If g_DemoMode Then
						MsgBox(g_oTranslator.GetText("NOT_WORKING_IN_DEMOMODE"), MsgBoxStyle.Information, Nothing)
					Else
						' When g_PrintPrinterPixelWidth is 1, printing uses the preview format
						' with the pen width taken from g_PrinterPixelWidth.
						If Val(g_PrintPrinterPixelWidth) = 1 Then
							cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.PREVIEW_FORMAT, True)
							cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.PEN_WIDTH, CSng(Val(g_PrinterPixelWidth)))
						Else
							cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.PREVIEW_FORMAT, False)
						End If
						cCyrazo1.Command = Cyrazo.CyrazoCommand.PRINT
					End If
				Case "MAGNIFY"
					cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.ZOOM_AREA, 1.5!)
					cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.ZOOM_TYPE, 1)
					cCyrazo1.Command = Cyrazo.CyrazoCommand.ZOOM_AREA
				Case "3D"
					Stop
				Case "OPEN", "LOAD"
					' After a successful open, the activation handler is run again and status
					' panels 2 and 3 are cleared.
					If OpenFile() Then
						Call frmCyrazo_Activated(Me, New System.EventArgs)
						StatusBar1.Panels(2).Text = ""
						StatusBar1.Panels(3).Text = ""
					End If
				Case "SAVE"
					Call SaveDrawing()
				Case "HELP"
					Call ShowHelp(Me.Handle.ToInt32, "")
				Case "COPY_CYRAZO"
					Call pCopyCYRAZO()
				Case "CUT_CYRAZO"
					Call pCutCYRAZO()
				Case "PASTE_CYRAZO"
					Call pPasteCYRAZO()
				Case "ZOOM_IN"
					Call cCyrazo1.ZoomIn()
				Case "ZOOM_OUT"
					Call cCyrazo1.ZoomOut()
				Case "CHANGE_SHAPE"
					Call pChangeShape()
				Case "SHAPE"
					Call pShape()
				Case "GRID_ON"
					Call CyrazoCommand(Cyrazo.CyrazoCommand.GRID)
				Case "SNAP_ON"
					Call CyrazoCommand(Cyrazo.CyrazoCommand.SNAP)
				Case "SNAP_OFF"
					cCyrazo1.SetCyrazoProperty(Cyrazo.CyrazoProp.SNAP_USE, False)
				Case "DXF_OUT"
					Call ExportToFile("DXF")
				Case "PLT_OUT"
					Call ExportToFile("PLT")
				Case "PIC_OUT"
					Call ExportToFile("PIC")
				Case "BMP_OUT"
					Call ExportToFile("BMP")
				Case "DXF_IN"
					Call ImportFromFile("DXF")
				Case Else
					' If the name has no key in m_oCol, Item raises an error that goes to MyError.
					If Not m_oCol Is Nothing Then
						If m_oCol.Count > 0 Then
							Call CyrazoCommand(m_oCol.Item(UCase(sCommand)))
						End If
					End If
			End Select
		End If
		' Also reached after an error, because the handler resumes at the next statement, so
		' callers get True even when a command failed.
		ExecCommand = True
		Exit Function
		
MyError: 
		' Shows the error, resets the control to no active command, and continues after the
		' failing statement.
		If Err.Number Then
			MsgBox(Err.Description, MsgBoxStyle.Critical, Nothing)
			Call CyrazoCommand(Cyrazo.CyrazoCommand.NONE)
			Err.Clear()
			Resume Next
		End If
	End Function
End Class

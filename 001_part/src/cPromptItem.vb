Option Strict Off
Option Explicit On

''' <summary>
''' Connects the Prompt control to the main window and the active drawing. It forwards key presses
''' and turns each returned line into a command, a point or a rotation. The keyword table it reads
''' is global and is filled by pLoadCYRAZOCommands during Initialize.
''' </summary>
Friend Class cPromptItem

    Private WithEvents m_oPrompt As Prompt
    Private m_MDIForm As MDIFormMain
    Private m_pic As System.Windows.Forms.Panel
    Private m_align As SplitAlign
    Private m_sUnknown As String

    Private Sub Class_Terminate_Renamed()

        m_pic = Nothing
        m_oPrompt = Nothing
        m_MDIForm = Nothing

    End Sub

    '-----------------------------------------------------------------------------------
    'PURPOSE: Initialize class variables
    '
    'IN:    sPrefix - Prompt's line prefix (usually the AutoCAD commands prompt prefix)
    '       sUnknown - Confirmation text of unknown commands
    '       align - Text Alignment on the command line
    '       oPrompt- Command prompt object
    '
    'OUT:   (none)
    '
    'MOD:   (none)
    '
    'NOTES: This subroutine begins this class
    '-----------------------------------------------------------------------------------
    Public Sub Initialize(ByRef MDIFrm As System.Windows.Forms.Form, ByRef oPrompt As Prompt, ByRef pnlPrompt As System.Windows.Forms.Panel, ByRef sPrefix As String, ByRef sUnknown As String, ByRef align As SplitAlign)

        'Set the MDI Form object (frmMDIMain form)

        m_MDIForm = MDIFrm

        'Set a reference to the Prompt object

        m_oPrompt = oPrompt

        'Set a reference to the Panel object
        ' (usually the Cyrazo command bar)

        m_pic = pnlPrompt

        'Set the confirmation text of unknown commands

        m_sUnknown = sUnknown

        'Set the text alignment of the command prompt line
        '1) Upper
        '2) Center
        '3) Down

        m_align = align

        'Set the eplit line prefix (usually the commands prompt from main options, e.g. '> _ <')

        m_oPrompt.Prefix = sPrefix

        'Load CYRAZO commands & correspong IDs

        pLoadCYRAZOCommands(g_sCyrazoCommandFile)

    End Sub
    '-----------------------------------------------------------------------------------
    'PURPOSE: Trap KeyPress of the Prompt object
    '
    'IN:    Sender - The Prompt object
    '       Str - The key pressed
    '
    'OUT:   (none)
    '
    'MOD:   (none)
    '
    'NOTES: The form's active child must be the Cyrazo Dialog (frmCyrazo)
    '-----------------------------------------------------------------------------------
    Private Sub m_oPrompt_KeyPress(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles m_oPrompt.KeyPress
        'If the active child form exists then send the key press

        If m_MDIForm.ActiveMdiChild Is Nothing = False Then
            'If the ESC key was pressed then cancel the execution
            If Asc(e.KeyChar) = 27 Then
                ' Escape (code 27) is not forwarded to the prompt; it cancels the running drawing
                ' command instead. This assumes the active MDI child is a frmCyrazo.
                CType(m_MDIForm.ActiveMdiChild, frmCyrazo).CyrazoCommand(Cyrazo.CyrazoCommand.AVX_CANCEL)
            Else
                ' Every other key goes back into the prompt as a character code. No key reaches
                ' the prompt while no child window is open.
                Dim arg As Short = LibMath.Asc(e.KeyChar)
                'If not ESC then process the key
                Dim ea As New Prompt.KeyPressEventArgs(arg)
                m_oPrompt.KeyPressPrompt(ea)
            End If
        End If
    End Sub
    '-----------------------------------------------------------------------------------
    'PURPOSE: Trap ReturnLine of the Prompt object
    '
    'IN:    Sender - The Prompt object
    '       oData - Custom object to send data to the active Cyrazo Command dialog
    '               This object represents the processed info from the given line
    '
    'OUT:   (none)
    '
    'MOD:   (none)
    '
    'NOTES: When the return key is pressed on the Cyrazo Command bar this subroutine acts
    '
    '-----------------------------------------------------------------------------------
    Private Sub m_oPrompt_ReturnLine(ByVal Sender As Object, ByVal e As Prompt.ReturnLineEventArgs) Handles m_oPrompt.ReturnLine
        ' Input is handled in this order: a blank line repeats the last command, then the fixed
        ' keywords, then the loaded command table, and last a coordinate or rotation entry. Input
        ' that none of them accepts ends at UnknownCommand and prints m_sUnknown.
        Dim oCyrazo As Cyrazo.cCyrazo
        Dim l As Integer
        Dim sToken() As String
        Dim lNumToken As Integer
        Dim sDelimeter As String
        Dim x1, y1, z1 As Single
        Dim mathVect As Cyrazo.avMath.cCyrazoMath
        Dim sl, l_y As Single
        Dim y2, x2 As Single
        Dim lToken As Integer

        '*****************************
        'When the prompt is loading do not process the input
        '*****************************

        If g_bPrompt Then Exit Sub

        '*****************************
        'Trim any spaces
        '*****************************

        e.sCmd = Trim(e.sCmd)

        ' The line was trimmed above, so a line of only spaces also repeats the previous command.
        If e.sCmd = "" Then

            'If the input is empty the copy the previous one

            If Not m_oPrompt Is Nothing Then
                m_oPrompt.Command = m_oPrompt.LastCommand
            End If

        Else

            '*****************************
            ' Converts all input to UPPERCASE Text
            '*****************************

            e.sCmd = UCase(e.sCmd)

            ' Upper-casing first lets "load" in any case become OPEN. The rewrite must stay before
            ' the Select so the alias is matched the same way as OPEN.
            If e.sCmd = "LOAD" Then e.sCmd = "OPEN"

            Select Case e.sCmd

                ' FREEZE and THAW do not act on their own; they only open the layers manager.
                Case "LAYERS_MANAGER", "FREEZE", "THAW"

                    m_MDIForm.pExecCommand("LAYERS_MANAGER") 'Open the layers manager

                Case "TAKE_PHOTO"

                    m_MDIForm.pExecCommand(e.sCmd) 'Execute a direct CYRAZO command

                Case "SELECTADD", "SELECTSUB"

                    m_MDIForm.pExecCommand(e.sCmd) 'Execute a direct CYRAZO command

                ' EXIT and HELP send keystrokes (Alt+F4, F1) to whichever window has focus, rather
                ' than calling the main window directly.
                Case "EXIT"

                    System.Windows.Forms.SendKeys.Send("%{F4}")

                Case "HELP"

                    System.Windows.Forms.SendKeys.Send("{F1}")

                Case "SETUP"
                    '*****************************
                    'Setup the form parameters
                    '*****************************
                    m_MDIForm.pGeneralOptions()

                Case "SET"
                    '*****************************
                    'Change the object properties
                    '*****************************
                    m_MDIForm.pOptions()
                    '*****************************
                    'Add text
                    '*****************************
                Case "TEXT"
                    m_MDIForm.pAddText()

                Case "CHANGE_COLOR"
                    '*****************************
                    'Change entity property (COLOR)
                    '*****************************
                    m_MDIForm.pChange("COLOR")

                Case "CHANGE_LAYER"
                    '*****************************
                    'Change entity property (LAYER)
                    '*****************************
                    m_MDIForm.pChange("LAYER")

                Case "CHANGE_WIDTH"
                    '*****************************
                    'Change entity property (PENWIDTH)
                    '*****************************
                    m_MDIForm.pChange("PENWIDTH")
                Case "CHANGE_LTYPE"
                    '*****************************
                    'Change entity property (LINETYPE)
                    '*****************************
                    m_MDIForm.pChange("LINETYPE")
                Case "CHANGE_PTYPE"
                    '*****************************
                    'Change entity property (POINTTYPE)
                    '*****************************
                    m_MDIForm.pChange("POINTTYPE")

                Case "CHANGE_FONT"
                    '*****************************
                    'Change text property (FONT)
                    '*****************************
                    m_MDIForm.pChange("FONT")
                Case "CHANGE_TEXT"
                    '*****************************
                    'Change text property (TEXT)
                    '*****************************
                    m_MDIForm.pChange("TEXT")
                Case "CHANGE_3DELEVATION"
                    '*****************************
                    'Change entity property (3D ELEVATION)
                    '*****************************
                    m_MDIForm.pChange("3DELEVATION")
                Case "CHANGE_3DHEIGHT"
                    '*****************************
                    'Change entity property (3D HEIGHT)
                    '*****************************
                    m_MDIForm.pChange("3DHEIGHT")
                Case "HATCH"
                    m_MDIForm.pHatch()
                Case "DXF_OUT"
                    '*****************************
                    'Export to DXF file
                    '*****************************
                    If m_MDIForm.ActiveMdiChild Is Nothing = False Then
                        ' The export and import keywords do nothing without an open drawing, and
                        ' no unknown-command message is printed in that case.
                        CType(m_MDIForm.ActiveMdiChild, frmCyrazo).ExportToFile("DXF")
                    End If
                Case "PLT_OUT"
                    If m_MDIForm.ActiveMdiChild Is Nothing = False Then
                        CType(m_MDIForm.ActiveMdiChild, frmCyrazo).ExportToFile("PLT")
                    End If
                Case "PIC_OUT"
                    If m_MDIForm.ActiveMdiChild Is Nothing = False Then
                        CType(m_MDIForm.ActiveMdiChild, frmCyrazo).ExportToFile("PIC")
                    End If
                Case "BMP_OUT"
                    If m_MDIForm.ActiveMdiChild Is Nothing = False Then
                        CType(m_MDIForm.ActiveMdiChild, frmCyrazo).ExportToFile("BMP")
                    End If
                Case "DXF_IN"
                    '*****************************
                    'Import DXF file
                    '*****************************
                    If m_MDIForm.ActiveMdiChild Is Nothing = False Then
                        CType(m_MDIForm.ActiveMdiChild, frmCyrazo).ImportFromFile("DXF")
                    End If
                Case "ARRAY"
                    '*****************************
                    'Display the array dialog
                    '*****************************
                    If m_MDIForm.ActiveMdiChild Is Nothing = False Then
                        CType(m_MDIForm.ActiveMdiChild, frmCyrazo).pArray()
                    End If
                Case "LIST"
                    '*****************************
                    'Display info about a selected entity
                    '*****************************
                    If Not (m_MDIForm.ActiveMdiChild Is Nothing) Then
                        ' Both lines are cleared before pList, so a blank pList result leaves
                        ' nothing for an empty line to repeat.
                        m_oPrompt.Command = ""
                        m_oPrompt.LastCommand = ""
                        Dim sRet As String = m_MDIForm.pList()
                        If Not sRet = "" Then
                            m_oPrompt.Command = sRet
                            ' A non-empty pList result is placed in the prompt and an Enter key
                            ' (code 13) is simulated, so the prompt handles it as a typed line.
                            Dim arg As Short = 13
                            Dim ea As New Prompt.KeyPressEventArgs(arg)
                            m_oPrompt.KeyPressPrompt(ea)
                        End If
                    End If
                Case Else
                    ' The table is 1-based up to g_lMaxCommands; index 0 is never filled.
                    For l = 1 To g_lMaxCommands
                        If e.sCmd = g_CYRAZOCommandCaption(l) Then
                            ' IDs above 1000 run through the main window and need no open drawing.
                            ' Other IDs need an active child; this includes add-on IDs, since Val
                            ' of "ADD_ON..." is 0. Without an active child the search goes on with
                            ' later entries.
                            If Val(g_CYRAZOCommandID(l)) > 1000 Then
                                m_MDIForm.pExecCommand(GetAVAXCADCommnad(Val(g_CYRAZOCommandID(l))))
                                Exit Sub
                            ElseIf Not m_MDIForm.ActiveMdiChild Is Nothing Then

                                If InStr(g_CYRAZOCommandID(l), Chr(0)) Then
                                    If InStr(g_CYRAZOCommandID(l), "ADD_ON" & Chr(0)) = 1 Then    'Usar Option Compare Binary! por defecto es Binary igua que VB2015
                                        If GetToken(g_CYRAZOCommandID(l), sToken, Chr(0)) = 2 Then
                                            If GetAddOnStatus(sToken(2)) = "1" Then
                                                m_MDIForm.pExecCommand(g_CYRAZOCommandID(l))
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If

                                CType(m_MDIForm.ActiveMdiChild, frmCyrazo).CyrazoCommand(CInt(Val(g_CYRAZOCommandID(l))))
                                Exit Sub
                            End If
                        End If
                    Next l
                    ' No keyword matched, so the line is read as a point or a rotation. From here
                    ' on an open frmCyrazo drawing is assumed.
                    oCyrazo = CType(m_MDIForm.ActiveMdiChild, frmCyrazo).cCyrazo1

                    '*****************************
                    'Check if the line start exist
                    '*****************************

                    sDelimeter = ","
                    Dim b1 As Short, b2 As Short
                    'Llamado manual a la nueva funcion
                    If (oCyrazo.GetCyrazoStatus(0, 0, 0, 0, 0, 0, 0, b1, 0, 0, 0, 0, 0, 0, 0, b2) = True) Then
                        If b1 Or b2 Then
                            '*****************************
                            'now that I've checked the line start
                            'let's find the current position
                            '*****************************
                            '
                            Dim bTemp As Boolean
                            ' The start point is read before parsing because @, # and plain
                            ' entries all start from it. bTemp keeps the call's result, which
                            ' later picks between a polar point and a rotation. Throughout, the
                            ' first typed value goes to y1 and the second to x1, the same order
                            ' SetCoordinate takes.
                            bTemp = oCyrazo.GetLineStartPoint(y1, x1, z1)
                            If Mid(e.sCmd, 1, 1) = "@" Then

                                '*****************************
                                'Now if the first char is "@" & there is no second "." then
                                '*****************************

                                lNumToken = GetToken(Right(e.sCmd, Len(e.sCmd) - 1), sToken, sDelimeter)
                                ' Relative entry adds each field to the start point. Example:
                                ' start y1 = 2, x1 = 3 and "@10,5" give 12 and 8. An empty field
                                ' skips the numeric check and Val gives 0, so that coordinate is
                                ' unchanged. A non-numeric field goes to UnknownCommand.
                                If lNumToken = 1 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    y1 = y1 + Val(sToken(1))
                                ElseIf lNumToken = 2 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(2) = "" Then
                                        If Not IsNumeric(sToken(2)) Then GoTo UnknownCommand
                                    End If
                                    y1 = y1 + Val(sToken(1))
                                    x1 = x1 + Val(sToken(2))

                                ElseIf lNumToken = 3 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(2) = "" Then
                                        If Not IsNumeric(sToken(2)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(3) = "" Then
                                        If Not IsNumeric(sToken(3)) Then GoTo UnknownCommand
                                    End If
                                    y1 = y1 + Val(sToken(1))
                                    x1 = x1 + Val(sToken(2))
                                    z1 = z1 + Val(sToken(3))
                                End If

                                ' A False result from SetCoordinate falls through to
                                ' UnknownCommand, and so do the same calls in the branches below.
                                If oCyrazo.SetCoordinate(y1, x1, z1) = True Then Exit Sub

                            ElseIf Mid(e.sCmd, 1, 1) = "#" Then
                                '*****************************
                                'Now if the first char is "#" then
                                'check for polar point entry
                                '*****************************

                                lNumToken = GetToken(Right(e.sCmd, Len(e.sCmd) - 1), sToken, sDelimeter)

                                ' Polar entry needs exactly two fields. They reach PolarPoint in
                                ' reverse order (second, then first), and the new point keeps the
                                ' start z1. A second field of zero computes nothing and prints the
                                ' unknown-command text.
                                If lNumToken = 2 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(2) = "" Then
                                        If Not IsNumeric(sToken(2)) Then GoTo UnknownCommand
                                    End If

                                    sl = Val(sToken(1))
                                    l_y = Val(sToken(2))

                                    '*****************************
                                    'Now let's find the polar point
                                    '*****************************

                                    If Not (l_y = 0) Then
                                        mathVect = New Cyrazo.avMath.cCyrazoMath
                                        mathVect.PolarPoint(y1, x1, l_y, sl, y2, x2)
                                        mathVect = Nothing

                                        'And set coordinate /w line drawing

                                        If oCyrazo.SetCoordinate(y2, x2, z1) = True Then Exit Sub

                                    End If
                                ElseIf lNumToken = 1 And CType(m_MDIForm.ActiveMdiChild, frmCyrazo).RotateOn Then

                                    ' A single # field is accepted only while RotateOn is set.
                                    ' Because the condition uses And, not AndAlso, RotateOn is
                                    ' read for every # entry that does not have two fields.
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If

                                    sl = Val(sToken(1))

                                    '*****************************
                                    'Now let's find the polar point
                                    '*****************************
                                    If Not (sl = 0) Then
                                        ' When GetLineStartPoint returned True, the value goes to
                                        ' PolarPoint with a fixed 1 as the other input. Otherwise
                                        ' the selected items are rotated about their centre by it.
                                        ' A zero value does neither and prints the unknown-command
                                        ' text.
                                        If bTemp = True Then
                                            l_y = 1
                                            mathVect = New Cyrazo.avMath.cCyrazoMath
                                            mathVect.PolarPoint(y1, x1, l_y, sl, y2, x2)
                                            mathVect = Nothing

                                            'And set coordinate /w line drawing

                                            If oCyrazo.SetCoordinate(y2, x2, z1) = True Then Exit Sub
                                        Else
                                            If CType(m_MDIForm.ActiveMdiChild, frmCyrazo).RotateSelectedItemsFromCenter(sl) = True Then Exit Sub
                                        End If
                                    End If
                                End If
                            Else
                                ' Plain entry replaces coordinates instead of adding to them.
                                ' Fields left out keep the start values, while an empty field
                                ' becomes 0. Example: start (2,3,4) with "5" gives (5,3,4).
                                lToken = GetToken(e.sCmd, sToken, sDelimeter)
                                If lToken = 1 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    y1 = Val(sToken(1))
                                ElseIf lToken = 2 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(2) = "" Then
                                        If Not IsNumeric(sToken(2)) Then GoTo UnknownCommand
                                    End If
                                    y1 = Val(sToken(1))
                                    x1 = Val(sToken(2))
                                ElseIf lToken = 3 Then
                                    If Not sToken(1) = "" Then
                                        If Not IsNumeric(sToken(1)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(2) = "" Then
                                        If Not IsNumeric(sToken(2)) Then GoTo UnknownCommand
                                    End If
                                    If Not sToken(3) = "" Then
                                        If Not IsNumeric(sToken(3)) Then GoTo UnknownCommand
                                    End If
                                    y1 = Val(sToken(1))
                                    x1 = Val(sToken(2))
                                    z1 = Val(sToken(3))
                                End If

                                If oCyrazo.SetCoordinate(y1, x1, z1) = True Then Exit Sub

                            End If

                        End If
                    End If
' Reached by GoTo on a non-numeric field, and by falling through whenever no point or rotation was
' applied.
UnknownCommand:
                    If Not m_oPrompt Is Nothing Then
                        m_oPrompt.PrintLine(m_sUnknown)
                    End If
                    If Not oCyrazo Is Nothing Then
                        oCyrazo = Nothing
                    End If
            End Select

        End If
    End Sub
    '-----------------------------------------------------------------------------------
    'PURPOSE: Read the Cyrazo command keywords and their corresponding IDs
    '
    'IN:    sCommandsFile - Full path of the file that contained Cyrazo commands
    '       and their IDs
    '
    'OUT:   (none)
    '
    'MOD:   g_lMaxCommands As Long
    '       g_CYRAZOCommandCaption() As String
    '       g_CYRAZOCommandID() As String
    '
    'NOTES: (none)
    '-----------------------------------------------------------------------------------
    Private Sub pLoadCYRAZOCommands(ByRef sCommandsFile As String)
        Dim f As Short
        Dim sLine As String
        Dim x As Integer
        Dim l As Short

        Dim lNumAddOn As Integer
        Dim AddAddOns() As String
        Dim AddNames() As String
        Dim AddCopyright() As String
        Dim AddCaption() As String
        Dim AddEnabled() As String

        'Get a free file number

        f = FreeFile()

        'Open the file

        FileOpen(f, sCommandsFile, OpenMode.Input)

        '*******************************************************
        'Read the number of commands that are going to be loaded
        '*******************************************************

        On Error GoTo CleanUp
        ' The first value is the entry count; the arrays get count+1 slots and entries fill from
        ' index 1. Errors from here on, including more entries than the count, jump to CleanUp, so
        ' the file is still closed and add-ons are still appended. An error in FileOpen above is
        ' not caught here and leaves Initialize.
        Input(f, g_lMaxCommands)

        '**************************************
        'Dimension the arrays to hold our values
        '**************************************

        ReDim g_CYRAZOCommandCaption(g_lMaxCommands)
        ReDim g_CYRAZOCommandID(g_lMaxCommands)

        '**************************************
        'Import values
        '**************************************
        While Not EOF(f)
            'Get an entry
            sLine = LineInput(f)
            'Trim the entries
            sLine = Trim(sLine)
            'Find the equal sign (I can safely assume that there isn't more than
            '   one CYRAZO command per line, right?)
            l = InStr(sLine, " = ")

            'If there is an equal sign
            If l Then
                'Strip out the text before the equal sign
                x = x + 1
                ' Lines are split at the first " = " with spaces around the sign; lines without it
                ' are skipped and use no slot. Captions are upper-cased to match the upper-cased
                ' input. The ID keeps the space after the sign, which Val skips when reading
                ' numeric IDs.
                g_CYRAZOCommandCaption(x) = UCase(Mid(sLine, 1, l - 1))
                'Strip out the text after the equal sign
                g_CYRAZOCommandID(x) = Mid(sLine, l + 2)
            End If
            '**************************************
        End While

CleanUp:

        'Close the file
        FileClose(f)

        ' Add-ons are appended after the file entries, so a file keyword with the same caption is
        ' found first. Entries whose enabled value is 2 are left out, and the LoadAAddOns arrays
        ' are read from index 1.
        lNumAddOn = LoadAAddOns(AddAddOns, AddNames, AddCopyright, AddCaption, AddEnabled)
        If lNumAddOn Then
            Dim i As Integer
            For i = 1 To lNumAddOn
                If Not (Val(AddEnabled(i)) = 2) Then
                    ' Each kept add-on grows both arrays by one slot past the last entry written
                    ' and sets g_lMaxCommands to that new last index.
                    ReDim Preserve g_CYRAZOCommandCaption(x + 1)
                    ReDim Preserve g_CYRAZOCommandID(x + 1)
                    g_lMaxCommands = x + 1

                    x = x + 1
                    g_CYRAZOCommandCaption(x) = UCase(AddCaption(i))
                    g_CYRAZOCommandID(x) = "ADD_ON" & Chr(0) & AddCopyright(i)
                End If
            Next i
        End If


    End Sub
End Class

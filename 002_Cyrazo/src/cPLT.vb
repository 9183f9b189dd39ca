' Reads a plotter file of two-letter commands (PU, PD, PA, PR, PG, DI, LB, IP, SP, SI) and adds
' its lines and labels to the drawing selected by an index into prgGlobals. ImportPLTFile stores
' that index, the layer and a copy of the property strings in fields. It then builds an optional
' scale, rotate and move matrix and reads the file one character at a time through GetPltChar.
' Coordinate pairs go to getxy, which tracks the extent and draws segments through AddLine. Label
' text goes to AddText, which borrows and then restores the shared font settings. AddLine and
' AddText rely on the fields that ImportPLTFile sets first.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The ProgId gives the class a fixed COM identity, "cPLT_NET.cPLT".
''' </summary>
<ProgId("cPLT_NET.cPLT")> Public Class cPLT
	
	''' <summary>
	''' Selects the entries in prgGlobals.oProp, oCyrazo and oModSxd. When it is 0, AddLine and
	''' AddText add nothing.
	''' </summary>
	Private m_avIndex As Integer
	
	Private m_iLayer As Short
	
	''' <summary>
	''' Copy of the caller's property strings, passed with every line and text that is added.
	''' </summary>
	Private sProp() As String
	Private oMath1 As New avMath.cCyrazoMath
	
	
	''' <summary>
	''' Returns True only when the command loop runs to the end of the file, or getxy meets the end
	''' of the file. Any runtime error returns False. rScale, smallx, smally, bigx and bigy are
	''' ByRef, so the caller sees a zero scale turned into 1 and the final extent.
	''' </summary>
	Public Function ImportPLTFile(ByRef sPLTFile As String, _
	ByRef myIndex As Integer, _
	ByRef iLayer As Short, _
	ByRef sMyProp() As String, _
	Optional ByRef x0 As Single = 0, _
	Optional ByRef y0 As Single = 0, _
	Optional ByRef z0 As Single = 0, _
	Optional ByRef rScale As Single = 1, _
	Optional ByRef rAngle As Single = 0, _
	Optional ByRef penonoff As Short = 1, _
	Optional ByRef smallx As Single = 0, _
	Optional ByRef bigx As Single = 0, _
	Optional ByRef smally As Single = 0, _
	Optional ByRef bigy As Single = 0) As Boolean
		Dim M2D(3, 3) As Single
		Dim M2D_res(3, 3) As Single
		On Error GoTo ErrHdlr
		m_avIndex = myIndex
		' A missing file returns False before anything is opened.
		If Not IsFile(sPLTFile) Then
			Exit Function
		End If
		Dim PltUnit As Single
		PltUnit = prgGlobals.oProp(m_avIndex).PltUnit
		sProp = VB6.CopyArray(sMyProp)
		m_iLayer = iLayer
		prgGlobals.oCyrazo(m_avIndex).SmallCancel()
        ' A scale of 0 would collapse every point, so it is treated as no scaling.
        If rScale = 0 Then
            rScale = 1
        End If
        oMath1.MATidn(M2D)
        oMath1.MATidn(M2D_res)
        Dim fHasTrans As Boolean
        Dim iMat As Short
        ' Scale and rotation are each built about the origin. When both are set, they are
        ' multiplied into M2D, and M2D_res is only scratch space.
        If (Not rAngle = 0) And rScale = 1 Then
            fHasTrans = True
            oMath1.Rot2dMat(rAngle, 0, 0, iMat, M2D)
        ElseIf rAngle = 0 And (Not rScale = 1) Then
            fHasTrans = True
            oMath1.Scale2dMat(rScale, rScale, 0, 0, iMat, M2D)
        ElseIf (Not rAngle = 0) And (Not rScale = 1) Then
            fHasTrans = True
            oMath1.Scale2dMat(rScale, rScale, 0, 0, iMat, M2D)
            oMath1.Rot2dMat(rAngle, 0, 0, iMat, M2D_res)
            oMath1.MATmul(M2D, M2D_res, iMat)
            oMath1.MATputRes(M2D, iMat)
        End If
        ' The offset is applied after any scale or rotation by multiplying a move matrix into M2D.
        ' Without other transforms, the move matrix alone becomes M2D.
        If (x0 <> 0) Or (y0 <> 0) Then
            If Not fHasTrans Then
                fHasTrans = True
                oMath1.Move2dMat(x0, y0, iMat, M2D)
            Else
                oMath1.Move2dMat(x0, y0, iMat, M2D_res)
                oMath1.MATmul(M2D, M2D_res, iMat)
                oMath1.MATputRes(M2D, iMat)
            End If
        End If

        Dim B, str2, cmd As String
        Dim X, Y As String
        Dim xPos, yPos As Single
        Dim oldx, oldy As Single
        Dim sAngle, Yy As Single
        ' Only the minimum corner is reset to 0, so the extent always contains the origin, while
        ' bigx and bigy start from the caller's values.
        smallx = 0
        smally = 0
        Dim lPageCnt As Integer = 1
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim pencolor As Short
        Dim lastcmd As String
        Dim iFr As Short
        Dim RELATIVE As Short
        Dim iRet, iDataRet As Short
        Dim lSkip, lEndOfFile As Boolean
        Dim st, sChr As String
        Dim S() As String
        Dim num As Integer

        Dim c As String
        If Len(sPLTFile) = 0 Then
            Beep()
            GoTo ExitSKIPGARB_RET
        End If
        ' Starting as PU means the first coordinate pair only sets the start point and draws
        ' nothing.
        lastcmd = "PU"
        iFr = FreeFile()
        FileOpen(iFr, sPLTFile, OpenMode.Input)
        While Not EOF(iFr)
NextData:
            cmd = vbNullString
            ' A command is the previous character plus the current one. For "PD", str2 is "P" and
            ' c is "D".
            str2 = c
            If EOF(iFr) = True Then
                GoTo ExitSKIPGARB_RET
            Else
                c = GetPltChar(iFr)
                If (str2 < "A" And str2 > "Z") Or (c < "A" And c > "Z") Then
                    GoTo NextData
                End If
            End If
            Select Case str2
                Case "P"
                    If c = "U" Then
                        cmd = "PU" : lastcmd = "PU" : iRet = 1
                        ' getxy_Sub and getData_Sub act as local subroutines. iRet or iDataRet
                        ' records which LABELnnn to jump back to after the arguments are read.
                        GoTo getxy_Sub
LABEL000:
                    End If
                    If c = "D" Then
                        cmd = "PD" : lastcmd = "PD" : iRet = 2
                        GoTo getxy_Sub
LABEL001:
                    End If
                    If c = "A" Then
                        cmd = "PA" : RELATIVE = 0 : iRet = 3
                        GoTo getxy_Sub
LABEL002:
                    End If
                    If c = "R" Then
                        cmd = "PR" : RELATIVE = 1 : iRet = 4
                        GoTo getxy_Sub
LABEL003:
                    End If
                    ' PG counts a new page and adds bigx to M2D(3,1) and smally to M2D(3,2). It
                    ' also forces fHasTrans, so later points go through M2D.
                    If c = "G" Then
                        fHasTrans = True
                        lPageCnt = lPageCnt + 1
                        M2D(3, 1) = M2D(3, 1) + bigx
                        M2D(3, 2) = M2D(3, 2) + smally
                    End If
                Case "D"
                    If c = "I" Then
                        cmd = "DI" : iRet = 5
                        GoTo getxy_Sub
LABEL004:
                        Dim dx, dy As Single
                        dx = Val(X)
                        dy = Val(Y)
                        ' The direction angle runs from dx and dy. For example, dx = 0 and dy = -5
                        ' gives 270. A negative dx adds 180, and dx > 0 with dy < 0 adds a full
                        ' turn to the arctangent.
                        If dx <> 0 Then
                            sAngle = FnArcTan(dy / dx)
                        ElseIf dy > 0 Then
                            sAngle = 90
                        Else
                            sAngle = 270
                        End If
                        If dx < 0 Then
                            sAngle = sAngle + 180
                        End If
                        If dy < 0 And dx > 0 Then
                            sAngle = sAngle + 360
                        End If
                    End If
                Case "C"
                    If c = "I" Then
                        cmd = "CI"
                    End If
                Case "L"
                    If c = "B" Then
                        cmd = "LB"
                        Dim str3, ch As String
                        str3 = vbNullString
                        ' Label text runs up to a Chr(3) character or the end of the file, and the
                        ' terminator is not kept.
                        While Not EOF(iFr)
                            ch = GetPltChar(iFr)
                            If ch = Chr(3) Then
                                Exit While
                            End If
                            str3 = str3 & ch
                        End While
                        If Trim(str3) <> vbNullString Then
                            x2 = xPos
                            y2 = yPos
                            If fHasTrans Then
                                oMath1.Transform2xy(x2, y2, M2D)
                            End If
                            ' The label sits at the current pen position, moved through M2D when a
                            ' transform is active. Its height is 0.92 × 10 × the SI height, so SI
                            ' 0.3 gives 2.76.
                            AddText(str3, x2, y2, z0, (0.92 * Yy * 10), sAngle, pencolor, (prgGlobals.oProp(m_avIndex).FontNumber))
                            x1 = x2
                            y1 = y2
                        End If
                    End If
                Case "I"
                    If c = "P" Then
                        cmd = "IP" : iDataRet = 6
                        GoTo getData_Sub
LABEL007:
                        st = Trim(st)
                        If st = vbNullString Then
                            GoTo NextPltChar
                        End If
                        ' Space-separated values are turned into comma-separated ones, so "0 0
                        ' 1000 1000" is split the same way as "0,0,1000,1000".
                        If InStr(st, ",") = 0 Then
                            Replacement(st, "  ", " ")
                            Replacement(st, " ", ",")
                        End If
                        If InStr(st, ",") Then
                            num = GetToken(st, S, ",")
                            ' Four values are read as two corners and two values as one, each
                            ' converted by PltUnit. Any other count is ignored.
                            If num = 4 Then
                                Dim a, b1, c1, d As Single
                                a = Val(S(1)) * PltUnit
                                b1 = Val(S(2)) * PltUnit
                                c1 = Val(S(3)) * PltUnit
                                d = Val(S(4)) * PltUnit
                            ElseIf num = 2 Then
                                Dim a, b1 As Single
                                a = Val(S(1)) * PltUnit
                                b1 = Val(S(2)) * PltUnit
                            End If
                        End If
                    End If
                Case "S"
                    If c = "P" Then
                        If EOF(iFr) Then
                            Beep()
                        End If
                        ' Only the single character after SP becomes the pen number, so "SP2" sets
                        ' pencolor to 2.
                        c = GetPltChar(iFr)
                        pencolor = CShort(Val(c))
                    End If
                    If c = "I" Then
                        If EOF(iFr) Then
                            Beep()
                        End If
                        cmd = "SI" : iRet = 7
                        GoTo getxy_Sub
LABEL008:
                        Yy = Val(Y)
                    End If
                Case "V"
                    If c = "S" Then
                        cmd = "VS"
                    End If
            End Select
NextPltChar:
        End While

        ' This path and the end of the file met inside a command's numbers return True. Every
        ' other jump to ExitSKIPGARB_RET leaves the result False.
        ImportPLTFile = True
        GoTo ExitSKIPGARB_RET

getData_Sub:
        ' Collects characters up to the next ";" without keeping it. Reaching the end of the file
        ' first leaves the result False.
        st = vbNullString
        sChr = vbNullString
        Do
            st = st & sChr
            If Not EOF(iFr) Then
                If EOF(iFr) Then
                    GoTo ExitSKIPGARB_RET
                Else
                    sChr = GetPltChar(iFr)
                End If
            Else
                GoTo ExitSKIPGARB_RET
            End If
        Loop While sChr <> ";"
        Select Case iDataRet
            Case 6
                GoTo LABEL007
            Case Else
                MsgBox("getData_Ret error at ImportPLTFile")
        End Select

getxy_Sub:
        lSkip = False
        lEndOfFile = False
        ' The caller's c goes into getxy's B parameter and the caller's B into its c. A command
        ' letter that getxy stores in its B therefore lands in c here, and NextData takes it as
        ' the first letter of the next command.
        getxy(c, B, iFr, X, Y, cmd, PltUnit, xPos, yPos, oldx, oldy, penonoff, smallx, smally, bigx, bigy, lPageCnt, x1, y1, x2, y2, z0, fHasTrans, M2D, M2D_res, lastcmd, pencolor, RELATIVE, lSkip, lEndOfFile)
        If lSkip Then
            GoTo NextData
        End If
        If lEndOfFile Then
            ImportPLTFile = True
            GoTo ExitSKIPGARB_RET
        End If

        Select Case iRet
            Case 1
                GoTo LABEL000
            Case 2
                GoTo LABEL001
            Case 3
                GoTo LABEL002
            Case 4
                GoTo LABEL003
            Case 5
                GoTo LABEL004
            Case 7
                GoTo LABEL008
            Case Else
                MsgBox("getxy_Ret error at ImportPLTFile")
        End Select

' Falls through to the exit label, so the file is closed on the error path too.
ErrHdlr:
        ImportPLTFile = False
ExitSKIPGARB_RET:
        FileClose(iFr)
    End Function
	
	''' <summary>
	''' fLab_Begin reports that a new command letter was reached, and fLab_End reports the end of
	''' the file. Without either flag, the caller returns through its iRet label. iLabel serves as
	''' the return address for the skip routine at LABEL007/LABEL008.
	''' </summary>
	Private Sub getxy(ByRef B As String, ByRef c As String, ByRef iFr As Short, ByRef X As String, ByRef Y As String, ByRef cmd As String, ByRef PltUnit As Single, ByRef xPos As Single, ByRef yPos As Single, ByRef oldx As Single, ByRef oldy As Single, ByRef penonoff As Short, ByRef smallx As Single, ByRef smally As Single, ByRef bigx As Single, ByRef bigy As Single, ByRef lPageCnt As Integer, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z0 As Single, ByRef fHasTrans As Boolean, ByRef Mat2D1(,) As Single, ByRef Mat2D2(,) As Single, ByRef lastcmd As String, ByRef pencolor As Short, ByRef RELATIVE As Short, ByRef fLab_Begin As Boolean, ByRef fLab_End As Boolean)
		B = vbNullString
        Dim iLabel As Short = 1
        GoTo LABEL008
LABEL000:
		' A capital letter before any digits ends the pair. The letter is kept in B for the
		' caller.
		If (c >= "A") And (c <= "Z") Then
			B = c : c = vbNullString
			fLab_Begin = True : Exit Sub
		Else
			B = B & c
		End If
		If Not EOF(iFr) Then
			If EOF(iFr) Then
				fLab_End = True
				Exit Sub
			Else
				c = GetPltChar(iFr)
			End If
		Else
			fLab_End = True
			Exit Sub
		End If
		If (c >= "0") And (c <= "9") Or (c = "-") Or (c = ".") Then
			GoTo LABEL000
		End If
		' Digits, "-" and "." make up X. The first other character ends it, and the skip routine
		' then moves on to Y.
		X = B
		B = vbNullString : c = vbNullString
		iLabel = 2
		GoTo LABEL008
LABEL002:
		B = B & c
		If EOF(iFr) Then
			fLab_End = True
			Exit Sub
		Else
			c = GetPltChar(iFr)
		End If
		If (Not EOF(iFr)) And (c >= "0") And (c <= "9") Or (c = "-") Or (c = ".") Then
			GoTo LABEL002
		End If
		Y = B : B = vbNullString
		' If neither number was found, the arguments are empty. The character already read is
		' handed back as the next command.
		If (X = vbNullString) And (Y = vbNullString) Then
			B = c
			c = vbNullString
			fLab_Begin = True
			Exit Sub
		End If
		' SI and DI only need the raw X and Y strings, so neither moves the pen.
		If (cmd = "SI") Or (cmd = "DI") Then
			Exit Sub
		End If
		' Coordinates are converted by PltUnit. For a relative command, they are added to the last
		' point, so PR 100,0 with PltUnit 0.025 moves 2.5 right.
		xPos = Val(X) * PltUnit
		yPos = Val(Y) * PltUnit
		If RELATIVE Then
			xPos = xPos + oldx
			yPos = yPos + oldy
		End If
		oldx = xPos
		oldy = yPos
        If penonoff = 0 Then
            'Moving the pen, get the right and left corner of the drawing.
            If xPos < smallx Then
                smallx = xPos
            End If
            If yPos < smally Then
                smally = yPos
            End If
            If xPos > bigx Then
                bigx = xPos
            End If
            If yPos > bigy Then
                bigy = yPos
            End If
        ElseIf penonoff = 1 Then
            'Drawing the pen, draw the line.
            If lPageCnt = 1 Then
                If xPos < smallx Then
                    smallx = xPos
                End If
                If yPos < smally Then
                    smally = yPos
                End If
                If xPos > bigx Then
                    bigx = xPos
                End If
                If yPos > bigy Then
                    bigy = yPos
                End If
            End If
            x2 = xPos
            y2 = yPos
            If fHasTrans Then
                oMath1.Transform2xy(x2, y2, Mat2D1)
            End If
            ' After PU, the point becomes the start of the next segment without drawing. After PD,
            ' a segment is drawn from the previous point.
            If lastcmd <> "PU" Then
                AddLine(x1, y1, z0, x2, y2, z0, pencolor)
            End If
            x1 = x2
            y1 = y2
        End If
        iLabel = 3
        GoTo LABEL008
' If the next character is not a command letter, another coordinate pair follows, so one PD can
' draw a polyline. That pair is read from the start again in this same call.
LABEL004:
        If (c < "A") Or (c > "Z") Then
            B = vbNullString : iLabel = 1
            GoTo LABEL008
        Else
            B = c : c = vbNullString
            If Not EOF(iFr) Then
                fLab_Begin = True
            Else
                fLab_End = True
            End If
        End If
        Exit Sub
LABEL007:
        If EOF(iFr) Then
            fLab_End = True
            Exit Sub
        Else
            c = GetPltChar(iFr)
        End If
LABEL008:
        ' Skips every character that is not a digit, "-", "." or capital letter, then jumps back
        ' to the step chosen by iLabel.
        If ((Not ((c >= "0") And (c <= "9") Or (c = "-") Or (c = ".") Or ((c >= "A") And (c <= "Z"))))) Then
            GoTo LABEL007
        End If
        Select Case iLabel
            Case 1
                GoTo LABEL000
            Case 2
                GoTo LABEL002
            Case 3
                GoTo LABEL004
            Case Else
                MsgBox("skipgarbage_Ret error at getxy")
        End Select
    End Sub
		
	''' <summary>
	''' Reads one character, skipping carriage returns, line feeds and tabs recursively. A read
	''' error resumes past the read, so the result stays empty.
	''' </summary>
	Private Function GetPltChar(ByRef iFr As Short) As String
        On Error GoTo ErrHdlr
        Dim str As String
        str = InputString(iFr, 1)
        If (str = vbCr) _
        Or (str = vbLf) _
        Or (str = vbTab) Then
            str = GetPltChar(iFr)
        End If
        GetPltChar = str
        Exit Function
ErrHdlr:
        Resume Next

    End Function
    Private Function AddLine(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single, ByVal iClr As Short) As Integer
        ' With no drawing selected, nothing is added and 0 is returned.
        If m_avIndex = 0 Then Exit Function

        AddLine = prgGlobals.oModSxd(m_avIndex).Direct_SxdLine(x1, y1, z1, x2, y2, z2, iClr, 1, 0, (m_iLayer), sProp, False)
        ' MainExplodeStr runs after each added line, and AddText does the same after each text.
        prgGlobals.oModSxd(m_avIndex).MainExplodeStr()

    End Function
    Private Function AddText(ByVal sText As String, _
        ByVal X As Single, ByVal Y As Single, ByVal z As Single, ByVal sHeight As Single, _
        ByVal sAngle As Single, ByVal iClr As Short, ByRef iFontNumber As Short, _
       Optional ByRef fBold As Boolean = False, _
       Optional ByRef fItalic As Boolean = False, _
       Optional ByRef fUnderline As Boolean = False, _
       Optional ByRef fStrikeOut As Boolean = False, _
       Optional ByRef lCharSet As Integer = 0) As Integer

        If m_avIndex = 0 Then Exit Function

        Dim iFrame As Short = 0
        ' The scale is relative to two thirds of TextInitHeight. A height of 2.76 with
        ' TextInitHeight 3 gives 1.38, and a non-positive result is replaced by 1.
        Dim sScale As Single = sHeight / (prgGlobals.oProp(m_avIndex).TextInitHeight * 2 / 3)
        lCharSet = -1

        ' Font numbers outside 1 to 255 fall back to 1.
        If iFontNumber <= 0 Or iFontNumber > 255 Then iFontNumber = 1

        Replacement(sText, vbCrLf, Chr(13))

        Dim iRotateInsert, iLayer As Short
        Dim sScaleX, sScaleY As Single
        iRotateInsert = 0
        iLayer = m_iLayer

        Dim M2D(3, 3) As Single
        MATidn(M2D)
        ' A non-zero angle rotates the text about its own insert point. iRotateInsert is set to 1
        ' only after the rotation matrix is built.
        If sAngle <> 0 Then
            iRotateInsert = 0
            oMath1.Rot2dMat(sAngle, X, Y, iRotateInsert, M2D)
            iRotateInsert = 1
        End If

        If sScale <= 0 Then sScale = 1
        sScaleX = sScale : sScaleY = sScale

        ' The shared font settings are saved here, overwritten for this one Add_Text call, and
        ' restored afterwards, so other users of oProp keep their values.
        Dim lFontBold As Boolean = prgGlobals.oProp(m_avIndex).FontBold
        Dim lFontItalic As Boolean = prgGlobals.oProp(m_avIndex).FontItalic
        Dim lFontUnderline As Boolean = prgGlobals.oProp(m_avIndex).FontUnderline
        Dim lFontstrikethrough As Boolean = prgGlobals.oProp(m_avIndex).FontStrikethrough
        Dim lFontcharset As Integer = prgGlobals.oProp(m_avIndex).FontCharset

        If iFontNumber = 0 Then iFontNumber = 1

        prgGlobals.oProp(m_avIndex).FontBold = fBold
        prgGlobals.oProp(m_avIndex).FontItalic = fItalic
        prgGlobals.oProp(m_avIndex).FontUnderline = fUnderline
        prgGlobals.oProp(m_avIndex).FontStrikethrough = fStrikeOut
        prgGlobals.oProp(m_avIndex).FontCharset = lCharSet

        AddText = prgGlobals.oCyrazo(m_avIndex).Add_Text(sText, X, Y, z, sScaleX, sScaleY, _
            iRotateInsert, M2D, iFontNumber, iClr, 1, iFrame, iLayer, sProp)

        prgGlobals.oModSxd(m_avIndex).MainExplodeStr()
        prgGlobals.oProp(m_avIndex).FontBold = lFontBold
        prgGlobals.oProp(m_avIndex).FontItalic = lFontItalic
        prgGlobals.oProp(m_avIndex).FontUnderline = lFontUnderline
        prgGlobals.oProp(m_avIndex).FontStrikethrough = lFontstrikethrough
        prgGlobals.oProp(m_avIndex).FontCharset = lFontcharset

    End Function

    ''' <summary>
    ''' A public parameterless constructor lets COM create the class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class

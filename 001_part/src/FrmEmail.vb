' Builds a mail item through late-bound COM automation of the desktop mail client, fills in the
' recipients, subject, body and an optional attachment from a CNotification, displays it, and
' sends it only when an address is set. SendEmail is the entry point. Callers must set m_Subject
' and m_FileToAttach first. SendEmail packs them with an empty address and an empty body, so the
' item is only shown for the user to finish. ParseStr is a separate helper that returns 1-based
' fields from a string split by a separator.
Option Strict Off
Option Explicit On
Friend Class FrmEmail
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The fields are Object so they can pass straight into late-bound calls under Option Strict
	''' Off.
	''' </summary>
	Public Structure CNotification
		Dim Address As Object
		Dim Subject As Object
		Dim Message As Object
		Dim AttachmentPath As Object
	End Structure

	Public m_Subject As String
	Public m_FileToAttach As String

	Private AnsParseStr As String
	Private ActualNumberOfOccurrences As Short

	Private Sub FrmEmail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		ChangeControlsFont(Me)

		' Centers the form on the primary screen. Only X and Y are applied, so the zero width and
		' height are ignored.
		Me.SetBounds(CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2), CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)

	End Sub

	Public Sub SendEmail()
		'these variables must be pre-defined
		Dim MailSingleItem As FrmEmail.CNotification
		MailSingleItem.Address = ""
		MailSingleItem.Subject = m_Subject
		MailSingleItem.Message = "" 'the sample below assumes the message is already there
		MailSingleItem.AttachmentPath = m_FileToAttach

		' The confirmation box appears only when EMailNotification returns True, meaning no error
		' was raised before its end.
		If EMailNotification(MailSingleItem) Then MsgBox("OK", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Email")

	End Sub

	Public Function EMailNotification(ByVal TNotification As FrmEmail.CNotification) As Boolean
		'this function will automatically try to mail a notification message
		On Error GoTo L1
		Dim nAddress() As String
		Dim nMinA As Short
		Dim nMaxA As Short
		Dim i As Short
		nMaxA = -1

		Dim objOutlook As Object = CreateObject("Outlook.Application")
		'start Microsoft Outlook
		If objOutlook Is Nothing Then
			EMailNotification = False
			Exit Function
		End If

		'create a Message object
		Dim objMessage As Object
		objMessage = objOutlook.CreateItem(0)

		' resolve the email message destination
		If InStr(1, TNotification.Address, ";") > 0 Then
			nAddress = Split(TNotification.Address, ";")
			nMinA = LBound(nAddress)
			nMaxA = UBound(nAddress)
			For i = nMinA To nMaxA
				With objMessage.Recipients
					.Add(nAddress(i))
				End With
			Next i
		Else
			With objMessage.Recipients
				.Add(TNotification.Address)
			End With
		End If

		objMessage.Bcc = ""
		objMessage.Subject = TNotification.Subject

		'  message body
		objMessage.Body = TNotification.Message
		If TNotification.AttachmentPath Is vbNullString = False Then
			With objMessage.Attachments
				.Add(TNotification.AttachmentPath)
			End With
		End If

		'show the Message object
		objMessage.Display()

		'send the message when an address was given; otherwise the user sends it from the shown window
		If TNotification.Address <> "" Then objMessage.Send()

		'clean up
		objMessage = Nothing
		objOutlook = Nothing
		EMailNotification = True
L1:
	End Function

	''' <summary>
	''' Returns fields start through toEnd of Text_Renamed, counted from 1 and inclusive, with the
	''' separators between them kept. Empty text or an empty separator gives "". Text without the
	''' separator is returned whole. A start beyond the last field gives "".
	''' </summary>
	Function ParseStr(ByVal Text_Renamed As String, ByVal separator As Object, ByVal start As Short, ByVal toEnd As Short) As String
		Dim Actual As Short
		Dim firstVal As Short
		Dim ind As Short
		ParseStr = ""
		If Text_Renamed = "" Then Exit Function
		If separator = "" Then Exit Function
		If start <= 0 Then start = 1
		If toEnd < start Then toEnd = start

		' Actual holds the position where the field just scanned ends, and the later steps rely on
		' it.
		Actual = InStr(1, Text_Renamed, separator)
		If Actual = 0 Then
			ParseStr = Text_Renamed
			Exit Function
		End If

		If start = 1 And start = toEnd Then
			If Actual = 1 Then
				ParseStr = ""
			Else
				ParseStr = Strings.Left(Text_Renamed, Actual - 1)
			End If
			Exit Function
		End If

		' Skips start-1 separators so that firstVal points at the first character of the requested
		' field; each match moves one character past it. For example, with "a;b;c" and start 2,
		' Actual is 2 and firstVal is 3.
		firstVal = 1
		Dim iEnd As Short
		iEnd = start - 1
		For ind = 1 To iEnd
			Actual = InStr(firstVal, Text_Renamed, separator)
			If Actual = 0 Then
				Exit For
			End If
			firstVal = Actual + 1
		Next ind

		If Actual = 0 Then Exit Function

		Dim markFirst As String
		If start = toEnd Then
			' For a single field, its end is the next separator, or one past the end of the text.
			' Continuing the example, Actual is 4, Left gives "a;b" and Right(1) gives "b".
			Actual = InStr(firstVal, Text_Renamed, separator)
			If Actual = 0 Then
				Actual = Len(Text_Renamed) + 1
			End If
			markFirst = Strings.Left(Text_Renamed, Actual - 1)
			ParseStr = Strings.Right(markFirst, Actual - firstVal)
			Exit Function
		End If

		Dim secondVal As Short
		secondVal = Actual + 1

		' When start is 1, Actual already marks the end of field 1 from the first search, so the
		' loop begins at field 2.
		If start = 1 Then
			start = 2 'too bad ^^
		End If

		' Each pass finds the end of one more field, and running out of separators stops at the
		' end of the text. For example, "a;b;c" with fields 2 to 3 ends at 4, then at 6, and the
		' result is "b;c".
		For ind = start To toEnd
			Actual = InStr(secondVal, Text_Renamed, separator)
			If Actual = 0 Then
				Actual = Len(Text_Renamed) + 1
				Exit For
			End If
			secondVal = Actual + 1
		Next ind

		If Actual = 0 Then Actual = Len(Text_Renamed) + 1

		markFirst = Strings.Left(Text_Renamed, Actual - 1)
		ParseStr = Strings.Right(markFirst, Actual - firstVal)
	End Function
End Class

' Stand-in for Outlook's automation object, a mail program reached over COM: CreateObject("Outlook.Application")
' makes this class (its ProgId). It holds only what File > Send Mail (FrmEmail.EMailNotification) calls:
' CreateItem(0) gives a mail item; Display shows nothing but notes the message it shows as one text file in
' the folder Displayed under the temp folder; Send does the mail program's part on this machine, writing the
' message as one text file into the folder Outbox under the temp folder.
Imports System.Runtime.InteropServices

<ProgId("Outlook.Application")>
Public Class OutlookApplication
    Public Function CreateItem(ByVal ItemType As Integer) As MailItem
        Return New MailItem
    End Function
End Class

Public Class MailItem
    Public ReadOnly Recipients As New AddList
    Public ReadOnly Attachments As New AddList
    Public Bcc As String = ""
    Public Subject As String = ""
    Public Body As String = ""

    ' Notes the message it shows in Displayed, one new file each Display.
    Public Sub Display()
        Write("Displayed")
    End Sub

    ' Writes the message into Outbox, one new file each Send.
    Public Sub Send()
        Write("Outbox")
    End Sub

    Private Sub Write(ByVal sFolder As String)
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), sFolder)
        IO.Directory.CreateDirectory(sDir)
        Dim sFile As String = IO.Path.Combine(sDir, Guid.NewGuid().ToString("N") & ".txt")
        Dim lines As New List(Of String)
        lines.Add("To: " & String.Join("; ", Recipients.Items))
        lines.Add("Bcc: " & Bcc)
        lines.Add("Subject: " & Subject)
        For Each sPath As String In Attachments.Items
            lines.Add("Attachment: " & sPath)
        Next
        lines.Add("")
        lines.Add(Body)
        IO.File.WriteAllLines(sFile, lines)
    End Sub
End Class

' The item's Recipients and Attachments: what Add was given, in order.
Public Class AddList
    Public ReadOnly Items As New List(Of String)

    Public Sub Add(ByVal Item As String)
        Items.Add(Item)
    End Sub
End Class

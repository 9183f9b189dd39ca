Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

''' <summary>
''' Holds interface text keyed by id, read once from a per-language file. A missing id or a missing
''' file gives an empty string rather than an error.
''' </summary>
Public Class cTranslator

    'Translations collection

    Dim m_oCol As VB.Collection

    '--------------------------------------------------------------------------------
    'PURPOSE:   Gets the desired option language (english by default) and reads
    '           the txt file with the appropiate strings.
    'IN:        sLang - Name of the desired language (Languages should be stored
    '           in files in the "options\Messages" directory
    'OUT:       (none)
    'MOD:       (none)
    'NOTES:     This must be the first function to be called
    '--------------------------------------------------------------------------------
    Public Sub Initialize(ByRef sLang As String)
        Dim sFile As String

        'Set the language file and read it if exist

        If sLang = "" Then sLang = "ENG"
        sFile = g_sOptDir & "Messages\" & sLang & ".txt"

        ' Without the file m_oCol stays Nothing. GetText then fails inside its error handler and
        ' returns "" for every id, the same as before Initialize.
        If IsFile(sFile) = True Then
            pReadTranFile(sFile)
        End If
    End Sub

    '--------------------------------------------------------------------------------
    'PURPOSE:   Gets a string in the current language given an id.
    'IN:        sId - ID of the string to be returned
    'OUT:       (function) string - String retrieved
    '           Empty string is returned if no ID specified or if ID not found
    'MOD:       (none)
    'NOTES:     This procedure requires the file to be initialized by calling the
    '           Initialize procedure before it is called.
    '--------------------------------------------------------------------------------
    Public Function GetText(ByRef sId As String) As String

        On Error GoTo CleanUp

        If sId <> "" Then
            ' VB.Collection keys ignore case, so ids that differ only in case are one id. A
            ' missing key raises an error that CleanUp turns into the default empty return.
            GetText = m_oCol.Item(sId)
        Else
            GetText = ""
        End If

CleanUp:
        Exit Function

    End Function
    '--------------------------------------------------------------------------------
    'PURPOSE:   Reads a custom text file with translations (id = string)
    'IN:        sFile - Full path of the text file to be read
    'OUT:       (none)
    'MOD:       m_oCol - Collection in which strings are stored
    'NOTES:     (none)
    '--------------------------------------------------------------------------------
    Private Sub pReadTranFile(ByRef sFile As String)

        Dim ff As Short
        Dim sLine As String
        Dim col() As String
        Dim sId, sEntry As String

        ' Any read error closes the file and keeps the entries already added.
        On Error GoTo ErrorHandler

        '-- Create collection

        m_oCol = New VB.Collection

        '-- Open file

        ff = FreeFile

        FileOpen(ff, sFile, OpenMode.Input)

        '-- Read file

        Do While Not EOF(ff)
            sLine = LineInput(ff)
            If InStr(sLine, "=") > 0 Then
                ' Only the text between the first and second "=" is kept: "Save = A=B" stores "A"
                ' under "Save".
                col = Split(sLine, "=")
                sId = Trim(col(0))
                sEntry = Trim(col(1))
                Replacement(sEntry, "[\p]", vbCrLf)

                ' The first entry for an id wins; later ones are skipped after pExists shows the
                ' duplicate message.
                If pExists(sId) = False Then
                    m_oCol.Add(Item:=sEntry, Key:=sId)
                End If
            End If
        Loop

CleanUp:

        '-- Close

        FileClose(ff)

        Exit Sub

ErrorHandler:
        GoTo CleanUp
    End Sub
    '--------------------------------------------------------------------------------
    'PURPOSE:   Checks if a string ID exists in the collection
    'IN:        sId - ID of the translated string
    'OUT:       (function) boolean - True, if ID exists on the collection
    'MOD:       (none)
    'NOTES:     (none)
    '--------------------------------------------------------------------------------
    Private Function pExists(ByRef sId As String) As Boolean

        Dim oItem As Object

        On Error GoTo CleanUp

        ' A missing key raises an error, so pExists is still False when CleanUp is reached.
        oItem = m_oCol.Item(sId)

        pExists = True

CleanUp:

        If pExists = True Then
            MsgBox("Duplicate translation id. Id=" & sId, MsgBoxStyle.Critical, "cTranslator")
        End If

    End Function
    Private Sub Class_Terminate_Renamed()

        m_oCol = Nothing

    End Sub
End Class

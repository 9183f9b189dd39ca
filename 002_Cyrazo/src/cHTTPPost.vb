' Sends RequestString as a form-encoded HTTP POST to Url and returns the response body as text.
' Failures are reported through the ByRef outputs and the Completed event. Callers set Url and
' RequestString before calling HTTPPost. Both properties persist between calls, so the same
' request can be sent again.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net

Public Class cHTTPPost
    Private Const DEF_TIMEOUT As Integer = 30000 'standard server timeout
    Private m_RequestString As String = ""
    Private m_sUrl As String

    ''' <summary>
    ''' Raised only from the WebException path, not for an empty Url; handlers receive converted
    ''' copies, so changing the arguments does not alter the caller's variables.
    ''' </summary>
    Public Event Completed(ByRef sErrorOut As String, ByRef bTimeout As Boolean)   'occurs when the post fails

    Public Property Url() As String
        Get
            Url = m_sUrl
        End Get
        Set(ByVal Value As String)
            m_sUrl = Value
        End Set
    End Property

    Public Property RequestString() As String
        Get
            RequestString = m_RequestString
        End Get
        Set(ByVal Value As String)
            m_RequestString = Value
        End Set
    End Property

    Public Function HTTPPost(ByRef vErrorOut As Object, ByRef vTimeout As Object) As String 'returns the server's response(in html)

        Dim webReq As HttpWebRequest
        Dim webResp As HttpWebResponse
        Dim bData() As Byte
        Dim sResponse As String

        vTimeout = False
        vErrorOut = ""

        'Check for no url
        If m_sUrl = "" Then
            vErrorOut = "URL error"
            HTTPPost = ""
            GoTo exit_here
        End If

        Try
            webReq = WebRequest.Create(m_sUrl)
            'Make sure null post does not cause error
            bData = Nothing
            If Len(m_RequestString) > 0 Then
                ' ASCII encoding turns any non-ASCII character into a question mark, so form
                ' values need URL-encoding beforehand.
                bData = System.Text.Encoding.ASCII.GetBytes(m_RequestString)
            End If
            With webReq
                .Method = "POST"
                .ContentType = "application/x-www-form-urlencoded"
                'Only write data if there's some data there
                If Len(m_RequestString) > 0 Then
                    .ContentLength = bData.Length
                    Dim newStream As Stream = .GetRequestStream()
                    newStream.Write(bData, 0, bData.Length)
                    newStream.Close()
                Else
                    .ContentLength = 0
                End If
            End With

            'Get response
            webResp = webReq.GetResponse
            ' The body is decoded with the system's default code page, not with the charset the
            ' server declares.
            With New StreamReader(webResp.GetResponseStream, System.Text.Encoding.Default)
                sResponse = .ReadToEnd()
                .Close()
            End With

            webResp.Close()
            HTTPPost = sResponse

        Catch err As WebException
            If err.Status = WebExceptionStatus.Timeout Then vTimeout = True
            ' Closing the error response releases its connection; exceptions other than
            ' WebException are not caught here and reach the caller.
            If Not err.Response Is Nothing Then err.Response.Close()
            vErrorOut = "Connection error: " & err.Message
            GoTo reporterror
        End Try

exit_here:
        Exit Function

reporterror:
        RaiseEvent Completed(CStr(vErrorOut), CBool(vTimeout))

        HTTPPost = ""

        Exit Function

    End Function

End Class

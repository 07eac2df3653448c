' Posts a form-encoded trackback message to the target's notify URL and reports whether the reply
' signals success. The configuration switch is checked before anything else, and only web errors
' are caught and turned into a False result.
Imports Alravia.Base.Configuration
Imports Alravia.Base

Imports System.IO
Imports System.Net
Imports System.Web

Namespace Ping
Public Class Trackback
    Public Shared Function Send(ByVal message As TrackbackMessage) As Boolean
        ' Checked before the null test, so a disabled API returns False even for a Nothing
        ' message.
        If Not ConfigurationBase.APIs.APIItem("trackback").expose Then
            Return False
        End If

        If message Is Nothing Then
            Throw New ArgumentNullException("message")
        End If

        Dim request As HttpWebRequest = DirectCast(HttpWebRequest.Create(message.url_notify_trackback), HttpWebRequest)
        request.Method = WebRequestMethods.Http.Post
        request.ContentLength = message.ToString().Length
        request.ContentType = "application/x-www-form-urlencoded"
        request.KeepAlive = False
        ' Milliseconds, so a slow target is given ten seconds.
        request.Timeout = 10000

        Dim success As Boolean = False
        Dim response As HttpWebResponse = Nothing
        Try
            Using writer = New StreamWriter(request.GetRequestStream())
                writer.Write(message.ToString())
            End Using

            response = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim responseText As String = String.Empty

            Using reader = New StreamReader(response.GetResponseStream())
                responseText = reader.ReadToEnd()
            End Using

            If response.StatusCode = HttpStatusCode.OK Then
                ' Success needs both an HTTP 200 and a body containing an error code of zero; any
                ' other reply leaves success False.
                If responseText.Contains("<error>0</error>") Then
                    success = True
                End If

                If ConfigurationBase.EnableLogging Then
                    EventLogger.Write(responseText, "Ping.TrackBack", False)
                End If
            End If
        Catch ex As WebException
            ' Other exception types are not caught here and reach the caller.
            If ConfigurationBase.EnableLogging Then
                EventLogger.Write(ex.ToString(), "Ping.TrackBack", True)
            End If

            success = False
        End Try

        Return success
    End Function
End Class
End Namespace

' For every URL found in a post's content, downloads that page and tries a trackback to the URL it
' advertises, falling back to a pingback from the source URL.
Imports System.Collections.Generic
Imports System.Web
Imports Alravia.Core.UI.Groove
Imports Alravia.Base.Configuration
Imports Alravia.Base

Namespace Ping
Public Class PingManager
    Public Shared Sub Send(ByVal title As String, ByVal content As String, ByVal source_url As Uri, ByVal blog_name As String)
        Dim uris As List(Of Uri) = GetUrlsFromContent(content)
        For Each uri As Uri In uris
            Dim page As String = DownloadWebPage(uri)
            Dim trackback_url As Uri = GetTrackbackUrlFromPage(page)

            Dim ping_sent As Boolean = False

            If Not trackback_url Is Nothing Then
                'sending trackback for each url
                Dim tm As New TrackbackMessage(title, source_url, blog_name, trackback_url)
                ping_sent = Trackback.Send(tm)
            End If

            ' Reached when the page gave no trackback URL or Trackback.Send returned False, which
            ' includes the trackback API being switched off.
            If Not ping_sent Then
                'fallback to legacy pingback
                Pingback.Send(source_url, uri)
            End If
        Next
    End Sub
End Class
End Namespace

Imports System.Web

Namespace Ping
''' <summary>
''' The fields of one trackback ping. With no excerpt given, the title serves as the excerpt.
''' </summary>
Public Class TrackbackMessage
    Public Property title As String
    Public Property source_url As Uri
    Public Property excerpt As String
    Public Property blog_name As String
    Public Property url_notify_trackback As Uri

    Public Sub New(ByVal title As String, ByVal source_url As Uri, ByVal blog_name As String, ByVal url_notify_trackback As Uri)
        Me.title = title
        Me.source_url = source_url
        Me.excerpt = title
        Me.blog_name = blog_name
        Me.url_notify_trackback = url_notify_trackback
    End Sub

    ''' <summary>
    ''' The form body Trackback.Send posts. Every field is URL-encoded, so the text is ASCII and
    ''' its Length is the byte count.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("title={0}&url={1}&excerpt={2}&blog_name={3}", _
            HttpUtility.UrlEncode(title), _
            HttpUtility.UrlEncode(source_url.ToString()), _
            HttpUtility.UrlEncode(excerpt), _
            HttpUtility.UrlEncode(blog_name))
    End Function
End Class
End Namespace

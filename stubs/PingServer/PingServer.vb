' STAND-IN, not part of the product: it stands in for the remote weblogs and ping services that
' Core's Ping.PingManager, Ping.Trackback, Ping.Pingback and BLL.PingService reach on the web.
' One HttpListener on 127.0.0.1:<port> serves
'   GET  /post      a weblog page naming its trackback URL (trackback:ping="...": the one given as
'                   ?trackback=, else its own /trackback) and its pingback server (X-Pingback
'                   header and <link rel="pingback">)
'   GET  /plain     a weblog page naming only its pingback server (X-Pingback header)
'   POST /trackback a trackback receiver: answers <response><error>0</error></response>
'   POST /RPC2      an XML-RPC server for pingback.ping and weblogUpdates.ping
'   GET  /received  what it received, one line each: "trackback <form body>",
'                   "pingback.ping <source> <target>", "weblogUpdates.ping <name> <url>"
' Run: mono PingServer.exe <port>, or New Stubs.PingServer(port) in a test process.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class PingServer
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly lines As New List(Of String)

    Public Shared Sub Main(ByVal args() As String)
        Dim server As New PingServer(If(args.Length > 0, CInt(args(0)), 8090))
        Console.WriteLine("PingServer listening on " & server.Url)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts listening at once on http://127.0.0.1:port/.
    ''' </summary>
    Public Sub New(ByVal port As Integer)
        Url = "http://127.0.0.1:" & port & "/"
        listener.Prefixes.Add(Url)
        listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' What was received so far, in order.
    ''' </summary>
    Public ReadOnly Property Received As String()
        Get
            SyncLock lines
                Return lines.ToArray()
            End SyncLock
        End Get
    End Property

    Private Sub Record(ByVal line As String)
        SyncLock lines
            lines.Add(line)
        End SyncLock
    End Sub

    Private Sub Serve()
        Try
            While listener.IsListening
                Dim ctx As HttpListenerContext = listener.GetContext()
                Try
                    Answer(ctx)
                Catch ex As Exception
                    ctx.Response.StatusCode = 500
                    Write(ctx.Response, ex.Message, "text/plain")
                End Try
            End While
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Answer(ByVal ctx As HttpListenerContext)
        Dim body As String
        Using r As New StreamReader(ctx.Request.InputStream)
            body = r.ReadToEnd()
        End Using
        Dim rpc As String = Url & "RPC2"
        Select Case ctx.Request.Url.AbsolutePath
            Case "/post"
                ctx.Response.AddHeader("X-Pingback", rpc)
                Write(ctx.Response, "<html><head><title>A post</title><link rel=""pingback"" href=""" & rpc & """ /></head><body>" &
                      "<!-- <rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"" xmlns:trackback=""http://madskills.com/public/xml/rss/module/trackback/"">" &
                      "<rdf:Description rdf:about=""" & Url & "post"" trackback:ping=""" & If(ctx.Request.QueryString("trackback"), Url & "trackback") & """ /></rdf:RDF> --><p>A post.</p></body></html>", "text/html")
            Case "/plain"
                ctx.Response.AddHeader("X-Pingback", rpc)
                Write(ctx.Response, "<html><body><p>A post without trackback.</p></body></html>", "text/html")
            Case "/trackback"
                Record("trackback " & body)
                Write(ctx.Response, "<?xml version=""1.0"" encoding=""utf-8""?><response><error>0</error></response>", "text/xml")
            Case "/RPC2"
                Dim doc As New XmlDocument()
                doc.LoadXml(body)
                Dim method As String = doc.SelectSingleNode("/methodCall/methodName").InnerText.Trim()
                Dim args As New List(Of String)
                For Each v As XmlNode In doc.SelectNodes("/methodCall/params/param/value")
                    args.Add(v.InnerText)
                Next
                Dim value As String
                If method = "pingback.ping" AndAlso args.Count = 2 Then
                    value = "<string>Pingback registered.</string>"
                ElseIf method = "weblogUpdates.ping" AndAlso args.Count = 2 Then
                    value = "<struct><member><name>flerror</name><value><boolean>0</boolean></value></member>" &
                            "<member><name>message</name><value><string>Thanks for the ping.</string></value></member></struct>"
                Else
                    Write(ctx.Response, "<?xml version=""1.0""?><methodResponse><fault><value><struct>" &
                          "<member><name>faultCode</name><value><int>-32601</int></value></member>" &
                          "<member><name>faultString</name><value><string>unknown method</string></value></member>" &
                          "</struct></value></fault></methodResponse>", "text/xml")
                    Return
                End If
                Record(method & " " & String.Join(" ", args))
                Write(ctx.Response, "<?xml version=""1.0""?><methodResponse><params><param><value>" & value & "</value></param></params></methodResponse>", "text/xml")
            Case "/received"
                Write(ctx.Response, String.Join(vbLf, Received), "text/plain")
            Case Else
                ctx.Response.StatusCode = 404
                Write(ctx.Response, "not found", "text/plain")
        End Select
    End Sub

    Private Shared Sub Write(ByVal response As HttpListenerResponse, ByVal text As String, ByVal type As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(text)
        response.ContentType = type & "; charset=utf-8"
        response.ContentLength64 = bytes.Length
        response.OutputStream.Write(bytes, 0, bytes.Length)
        response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class

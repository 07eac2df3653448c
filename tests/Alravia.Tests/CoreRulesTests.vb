Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Xml
Imports Alravia.Core.Ping
Imports Alravia.Syndication.XmlRpc
Imports Xunit

''' <summary>
''' Core rules: the trackback form body, XML-RPC over HTTP, pingback discovery and the child sort
''' expression.
''' </summary>
Public Class CoreRulesTests

    ''' <summary>
    ''' A listener on 127.0.0.1 that answers each request with the next reply and keeps the
    ''' request bodies.
    ''' </summary>
    Private Class TinyServer
        Implements IDisposable
        ''' <summary>
        ''' The prefix ends in a slash, so tests append paths such as "post.aspx" to it. The
        ''' listener answers those too, because the prefix covers every path under it.
        ''' </summary>
        Public ReadOnly Url As String
        ''' <summary>
        ''' Bodies and Types are filled by the worker thread in request order. Tests read them only
        ''' after Wait, so the thread has finished writing.
        ''' </summary>
        Public ReadOnly Bodies As New List(Of String)
        Public ReadOnly Types As New List(Of String)
        Private ReadOnly listener As New HttpListener()
        Private ReadOnly worker As Thread

        ''' <summary>
        ''' Each reply answers exactly one request, in the given order, and the worker stops after
        ''' the last one. A server built with one reply therefore serves a single request.
        ''' </summary>
        Public Sub New(ByVal ParamArray replies() As Action(Of HttpListenerResponse))
            ' Binding a TcpListener to port 0 lets the system pick a free port, which is released
            ' at once and reused as the HttpListener prefix.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Url = "http://127.0.0.1:" & port & "/"
            listener.Prefixes.Add(Url)
            listener.Start()
            worker = New Thread(Sub()
                                    Try
                                        For Each answer In replies
                                            ' GetContext blocks until the next request arrives.
                                            ' When Dispose closes the listener, GetContext throws
                                            ' instead, and the Catch below ends the thread.
                                            Dim ctx As HttpListenerContext = listener.GetContext()
                                            ' The whole request body is read before replying, so
                                            ' the client's upload completes and the body is kept
                                            ' for assertions.
                                            Using r As New IO.StreamReader(ctx.Request.InputStream)
                                                Bodies.Add(r.ReadToEnd())
                                            End Using
                                            Types.Add(ctx.Request.ContentType)
                                            answer(ctx.Response)
                                            ' Closing the response ends it, which lets the
                                            ' client's read of the reply return.
                                            ctx.Response.Close()
                                        Next
                                    Catch ex As Exception
                                        ' The listener was closed before every reply was asked for.
                                    End Try
                                End Sub)
            worker.IsBackground = True
            worker.Start()
        End Sub

        ''' <summary>
        ''' The returned action writes body as UTF-8. When header is given, it also adds an
        ''' X-Pingback header carrying that text, which pingback discovery reads.
        ''' </summary>
        Public Shared Function Reply(ByVal body As String, Optional ByVal header As String = Nothing) As Action(Of HttpListenerResponse)
            Return Sub(resp)
                       If header IsNot Nothing Then resp.AddHeader("X-Pingback", header)
                       Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
                       resp.OutputStream.Write(bytes, 0, bytes.Length)
                   End Sub
        End Function

        ''' <summary>
        ''' Waits until every reply has been sent (at most five seconds).
        ''' </summary>
        Public Sub Wait()
            ' Join gives up after 5000 ms, so Wait returns even if fewer requests arrived than
            ' there are replies.
            worker.Join(5000)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose waits first so pending replies can be sent, then closes the listener to
            ' unblock a worker still waiting in GetContext.
            Wait()
            listener.Close()
        End Sub
    End Class

    ''' <summary>
    ''' The struct holds flerror as boolean 0 and a message whose value has no type element. The
    ''' tests expect that untyped value to be read as the string "Thanks".
    ''' </summary>
    Private Const okReply As String = "<?xml version=""1.0""?><methodResponse><params><param><value><struct>" &
        "<member><name>flerror</name><value><boolean>0</boolean></value></member>" &
        "<member><name>message</name><value>Thanks</value></member></struct></value></param></params></methodResponse>"

    Private Shared Function CallStrings(ByVal body As String) As String()
        Dim doc As New XmlDocument()
        doc.LoadXml(body)
        ' An XPath union returns nodes in document order, so the method name comes first, then
        ' each string parameter in order. Parameters of other types are skipped.
        Return doc.SelectNodes("/methodCall/methodName | /methodCall/params/param/value/string").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray()
    End Function

    <Fact>
    Public Sub TrackbackMessage_body_is_the_ascii_form_of_title_url_excerpt_blog_name()
        ' The inputs contain '&', '=', '?' and the non-ASCII 'ö', all of which the form body must
        ' escape.
        Dim m As New TrackbackMessage("Tom & Jerry", New Uri("http://127.0.0.1/a.aspx?x=1&y=2"), "Blög = mine", New Uri("http://127.0.0.1/tb"))
        Dim body As String = m.ToString()
        ' The byte count equals the character count only when every character is ASCII, so 'ö'
        ' must appear percent-encoded.
        Assert.Equal(body.Length, Text.Encoding.UTF8.GetByteCount(body))
        ' Splitting on raw '&' yields exactly four fields only because the '&' inside the title
        ' and URL values is encoded.
        Assert.Equal(New String() {"title", "url", "excerpt", "blog_name"}, body.Split("&"c).Select(Function(p) p.Split("="c)(0)).ToArray())
        Dim form = HttpUtility.ParseQueryString(body)
        Assert.Equal("Tom & Jerry", form("title"))
        Assert.Equal("http://127.0.0.1/a.aspx?x=1&y=2", form("url"))
        ' Excerpt is expected to carry the title text.
        Assert.Equal("Tom & Jerry", form("excerpt"))
        Assert.Equal("Blög = mine", form("blog_name"))
    End Sub

    <Fact>
    Public Sub XmlRpcRequest_posts_a_methodCall_and_reads_the_struct_reply()
        Using server As New TinyServer(TinyServer.Reply(okReply))
            Dim req As New XmlRpcRequest()
            req.methodName = "weblogUpdates.ping"
            ' '<' and '&' in a string value must be escaped for the body to parse. CallStrings
            ' recovers the original text, showing the round trip.
            req.params.Add(New XmlRpcValue("A <b> & c", XmlRpcValue.ValueType.STRING))
            req.params.Add(New XmlRpcValue("http://127.0.0.1/", XmlRpcValue.ValueType.String))
            Dim resp As XmlRpcResponse = req.Send(New Uri(server.Url))
            ' Wait before touching Bodies and Types, so the worker thread has recorded the
            ' request.
            server.Wait()

            Assert.StartsWith("text/xml", server.Types(0))
            Assert.Equal(New String() {"weblogUpdates.ping", "A <b> & c", "http://127.0.0.1/"}, CallStrings(server.Bodies(0)))
            Assert.False(resp.is_fault)
            ' A struct reply surfaces as a dictionary keyed by member name, each holding an
            ' XmlRpcValue.
            Dim members = DirectCast(resp.value.value, Dictionary(Of String, XmlRpcValue))
            ' Boolean 0 is read as False.
            Assert.Equal(False, members("flerror").value)
            Assert.Equal("Thanks", members("message").value)
        End Using
    End Sub

    <Fact>
    Public Sub XmlRpcRequest_returns_a_fault_with_code_and_text()
        ' The fault reply has no XML declaration, so the parser must accept a bare methodResponse.
        Dim fault As String = "<methodResponse><fault><value><struct><member><name>faultCode</name><value><int>33</int></value></member>" &
            "<member><name>faultString</name><value><string>no target</string></value></member></struct></value></fault></methodResponse>"
        Using server As New TinyServer(TinyServer.Reply(fault))
            Dim req As New XmlRpcRequest() With {.methodName = "pingback.ping"}
            Dim resp As XmlRpcResponse = req.Send(New Uri(server.Url))
            ' On a fault, the code and text are exposed separately, with the int parsed to 33, and
            ' no value is returned.
            Assert.True(resp.is_fault)
            Assert.Equal(33, resp.fault_code)
            Assert.Equal("no target", resp.fault_string)
            Assert.Null(resp.value)
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Pingback_finds_the_server_by_header_or_link_and_calls_pingback_ping(ByVal byHeader As Boolean)
        ' The XML-RPC endpoint replies with an untyped value. Success here depends only on a
        ' well-formed methodResponse.
        Using rpc As New TinyServer(TinyServer.Reply("<methodResponse><params><param><value>ok</value></param></params></methodResponse>"))
            ' In the link case, the href holds "&amp;", which decodes to '&'. The resulting URL
            ' still falls under the rpc listener's prefix, so that listener receives the call.
            Dim page As String = If(byHeader, "<html></html>", "<html><head><link rel=""pingback"" href=""" & rpc.Url & "xmlrpc?a=1&amp;b=2"" /></head></html>")
            ' In the header case, the page has no link, and the X-Pingback header alone names
            ' rpc.Url.
            Using target As New TinyServer(TinyServer.Reply(page, If(byHeader, rpc.Url, Nothing)))
                Dim source As New Uri("http://127.0.0.1/source.aspx")
                ' Send fetches the target page, finds the server and posts pingback.ping,
                ' returning True.
                Assert.True(Pingback.Send(source, New Uri(target.Url & "post.aspx")))
                rpc.Wait()
                ' The call's two string parameters are the source URI, then the target URI, each
                ' exactly as given.
                Assert.Equal(New String() {"pingback.ping", source.ToString(), target.Url & "post.aspx"}, CallStrings(rpc.Bodies(0)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Pingback_without_a_named_server_sends_nothing()
        ' The only link is a stylesheet and there is no X-Pingback header, so no server is found.
        ' The one reply serves only the page fetch.
        Using target As New TinyServer(TinyServer.Reply("<html><link rel=""stylesheet"" href=""a.css""></html>"))
            Assert.False(Pingback.Send(New Uri("http://127.0.0.1/s"), New Uri(target.Url)))
        End Using
    End Sub

    ''' <summary>
    ''' Made without running the provider constructor, which reads the site configuration.
    ''' </summary>
    Public Class SortProbe
        Inherits Alravia.Core.DAL.SqlClient.SqlNodeDataProvider
        ''' <summary>
        ''' Expression exposes the protected GetChildNodeSortExpression so the test can call it
        ''' directly.
        ''' </summary>
        Public Function Expression(ByVal id As Integer) As String
            Return GetChildNodeSortExpression(id)
        End Function
    End Class

    ''' <summary>
    ''' Ids 1 to 6 each map to their own column and direction. The test expects 7, 8, 0 and 42 all
    ''' to give "sort_order ASC".
    ''' </summary>
    <Theory>
    <InlineData(1, "publish_date DESC")>
    <InlineData(2, "publish_date ASC")>
    <InlineData(3, "LOWER(menu_item_text) ASC")>
    <InlineData(4, "LOWER(menu_item_text) DESC")>
    <InlineData(5, "LOWER(page_link_text) ASC")>
    <InlineData(6, "LOWER(page_link_text) DESC")>
    <InlineData(7, "sort_order ASC")>
    <InlineData(8, "sort_order ASC")>
    <InlineData(0, "sort_order ASC")>
    <InlineData(42, "sort_order ASC")>
    Public Sub Child_sort_expression_follows_child_sort_type_id(ByVal id As Integer, ByVal expected As String)
        ' Field initializers are skipped too, so this works only while the sort expression depends
        ' on its argument alone.
        Dim probe = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(SortProbe)), SortProbe)
        Assert.Equal(expected, probe.Expression(id))
    End Sub

    <Fact>
    Public Sub Url_rewrite_encoder_makes_names_safe_for_paths()
        ' '&' becomes "And", each word is capitalized (so "of" becomes "Of"), and words are joined
        ' with hyphens.
        Assert.Equal("Rock-And-Roll", Alravia.Core.BLL.Node.UrlRewriteVirtualPathEncoder("Rock & Roll"))
        Assert.Equal("Tales-Of-The-Sea", Alravia.Core.BLL.Node.UrlRewriteVirtualPathEncoder("Tales of the Sea"))
        ' The apostrophe is dropped, while digits and the dot are kept.
        Assert.Equal("Jos-Place-v2.final", Alravia.Core.BLL.Node.UrlRewriteVirtualPathEncoder("Jo's Place v2.final"))
        ' Both '/' and '\' become hyphens.
        Assert.Equal("a-b-c", Alravia.Core.BLL.Node.UrlRewriteVirtualPathEncoder("a/b\c"))
    End Sub

    <Fact>
    Public Sub Resized_image_stays_within_the_maximum()
        ' A 420 by 100 bitmap is wider than the 300 maximum, so the resize must shrink it.
        Using bmp As New System.Drawing.Bitmap(420, 100), input As New IO.MemoryStream()
            bmp.Save(input, System.Drawing.Imaging.ImageFormat.Png)
            input.Position = 0
            ' The returned stream is decoded back into an image to measure what was actually
            ' saved.
            Using output As IO.Stream = Alravia.Core.UI.Groove.ResizeAndSaveImage(input, 300, 300, System.Drawing.Imaging.ImageFormat.Png),
                  resized As System.Drawing.Image = System.Drawing.Image.FromStream(output)
                Assert.True(resized.Width <= 300, "width " & resized.Width)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The admin's copy of the query string leaves out node and permid, in any case, and keeps a
    ''' bare value.
    ''' </summary>
    <Fact>
    Public Sub Admin_query_string_drops_node_and_permid()
        HostedApp.Run(AddressOf AdminQueryStringInApp)
    End Sub

    Public Shared Sub AdminQueryStringInApp()
        ' "bare" has no '=', so ASP.NET files it under a null key. "Node" is capitalized to check
        ' that names are dropped regardless of case.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://127.0.0.1/a.aspx", "bare&Node=5&permid=2&b=1"), New HttpResponse(New IO.StringWriter()))
        Dim query As Specialized.NameValueCollection = Alravia.Core.UI.Groove.QueryString
        ' After dropping Node and permid, two entries remain: the bare value and b.
        Assert.Equal(2, query.Count)
        ' CStr(Nothing) passes a null key, which selects the bare value.
        Assert.Equal("bare", query.Get(CStr(Nothing)))
        Assert.Equal("1", query("b"))
    End Sub

    ''' <summary>
    ''' A top-level node needs no database: its path comes from its slug, else its menu text, and a
    ''' layout's path goes under /layouts/.
    ''' </summary>
    <Fact>
    Public Sub Rewritten_path_comes_from_slug_or_menu_text()
        ' Fields are set directly on an uninitialized node, so no database or configuration is
        ' touched.
        Dim node = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Alravia.Core.BLL.Node)), Alravia.Core.BLL.Node)
        node.menu_item_text = "About Us & More!"
        ' With no slug, the path comes from the menu text: lowercased, '&' turned into "and",
        ' spaces into hyphens and '!' dropped, giving "about-us-and-more".
        node.ConstructVirtualPathRewritten(False)
        Assert.Equal("/about-us-and-more.aspx", node.virtual_path_rewritten)
        ' Once a slug is set, it takes precedence over the menu text.
        node.slug = "Team"
        node.ConstructVirtualPathRewritten(False)
        Assert.Equal("/team.aspx", node.virtual_path_rewritten)
        ' Marking the node as a layout moves the same slug under /layouts/.
        node.layout = True
        node.ConstructVirtualPathRewritten(False)
        Assert.Equal("/layouts/team.aspx", node.virtual_path_rewritten)
    End Sub
End Class

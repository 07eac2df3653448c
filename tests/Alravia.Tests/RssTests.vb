Imports System.Net
Imports System.Xml
Imports Xunit
Imports Alravia.Syndication.Rss

''' <summary>
''' The RSS library, run inside the hosted application (it encodes through HttpContext and caches in it).
''' </summary>
Public Class RssTests

    <Fact>
    Public Sub BuildsAFeedAndReadsItBack()
        HostedApp.Run(AddressOf BuildsAFeedAndReadsItBackInApp)
    End Sub

    Public Shared Sub BuildsAFeedAndReadsItBackInApp()
        ' The "&" in the title checks that escaping survives the round trip back.
        Dim feed As New RssFeed("News & more", New Uri("http://127.0.0.1/"), "All the news")
        ' The prefix declared here is expected as an xmlns:media attribute on the rss root and as
        ' the prefix of each extension element.
        Dim media As New RssExtensionNamespace("media", New Uri("http://example.org/media"))
        feed.channel.AddCategory(New RssCategory("Local", "http://example.org/cats"))
        feed.channel.AddExtension(New RssExtension("rating", "adult", media))
        feed.channel.ttl = 60
        feed.channel.items = New List(Of RssItem)
        For i As Integer = 1 To 3
            ' Items dated 1 to 3 January 2026 at 08:00; the description holds markup that must
            ' come back unchanged.
            Dim item As New RssItem("Item " & i, New Uri("http://127.0.0.1/item" & i & ".aspx"), "Body <b>" & i & "</b>", "ann@example.org", New Date(2026, 1, i, 8, 0, 0))
            item.AddCategory(New RssCategory("Cat" & i))
            item.AddExtension(New RssExtension("credit", "Ann", media))
            feed.channel.items.Add(item)
        Next
        ' Only the first item gets an enclosure, so the second must read back with none.
        feed.channel.items(0).enclosure = New RssItemEnclosure("http://127.0.0.1/a.mp3", 1234, "audio/mpeg")

        Dim xml As String = feed.ToXmlString()
        Assert.Contains("<rss version=""2.0"" xmlns:media=""http://example.org/media"">", xml)
        Assert.Contains("<media:rating>adult</media:rating>", xml)
        Assert.Contains("<media:credit>Ann</media:credit>", xml)
        Assert.Contains("<ttl>60</ttl>", xml)

        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        ' Parses the written XML back into a feed, to compare field by field.
        Dim back As New RssFeed(doc)
        Assert.Equal("News & more", back.channel.title)
        Assert.Equal("All the news", back.channel.description)
        ' The test never sets a language, so "en-us" is the value the feed falls back to.
        Assert.Equal("en-us", back.channel.language)
        Assert.Equal(60, back.channel.ttl)
        Assert.Equal("Local", back.channel.category(0).name)
        Assert.Equal("http://example.org/cats", back.channel.category(0).domain)
        Assert.Equal(3, back.channel.items.Count)
        Dim first As RssItem = back.channel.items(0)
        Assert.Equal("Body <b>1</b>", first.description)
        ' No guid was given, so the item's link comes back as its guid.
        Assert.Equal("http://127.0.0.1/item1.aspx", first.guid)
        Assert.Equal("Cat1", first.category(0).name)
        Assert.Equal(1234, first.enclosure.length)
        Assert.Equal("audio/mpeg", first.enclosure.type)
        Assert.Equal(New Date(2026, 1, 1, 8, 0, 0), first.pubDate)
        Assert.Null(back.channel.items(1).enclosure)
    End Sub

    ''' <summary>
    ''' max_items caps the item nodes examined, so an item without a link inside the cap costs a place.
    ''' </summary>
    <Fact>
    Public Sub MaxItemsCountsTheNodesExaminedAndItemsWithoutALinkAreDropped()
        HostedApp.Run(AddressOf MaxItemsInApp)
    End Sub

    Public Shared Sub MaxItemsInApp()
        Dim doc As New XmlDocument()
        doc.LoadXml("<rss version=""2.0""><channel><title>t</title><link>http://127.0.0.1/</link>" &
                    "<item><title>a</title><link>http://127.0.0.1/a</link></item>" &
                    "<item><title>no link</title></item>" &
                    "<item><title>c</title><link>http://127.0.0.1/c</link></item>" &
                    "<item><title>d</title><link>http://127.0.0.1/d</link></item></channel></rss>")
        ' The item without a link is dropped, leaving 3 of the 4.
        Assert.Equal(3, New RssFeed(doc).channel.items.Count)
        ' A cap of 3 examines a, "no link" and c only; the linkless item uses up a place and d is
        ' never reached.
        Dim capped As RssFeed = New RssFeed(doc, 3)
        Assert.Equal(New String() {"a", "c"}, capped.channel.items.Select(Function(i) i.title).ToArray())
    End Sub

    ''' <summary>
    ''' RssFeed.Load fetches a feed served on 127.0.0.1 with the given user agent, caches it, and gives
    ''' Nothing for a body that is not XML.
    ''' </summary>
    <Fact>
    Public Sub LoadsAFeedOverHttp()
        Dim listener As New HttpListener()
        ' Gives a port from 18000 to 18999 based on the process id.
        Dim port As Integer = 18000 + Process.GetCurrentProcess().Id Mod 1000
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' Filled by the server thread and read once the hosted run returns, one entry per request.
        Dim agents As New List(Of String)
        Dim server As New Threading.Thread(
            Sub()
                Try
                    ' Stop makes GetContext throw HttpListenerException, which the empty Catch
                    ' takes to end the thread.
                    While listener.IsListening
                        Dim ctx As HttpListenerContext = listener.GetContext()
                        agents.Add(ctx.Request.UserAgent)
                        ' Only /feed gets a valid feed; every other path gets a body that is not
                        ' XML.
                        Dim body As String = If(ctx.Request.Url.AbsolutePath = "/feed",
                            "<?xml version=""1.0""?><rss version=""2.0""><channel><title>Served</title><link>http://127.0.0.1/</link><item><title>One</title><link>http://127.0.0.1/1</link></item></channel></rss>",
                            "not xml <")
                        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
                        ' No XML declaration, so the charset is known only from the Content-Type
                        ' header; é is the single byte 0xE9 there.
                        If ctx.Request.Url.AbsolutePath = "/latin1" Then
                            ' A single-byte charset named only in the response header.
                            ctx.Response.ContentType = "text/xml; charset=ISO-8859-1"
                            bytes = Text.Encoding.GetEncoding("ISO-8859-1").GetBytes("<rss version=""2.0""><channel><title>Caf" & ChrW(&HE9) & "</title><link>http://127.0.0.1/</link></channel></rss>")
                        End If
                        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        ctx.Response.Close()
                    End While
                Catch ex As HttpListenerException
                End Try
            End Sub)
        ' A background thread doesn't keep the test process alive if the listener is never
        ' stopped.
        server.IsBackground = True
        server.Start()
        Try
            HostedApp.Run(AddressOf New LoadProbe With {.Port = port}.Run)
            ' Three requests: /feed once, since the second Load comes from cache, then /broken and
            ' /latin1.
            Assert.Equal(New String() {"probe/1.0", "probe/1.0", "probe/1.0"}, agents.ToArray())
        Finally
            listener.Stop()
        End Try
    End Sub

    <Serializable>
    Public Class LoadProbe
        Public Port As Integer
        Public Sub Run()
            Dim url As New Uri("http://127.0.0.1:" & Port & "/feed")
            Dim feed As RssFeed = RssFeed.Load(url, useragent:="probe/1.0")
            Assert.Equal("Served", feed.channel.title)
            Assert.Equal("One", feed.channel.items(0).title)
            ' Assert.Same shows the second Load gave back the cached object without fetching
            ' again.
            Assert.Same(feed, RssFeed.Load(url, useragent:="probe/1.0"))
            Assert.Null(RssFeed.Load(New Uri("http://127.0.0.1:" & Port & "/broken"), useragent:="probe/1.0"))
            Assert.Equal("Caf" & ChrW(&HE9), RssFeed.Load(New Uri("http://127.0.0.1:" & Port & "/latin1"), useragent:="probe/1.0").channel.title)
        End Sub
    End Class

End Class

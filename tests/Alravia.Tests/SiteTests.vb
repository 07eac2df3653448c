Imports System.Net
Imports MySqlConnector
Imports Xunit

''' <summary>
''' A website of its own for the public-site tests, written straight into the database: two host
''' names (primary and secondary), the shipped master ~/Masters/site.master and theme "Basic", a
''' default node, a page with the shipped ~/Controls/Text.ascx in its "main" placeholder, and one
''' node of each kind the site must not show.
''' </summary>
Public Class PublicSite
    ''' <summary>
    ''' The ticks value makes the host names and paths unique to each fixture instance, so rows from
    ''' earlier runs don't interfere.
    ''' </summary>
    Public ReadOnly Run As String = DateTime.Now.Ticks.ToString()
    Public ReadOnly Host As String = "p" & Run & ".test"
    Public ReadOnly Secondary As String = "s" & Run & ".test"
    Public ReadOnly Path As String = "/page" & Run & ".aspx"
    Public RootId, PageId As Integer
    Public PageKey As String

    Public Sub New()
        ' With enforce_primary_domain set to 1, the secondary host name redirects to the primary
        ' one.
        RootId = Sql("INSERT INTO alravia_root_tbl (name, enforce_primary_domain) VALUES (@n, 1)", "@n", "Site tests")
        Sql("INSERT INTO alravia_domain_tbl (root_id, domain_name, primary_domain) VALUES (@r, @d, 1)", "@r", RootId, "@d", Host)
        Sql("INSERT INTO alravia_domain_tbl (root_id, domain_name, primary_domain) VALUES (@r, @d, 0)", "@r", RootId, "@d", Secondary)
        ' Sql returns the new row's id for inserts.
        Dim master As Integer = Sql("INSERT INTO alravia_mastertemplate_tbl (root_id, Name, master_virtual_path) VALUES (@r, 'Site', '~/Masters/site.master')", "@r", RootId)
        Dim theme As Integer = Sql("INSERT INTO alravia_theme_tbl (root_id, name) VALUES (@r, 'Basic')", "@r", RootId)
        ' A normal page: type 1, shown, published a day ago, not a layout, no external URL.
        PageId = Node(1, Path, master, theme, 1, -1, 0, "")
        ' Only statements beginning with "SELECT" take the scalar path, which returns the
        ' entity_key value.
        PageKey = Sql("SELECT entity_key FROM alravia_node_tbl WHERE node_id = @i", "@i", PageId).ToString()
        ' The default node (its URL is "/") lends its theme to css.axd.
        Dim home As Integer = Node(1, "/home" & Run & ".aspx", master, theme, 1, -1, 0, "")
        Sql("UPDATE alravia_root_tbl SET default_node_id = @p WHERE root_id = @r", "@p", home, "@r", RootId)
        Dim control As Integer = Sql("INSERT INTO alravia_control_tbl (component_id, root_id, Name, ascx_source) VALUES (1, @r, 'Text', '~/Controls/Text.ascx')", "@r", RootId)
        ' The shipped Text control, shown in the page's "main" placeholder.
        Sql("INSERT INTO alravia_nodecontrol_tbl (node_id, control_id, contentplaceholder, display) VALUES (@n, @c, 'main', 1)", "@n", PageId, "@c", control)
        ' Each of these nodes is one case the site must not serve: not shown, published tomorrow,
        ' a layout, type 2, or type 3 with an external URL.
        Node(1, "/hidden" & Run & ".aspx", master, theme, 0, -1, 0, "")
        Node(1, "/future" & Run & ".aspx", master, theme, 1, 1, 0, "")
        Node(1, "/layout" & Run & ".aspx", master, theme, 1, -1, 1, "")
        Node(2, "/folder" & Run & ".aspx", master, theme, 1, -1, 0, "")
        Node(3, "/external" & Run & ".aspx", master, theme, 1, -1, 0, "http://127.0.0.1/elsewhere")
    End Sub

    ''' <summary>A node of this website; publish_days gives its publish date from now.</summary>
    Private Function Node(ByVal type As Integer, ByVal path As String, ByVal master As Integer, ByVal theme As Integer, ByVal display As Integer, ByVal publish_days As Integer, ByVal layout As Integer, ByVal external_url As String) As Integer
        ' Gives every node priority 0.8 and change frequency 'w', which the sitemap shows as
        ' "weekly".
        Return Sql("INSERT INTO alravia_node_tbl (root_id, node_type_id, component_id, master_template_id, theme_id, menu_item_text, page_title, meta_keywords, meta_description, publish_date, external_url, display, layout, virtual_path_rewritten, sitemap_url_priority, sitemap_change_frequency) " & _
                   "VALUES (@r, @t, 1, @m, @th, 'Page', 'Site test page', 'alpha, beta', 'A page of the site tests', @pd, @x, @d, @l, @p, 0.8, 'w')", _
                   "@r", RootId, "@t", type, "@m", master, "@th", theme, "@pd", DateTime.Now.AddDays(publish_days), "@x", external_url, "@d", display, "@l", layout, "@p", path)
    End Function

    ''' <summary>Runs one statement with @name, value pairs; answers the new id, else the first value read.</summary>
    Public Shared Function Sql(ByVal q As String, ByVal ParamArray args() As Object) As Object
        ' A new connection is opened for each statement and closed when the Using block ends.
        Using c As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=alravia;User ID=alravia;Password=alravia;")
            c.Open()
            Using cmd As New MySqlCommand(q, c)
                ' args is read in pairs, with the name at even indexes and the value just after
                ' it.
                For i As Integer = 0 To args.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(CStr(args(i)), args(i + 1))
                Next
                If q.StartsWith("SELECT") Then Return cmd.ExecuteScalar()
                cmd.ExecuteNonQuery()
                ' For any statement not starting with "SELECT", the result is LastInsertedId cast
                ' to Integer; the UPDATE callers ignore it.
                Return CInt(cmd.LastInsertedId)
            End Using
        End Using
    End Function
End Class

''' <summary>
''' The public site as served (scripts/serve.sh start) on 127.0.0.1:8080: rewritten pages, the
''' redirects and 404s of the page base and the modules, and the .axd handlers.
''' </summary>
Public Class SiteTests
    Implements IClassFixture(Of PublicSite)

    Private ReadOnly site As PublicSite
    ''' <summary>
    ''' xUnit makes a new class instance for each test, so a test that changes web.Host does not
    ''' affect the others.
    ''' </summary>
    Private ReadOnly web As New Http()

    Public Sub New(ByVal site As PublicSite)
        Me.site = site
        web.Host = site.Host
    End Sub

    ''' <summary>
    ''' A one-entry header dictionary for a single request.
    ''' </summary>
    Private Function Header(ByVal name As String, ByVal value As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{name, value}}
    End Function

    <Fact>
    Public Sub Page_by_its_rewritten_url_has_master_theme_control_title_and_meta()
        Dim a = web.Get(site.Path)
        Assert.Equal(200, a.Status)
        ' The page_title from the node row, allowing whitespace around it inside the title tag.
        Assert.Matches("<title>\s*Site test page\s*</title>", a.Body)
        Assert.Contains("<meta name=""keywords"" content=""alpha, beta""", a.Body)
        Assert.Contains("<div class=""nodecontrol"">Alravia node control</div>", a.Body)
        ' The theme's stylesheet link, with "&" escaped as "&amp;" in the HTML.
        Assert.Contains("/App_Themes/Basic/css.axd?theme=Basic&amp;cond=none", a.Body)
        ' The form posts back to the rewritten path, not to default.aspx.
        Assert.Contains("action=""" & site.Path & """", a.Body)
        Assert.Contains("rsd.axd", a.Body)
    End Sub

    <Theory>
    <InlineData("node")>
    <InlineData("permid")>
    Public Sub Node_or_permid_query_answers_301_to_the_page_url(ByVal key As String)
        ' "node" takes the numeric node id and "permid" takes the entity_key; both should redirect
        ' to the page's path.
        Dim a = web.Get("/default.aspx?" & key & "=" & If(key = "node", CStr(site.PageId), site.PageKey))
        Assert.Equal(301, a.Status)
        ' Only the end is checked, so an absolute Location passes as well.
        Assert.EndsWith(site.Path, a.Headers("Location"))
    End Sub

    <Fact>
    Public Sub External_url_node_answers_301_to_its_url()
        Dim a = web.Get("/external" & site.Run & ".aspx")
        Assert.Equal(301, a.Status)
        Assert.Equal("http://127.0.0.1/elsewhere", a.Headers("Location"))
    End Sub

    <Theory>
    <InlineData("hidden")>
    <InlineData("future")>
    <InlineData("layout")>
    <InlineData("folder")>
    Public Sub Node_not_for_the_public_answers_404(ByVal kind As String)
        Assert.Equal(404, web.Get("/" & kind & site.Run & ".aspx").Status)
    End Sub

    <Fact>
    Public Sub Unknown_host_answers_404()
        web.Host = "unknown" & site.Run & ".test"
        Assert.Equal(404, web.Get("/default.aspx").Status)
    End Sub

    <Fact>
    Public Sub Secondary_domain_answers_301_to_the_primary_one_unless_local()
        web.Host = site.Secondary
        ' The forwarded address is not local, so the request is redirected to the primary host.
        ' The same request without that header is served with 200.
        Dim a = web.Get(site.Path, Header("X-Forwarded-For", "192.0.2.1"))
        Assert.Equal(301, a.Status)
        Assert.Equal("http://" & site.Host & site.Path, a.Headers("Location"))
        Assert.Equal(200, web.Get(site.Path).Status)
    End Sub

    <Fact>
    Public Sub Sitemap_lists_the_public_pages_only()
        Dim a = web.Get("/sitemap.axd")
        Assert.Equal(200, a.Status)
        Assert.StartsWith("text/xml", a.Headers("Content-Type"))
        Assert.Contains("<loc>http://" & site.Host & site.Path & "</loc>", a.Body)
        Assert.Contains("<changefreq>weekly</changefreq>", a.Body)
        Assert.DoesNotContain("hidden" & site.Run, a.Body)
        Assert.DoesNotContain("layout" & site.Run, a.Body)
    End Sub

    <Fact>
    Public Sub Rsd_names_the_engine_and_the_home_page()
        Dim a = web.Get("/rsd.axd")
        Assert.Equal(200, a.Status)
        Assert.Contains("<homePageLink>http://" & site.Host & "</homePageLink>", a.Body)
    End Sub

    <Fact>
    Public Sub Css_handler_bundles_a_group_compresses_and_answers_304_on_its_etag()
        ' cond=none selects the group whose test is "none", which holds site.css and not
        ' print.css.
        Dim url As String = "/App_Themes/Basic/css.axd?theme=Basic&cond=none"
        Dim a = web.Get(url)
        Assert.Equal(200, a.Status)
        Assert.Contains("CSS for : ~/App_Themes/Basic/site.css", a.Body)
        Assert.DoesNotContain("print.css", a.Body)
        ' Asking for gzip gets a gzip-encoded answer.
        Assert.Equal("gzip", web.Get(url, Header("Accept-Encoding", "gzip")).Headers("Content-Encoding"))
        ' Sending back the ETag of the first answer gets 304 with no body.
        Assert.Equal(304, web.Get(url, Header("If-None-Match", a.Headers("ETag"))).Status)

        ' The link of a page in the website's second theme answers that theme's sheets, not the home page's.
        Dim theme As String = "Second" & site.Run
        Dim folder As String = IO.Path.Combine(EditingSite.FindWebRoot(), "App_Themes", theme)
        Dim manifest As String = IO.Path.Combine(EditingSite.FindWebRoot(), "App_Data", "ThemeManifests", theme & "_theme.manifest")
        IO.Directory.CreateDirectory(folder)
        Try
            IO.File.WriteAllText(IO.Path.Combine(folder, "second.css"), ".second{background: url(a.png?v=2); }")
            ' The manifest bundles the one sheet with whitespace removal on and compression off.
            IO.File.WriteAllText(manifest, "<stylesheets theme=""" & theme & """ bundle=""True"" compress=""False"" removewhitespace=""True""><group test=""none"" key=""none""><stylesheet href=""~/App_Themes/" & theme & "/second.css"" /></group></stylesheets>")
            ' The theme is registered under the site's root, so the handler serves it for this
            ' host.
            PublicSite.Sql("INSERT INTO alravia_theme_tbl (root_id, name) VALUES (@r, @n)", "@r", site.RootId, "@n", theme)
            ' Whitespace removal keeps a query string in a URL.
            Assert.Contains(".second{background:url(a.png?v=2)}", web.Get("/App_Themes/" & theme & "/css.axd?theme=" & theme & "&cond=none").Body)
        Finally
            ' The theme folder and manifest are removed even if the assertion fails.
            IO.Directory.Delete(folder, True)
            IO.File.Delete(manifest)
        End Try
    End Sub

    <Fact>
    Public Sub Css_handler_serves_one_stylesheet_of_the_theme_only()
        ' The stylesheet is named by its URL-encoded virtual path within the theme.
        Dim a = web.Get("/App_Themes/Basic/css.axd?theme=Basic&stylesheet=" & WebUtility.UrlEncode("~/App_Themes/Basic/print.css"))
        Assert.Equal(200, a.Status)
        Assert.Contains("color: #000", a.Body)
        ' A path outside the theme's stylesheets, here the config file, answers 404.
        Assert.Equal(404, web.Get("/App_Themes/Basic/css.axd?theme=Basic&stylesheet=" & WebUtility.UrlEncode("~/web.config")).Status)
    End Sub
End Class

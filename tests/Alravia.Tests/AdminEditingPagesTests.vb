Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A website of its own for the page-editing tests: two public master pages, a theme and a user
''' control written into the served web root, their rows in the database, and a first layout made
''' through Host/LayoutEditor.aspx (which also makes the "Home" page).
''' </summary>
Public Class EditingSite
    Implements IDisposable
    ''' <summary>
    ''' The one Http client that the constructor, Post and every test use for admin pages. The
    ''' website switch the constructor makes through Host_navigation holds only for later requests
    ''' sent through this same client.
    ''' </summary>
    Public ReadOnly Web As New Http()
    Public ReadOnly WebRoot As String = FindWebRoot()
    ''' <summary>
    ''' Dispose removes only files, so rows from earlier runs stay in the database. The tick count
    ''' keeps this domain, and the root row named after it, apart from theirs.
    ''' </summary>
    Public ReadOnly Domain As String = "ed" & DateTime.Now.Ticks.ToString() & ".test"
    ''' <summary>
    ''' Each id is filled by the constructor from Sql's text output, which VB converts on
    ''' assignment. A query that prints nothing, or several rows, therefore fails the constructor
    ''' with a cast error.
    ''' </summary>
    Public RootId, Master1, Master2, ThemeId, ControlId, GroupId, LayoutId, HomeId As Integer

    Public Sub New()
        Dim root As String = WebRoot
        ' File.WriteAllText does not create folders, so the folders come first. CreateDirectory
        ' does nothing for a folder that already exists.
        For Each d In {"Masters", "Controls", "App_Themes/EdTheme"}
            Directory.CreateDirectory(Path.Combine(root, d))
        Next
        For Each m In {"1", "2"}
            ' Both masters declare the placeholders head, main and side in that order, which the
            ' tests' ddl_cph values and cphitem_n indexes rely on. Only the "edtest master n" text
            ' tells them apart on a public page.
            File.WriteAllText(Path.Combine(root, "Masters", "edtest" & m & ".master"), "<%@ Master %><html><head runat=""server""><title></title><asp:ContentPlaceHolder ID=""head"" runat=""server"" /></head><body><p>edtest master " & m & "</p><form runat=""server""><asp:ContentPlaceHolder ID=""main"" runat=""server"" /><asp:ContentPlaceHolder ID=""side"" runat=""server"" /></form></body></html>")
        Next
        ' The tests look for the text "placed control" in the control editor and on the public
        ' page to tell that this control was rendered.
        File.WriteAllText(Path.Combine(root, "Controls", "edtest.ascx"), "<%@ Control %><p class=""edtest"">placed control</p>")
        File.WriteAllText(Path.Combine(root, "App_Themes", "EdTheme", "ed.css"), "p{}")

        ' Both statements go to one mariadb run, so LAST_INSERT_ID still sees this insert. Because
        ' of -N and -B, the only output is the new id.
        RootId = Sql("INSERT INTO alravia_root_tbl (name) VALUES ('" & Domain & "'); SELECT LAST_INSERT_ID();")
        ' Marking the domain primary for the new root is what lets the tests' public clients,
        ' whose Host is Domain, reach this website.
        Sql("INSERT INTO alravia_domain_tbl (root_id, domain_name, primary_domain) VALUES (" & RootId & ",'" & Domain & "',1)")
        Master1 = Sql("INSERT INTO alravia_mastertemplate_tbl (root_id, Name, master_virtual_path) VALUES (" & RootId & ",'Ed one','~/Masters/edtest1.master'); SELECT LAST_INSERT_ID();")
        Master2 = Sql("INSERT INTO alravia_mastertemplate_tbl (root_id, Name, master_virtual_path) VALUES (" & RootId & ",'Ed two','~/Masters/edtest2.master'); SELECT LAST_INSERT_ID();")
        ThemeId = Sql("INSERT INTO alravia_theme_tbl (root_id, name) VALUES (" & RootId & ",'EdTheme'); SELECT LAST_INSERT_ID();")
        ControlId = Sql("INSERT INTO alravia_control_tbl (component_id, root_id, Name, ascx_source) VALUES (1," & RootId & ",'Ed box','~/Controls/edtest.ascx'); SELECT LAST_INSERT_ID();")
        GroupId = Sql("INSERT INTO alravia_group_tbl (root_id, name) VALUES (" & RootId & ",'Ed group'); SELECT LAST_INSERT_ID();")
        ' This session switches to the new website (Host_navigation); only without any website
        ' does it take the new one as the admin initial root.
        Dim page = Web.Get("/Admin/Host/Layouts.aspx")
        If page.Status = 200 Then
            ' "lb_root>Domain" picks the link whose postback target contains lb_root and whose
            ' text is this domain, so the session switches to it.
            Post(page, "lb_root>" & Domain)
        Else
            ' (root_id = RootId) evaluates to 1 for this root's row and 0 for every other row. One
            ' UPDATE therefore sets the flag here and clears it everywhere else.
            Sql("UPDATE alravia_root_tbl SET admin_initial_root = (root_id = " & RootId & ")")
        End If
        Dim editor = Web.Get("/Admin/Host/LayoutEditor.aspx")
        ' Saving a new layout also makes the website's Home page. The two queries below then read
        ' the layout's id and Home's id back from the root row.
        Post(editor, "lb_save", "txt_name", "Standard", "ddl_mastertemplate", CStr(Master1))
        LayoutId = Sql("SELECT child_layout_node_id FROM alravia_root_tbl WHERE root_id=" & RootId)
        HomeId = Sql("SELECT default_node_id FROM alravia_root_tbl WHERE root_id=" & RootId)
        ' Places "Layout box" in the layout's main placeholder. New pages inherit it, which the
        ' tree-scroller test checks.
        Post(Web.Get("/Admin/Host/LayoutEditor.aspx?node=" & LayoutId), "lb_add", "ddl_cph", "main", "ctl_cphmanager$txt_name", "Layout box", "ddl_control", CStr(ControlId))
    End Sub

    ''' <summary>Removes the files written above, and the manifest the site made for EdTheme.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete passes over a file that is already absent. Directory.Delete with True
        ' removes the theme folder and the ed.css inside it.
        For Each f In {"Masters/edtest1.master", "Masters/edtest2.master", "Controls/edtest.ascx", "App_Data/ThemeManifests/EdTheme_theme.manifest"}
            File.Delete(Path.Combine(WebRoot, f))
        Next
        Directory.Delete(Path.Combine(WebRoot, "App_Themes", "EdTheme"), True)
    End Sub

    ''' <summary>The served web root: the folder webroot above the tests' own folder.</summary>
    Public Shared Function FindWebRoot() As String
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "webroot"))
            ' BaseDirectory ends with "/", and GetDirectoryName of "a/b/" is still "a/b". Trimming
            ' first makes each pass rise one level, e.g. /x/tests/bin/Debug/ goes to /x/tests/bin
            ' and then to /x/tests.
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Return Path.Combine(root, "webroot")
    End Function

    Public Shared Function Sql(ByVal q As String) As String
        Dim p As New Process()
        ' -N drops the column names and -B prints plain tab-separated rows, so a single value
        ' comes back as just itself. The query goes in on stdin, so several statements can be sent
        ' at once.
        p.StartInfo = New ProcessStartInfo("mariadb", "-h127.0.0.1 -ualravia -palravia -N -B alravia") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        p.Start()
        p.StandardInput.Write(q)
        p.StandardInput.Close()
        ' Standard output is read to the end before WaitForExit, so a large result cannot fill the
        ' pipe and stall both processes. Trim removes the final newline, but rows keep the
        ' newlines between them.
        Dim o As String = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        ' A failing statement raises an exception carrying mariadb's error text, so a test fails
        ' at the query itself rather than on a later assertion.
        If p.ExitCode <> 0 Then Throw New Exception(p.StandardError.ReadToEnd())
        Return o
    End Function

    ''' <summary>The status and, for an error page, its exception text.</summary>
    Public Shared Function Brief(ByVal a As Http.Answer) As String
        ' Tags and runs of whitespace become single spaces, leaving the page's text on one line
        ' for an assertion message.
        Dim t As String = Regex.Replace(a.Body, "<[^>]*>|\s+", " ")
        ' The excerpt starts 100 characters before the first "Exception", or at 0 when there is
        ' none (IndexOf gives -1), and runs at most 1500 characters. Example: 3000 characters with
        ' "Exception" at 400 gives characters 300 to 1799.
        Return a.Status & " " & a.Url & " " & t.Substring(Math.Max(0, t.IndexOf("Exception") - 100), Math.Min(1500, t.Length - Math.Max(0, t.IndexOf("Exception") - 100)))
    End Function

    ''' <summary>The full name of the field whose name ends with $suffix.</summary>
    Public Shared Function Name(ByVal page As Http.Answer, ByVal suffix As String) As String
        ' ASP.NET joins naming-container ids with "$", so "txt_name" matches
        ' "ctl00$main$txt_name". The suffix must follow a "$", and when two fields end the same
        ' way the first one in the page wins.
        Dim m As Match = Regex.Match(page.Body, "name=""([^""]*\$" & Regex.Escape(suffix) & ")""")
        Assert.True(m.Success, "no field " & suffix & " in " & page.Url)
        Return m.Groups(1).Value
    End Function

    ''' <summary>
    ''' The postback target of a link: "scope&gt;text" is the link showing text whose target
    ''' contains scope; otherwise the target that ends with $spec.
    ''' </summary>
    Public Shared Function Target(ByVal page As Http.Answer, ByVal spec As String) As String
        ' Accepts the apostrophe either raw or HTML-encoded as &#39; or &#039;, since the postback
        ' call inside an href can come out in any of these forms.
        Dim q As String = "(?:'|&#39;|&#039;)"
        Dim p() As String = spec.Split(">"c)
        ' With "scope>text", the captured target contains scope and the anchor's text is exactly
        ' text; "dwiz>Delete" is the Delete link of a dwiz control. Otherwise the target must end
        ' with "$spec", and quotes escaped with a backslash inside script are allowed.
        Dim m As Match = If(p.Length = 2,
            Regex.Match(page.Body, "__doPostBack\(" & q & "([^'&]*" & Regex.Escape(p(0)) & "[^'&]*)" & q & "[^>]*>" & Regex.Escape(p(1)) & "</a>"),
            Regex.Match(page.Body, "__doPostBack\(\\?" & q & "([^'&\\]*\$" & Regex.Escape(spec) & ")\\?" & q))
        Assert.True(m.Success, "no link " & spec & " in " & page.Url)
        Return m.Groups(1).Value
    End Function

    ''' <summary>What a browser posts besides the hidden fields: text boxes, ticked boxes, chosen options.</summary>
    Public Shared Function Form(ByVal page As Http.Answer) As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        ' Hidden and other input types are not taken here. Disabled fields are skipped, and an
        ' unticked box is left out, both as a browser does.
        For Each m As Match In Regex.Matches(page.Body, "<input[^>]*type=""(text|checkbox)""[^>]*>")
            Dim n As Match = Regex.Match(m.Value, "name=""([^""]*)""")
            If Not n.Success OrElse m.Value.Contains("disabled=") Then Continue For
            If m.Groups(1).Value = "checkbox" Then
                If m.Value.Contains("checked=") Then f(n.Groups(1).Value) = "on"
            Else
                ' The value is HTML-decoded so it posts as typed. An input with no value attribute
                ' posts an empty string, because a failed match's group is "".
                f(n.Groups(1).Value) = Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        ' Singleline lets the body of a select or textarea span several lines. The backreference
        ' \1 closes the same element that opened.
        For Each m As Match In Regex.Matches(page.Body, "<(select|textarea)[^>]*name=""([^""]*)""([^>]*)>(.*?)</\1>", RegexOptions.Singleline)
            If m.Groups(3).Value.Contains("disabled=") Then Continue For
            If m.Groups(1).Value = "textarea" Then
                ' A browser drops a newline placed right after the opening textarea tag, so the
                ' leading CR and LF are trimmed to post the same text.
                f(m.Groups(2).Value) = Net.WebUtility.HtmlDecode(m.Groups(4).Value.TrimStart(ControlChars.Cr, ControlChars.Lf))
            Else
                ' Only the attribute order selected="selected" value="..." is recognised as
                ' chosen. Without it, the first option is posted, as a browser does for a
                ' single-choice list. A list with no options posts nothing.
                Dim o As Match = Regex.Match(m.Groups(4).Value, "<option selected=""selected"" value=""([^""]*)""")
                If Not o.Success Then o = Regex.Match(m.Groups(4).Value, "<option[^>]*value=""([^""]*)""")
                If o.Success Then f(m.Groups(2).Value) = Net.WebUtility.HtmlDecode(o.Groups(1).Value)
            End If
        Next
        Return f
    End Function

    ''' <summary>
    ''' Posts the page back as a browser would, to the link named by link (see Target), with
    ''' fields given as name suffix, value pairs (Nothing leaves the field out), and follows one
    ''' redirect.
    ''' </summary>
    Public Function Post(ByVal page As Http.Answer, ByVal link As String, ByVal ParamArray fields() As String) As Http.Answer
        Dim f As Dictionary(Of String, String) = Form(page)
        For i As Integer = 0 To fields.Length - 1 Step 2
            ' The fields come in pairs of name suffix and value, each resolved through Name, so an
            ' unknown suffix fails the test. A value of "" still posts the field, empty, which the
            ' tests use to untick boxes.
            If fields(i + 1) Is Nothing Then f.Remove(Name(page, fields(i))) Else f(Name(page, fields(i))) = fields(i + 1)
        Next
        ' A link of Nothing posts an empty event target, which is a plain submit.
        Dim a = Web.PostBack(page, If(link Is Nothing, "", Target(page, link)), f)
        ' Only one redirect is followed, resolved against the answer's own Url so that a relative
        ' Location works. Any final status but 200 fails with Brief's excerpt.
        If a.Status = 302 Then a = Web.Get(New Uri(New Uri(a.Url), a.Headers("Location")).ToString())
        Assert.True(a.Status = 200, Brief(a))
        Return a
    End Function
End Class

Public Class AdminEditingPagesTests
    Implements IClassFixture(Of EditingSite)

    Private ReadOnly s As EditingSite
    ''' <summary>
    ''' As an xUnit class fixture, one EditingSite is made before the first test of this class and
    ''' disposed after the last. All these tests therefore share one website, its layout and its
    ''' Home page.
    ''' </summary>
    Public Sub New(ByVal site As EditingSite)
        s = site
    End Sub

    Private Function Q(ByVal sql As String) As String
        Return EditingSite.Sql(sql)
    End Function
    ''' <summary>
    ''' The field text is spliced into the SELECT, so it can be any SQL expression, such as IFNULL
    ''' or CONCAT, over the node's row.
    ''' </summary>
    Private Function Node(ByVal id As Integer, ByVal field As String) As String
        Return Q("SELECT " & field & " FROM alravia_node_tbl WHERE node_id=" & id)
    End Function
    Private Function Designer(ByVal id As Integer) As Http.Answer
        Return s.Web.Get("/Admin/Site/Designer.aspx?node=" & id)
    End Function

    ''' <summary>Adds a page through the tree scroller, beside (or beneath) the given page; returns its id.</summary>
    Private Function AddPage(ByVal beside As Integer, ByVal text As String, Optional ByVal beneath As Boolean = False) As Integer
        Dim d = Designer(beside)
        ' k is the position of the breadcrumb link ending in node=beside, taken as its repeater
        ' item. For Team beneath About, the breadcrumb is About then Team, so k=1 gives "ctl01".
        Dim k As Integer = Array.IndexOf(Regex.Matches(d.Body, "id=""[^""]*rpt_breadcrumb_(ctl\d+)_hyp_node""[^>]*href=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(2).Value.EndsWith("node=" & beside)).ToArray(), True)
        d = s.Post(d, "rpt_breadcrumb$ctl" & k.ToString("00") & "$lb_open_nodeform")
        Assert.Contains("beside " & Node(beside, "menu_item_text"), d.Body)
        ' Switching the form to a sub-page is what makes the new page a child of beside rather
        ' than its sibling.
        If beneath Then d = s.Post(d, "lb_addref_subpage")
        Dim f = EditingSite.Form(d)
        f(EditingSite.Name(d, "treescroller$txt_menu_item_text")) = text
        ' PostBack is called directly rather than through Post, because Post would follow the
        ' redirect and the new page's id appears only in the 302's Location, e.g.
        ' Designer.aspx?node=57.
        Dim a = s.Web.PostBack(d, EditingSite.Target(d, "lb_add_node"), f)
        Assert.Equal(302, a.Status)
        Return CInt(Regex.Match(a.Headers("Location"), "Designer\.aspx\?node=(\d+)").Groups(1).Value)
    End Function

    <Fact>
    Public Sub LayoutEditorCreatesEditsAndPlacesControls()
        ' These check what the constructor's first layout save made: Home pointing at the layout,
        ' the layout flag, and a current ('c') publish row.
        Assert.Equal("Home", Node(s.HomeId, "menu_item_text"))
        Assert.Equal(CStr(s.LayoutId), Node(s.HomeId, "child_layout_node_id"))
        Assert.Equal("1", Node(s.LayoutId, "layout"))
        Assert.NotEqual("0", Q("SELECT COUNT(*) FROM alravia_publish_tbl WHERE publish_type='c' AND root_id=" & s.RootId))
        Dim e = s.Web.Get("/Admin/Host/LayoutEditor.aspx?node=" & s.LayoutId)
        e = s.Post(e, "lb_save", "txt_name", "Standard", "ddl_theme", CStr(s.ThemeId), "ddl_child_layout", CStr(s.LayoutId))
        Assert.Equal("Layout: Standard", Node(s.LayoutId, "page_title"))
        Assert.Equal(CStr(s.ThemeId), Node(s.LayoutId, "theme_id"))
        ' A second layout, made the website's layout, then the first one again.
        Dim second = s.Post(s.Web.Get("/Admin/Host/LayoutEditor.aspx"), "lb_save", "txt_name", "Second", "ddl_mastertemplate", CStr(s.Master1))
        ' Post followed the save's redirect, so the final Url carries the new layout's node id.
        Dim secondId As Integer = Regex.Match(second.Url, "node=(\d+)").Groups(1).Value
        ' Making a layout does not change the website's layout; only ticking chk_root_layout does,
        ' as the next lines show.
        Assert.Equal(CStr(s.LayoutId), Q("SELECT child_layout_node_id FROM alravia_root_tbl WHERE root_id=" & s.RootId))
        s.Post(second, "lb_save", "txt_name", "Second", "chk_root_layout", "on")
        Assert.Equal(CStr(secondId), Q("SELECT child_layout_node_id FROM alravia_root_tbl WHERE root_id=" & s.RootId))
        ' The first layout is made the website's layout again because all tests share this site.
        ' AddPage and the later tests expect new pages to take its "Layout box".
        s.Post(s.Web.Get("/Admin/Host/LayoutEditor.aspx?node=" & s.LayoutId), "lb_save", "txt_name", "Standard", "chk_root_layout", "on")
        Assert.Equal(CStr(s.LayoutId), Q("SELECT child_layout_node_id FROM alravia_root_tbl WHERE root_id=" & s.RootId))
        ' Place a control in the layout.
        e = s.Web.Get("/Admin/Host/LayoutEditor.aspx?node=" & s.LayoutId)
        ' ">main<" is an option of the placeholder list, read from master 1, which the layout
        ' uses.
        Assert.Contains(">main<", e.Body)
        e = s.Post(e, "lb_add", "ddl_cph", "main", "ctl_cphmanager$txt_name", "Layout box 2", "ddl_control", CStr(s.ControlId))
        Assert.Equal("main", Q("SELECT contentplaceholder FROM alravia_nodecontrol_tbl WHERE Name='Layout box 2' AND node_id=" & s.LayoutId))
        Assert.Contains("Layout box 2", e.Body)
        ' A node-managing component of another website leaves this one's save on "Core".
        Dim other As String = Q("INSERT INTO alravia_root_tbl (name) VALUES ('ed other'); SELECT LAST_INSERT_ID();")
        Q("INSERT INTO alravia_component_tbl (component_id, root_id, name, manages_node) VALUES (" & (CInt(other) + 200000) & "," & other & ",'Ed other',1)")
        Try
            ' Post itself asserts status 200, so the save must still succeed while another website
            ' has a node-managing component.
            s.Post(s.Web.Get("/Admin/Host/LayoutEditor.aspx?node=" & s.LayoutId), "lb_save", "txt_name", "Standard")
        Finally
            ' Finally removes the other website even when the save fails, so no other test sees
            ' it.
            Q("DELETE FROM alravia_component_tbl WHERE root_id=" & other & "; DELETE FROM alravia_root_tbl WHERE root_id=" & other)
        End Try
    End Sub

    <Fact>
    Public Sub LayoutListOpensEditorsAndDeletesOnlyUnusedLayouts()
        Dim unused = s.Post(s.Web.Get("/Admin/Host/LayoutEditor.aspx"), "lb_save", "txt_name", "Unused", "ddl_mastertemplate", CStr(s.Master1))
        Dim unusedId As String = Regex.Match(unused.Url, "node=(\d+)").Groups(1).Value
        Dim l = s.Web.Get("/Admin/Host/Layouts.aspx")
        Assert.Contains("LayoutEditor.aspx?node=" & s.LayoutId, l.Body)
        Assert.Contains("LayoutEditor.aspx?node=" & unusedId, l.Body)
        ' Splitting on "<li>" leaves the text before the first row at index 0. Row n of the
        ' repeater is therefore at index n+1, hence the -1 below.
        Dim rows = Regex.Split(l.Body.Substring(l.Body.IndexOf("class=""layouts""")), "<li>")
        Dim row = rows.First(Function(r) r.Contains("node=" & unusedId & """"))
        Dim dwiz As String = "rpt$ctl" & (Array.IndexOf(rows, row) - 1).ToString("00") & "$dwiz>Delete"
        ' The same Delete link is posted twice: once to start the delete, and once for the link of
        ' that name shown in its place.
        l = s.Post(s.Post(l, dwiz), dwiz)
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_node_tbl WHERE node_id=" & unusedId))
        Assert.Equal("1", Q("SELECT COUNT(*) FROM alravia_node_tbl WHERE node_id=" & s.LayoutId))
    End Sub

    <Fact>
    Public Sub TreeScrollerShowsTheTreeAndAddsPagesBesideAndBeneath()
        Dim about = AddPage(s.HomeId, "About")
        ' A page added beside Home has no parent, so its NULL parent_id reads as 0.
        Assert.Equal("0", Node(about, "IFNULL(parent_id,0)"))
        Dim team = AddPage(about, "Team", beneath:=True)
        Assert.Equal(CStr(about), Node(team, "parent_id"))
        ' The new page takes its child layout's controls.
        Assert.Contains("Layout box", Q("SELECT GROUP_CONCAT(Name) FROM alravia_nodecontrol_tbl WHERE node_id=" & team))
        Dim d = Designer(team)
        ' Opened for About, then for Team, the add form names Team.
        Assert.Contains("beside Team", s.Post(s.Post(d, "rpt_breadcrumb$ctl00$lb_open_nodeform"), "rpt_breadcrumb$ctl01$lb_open_nodeform").Body)
        Assert.Contains("Designer.aspx?node=" & about, d.Body)
        Assert.Contains("BranchPages.aspx?node=" & about, d.Body)
        Assert.Contains("BranchPages.aspx?node=0", d.Body)
        ' Expanding About in Home's tree lists About's sub-pages.
        d = Designer(s.HomeId)
        ' The closing quote stops node=12 from also matching node=123.
        Assert.DoesNotContain("Designer.aspx?node=" & team & """", d.Body)
        Assert.Contains("Designer.aspx?node=" & team & """", s.Post(d, "lbexpand" & team).Body)
    End Sub

    <Fact>
    Public Sub MovingAPageSwapsItsSortOrderWithItsNeighbour()
        Dim parent = AddPage(s.HomeId, "Order")
        Dim a = AddPage(parent, "First", beneath:=True), b = AddPage(parent, "Second", beneath:=True)
        Dim sa = Node(a, "sort_order"), sb = Node(b, "sort_order")
        ' ctl00 is First, the lower sort order. Moving it down swaps the two stored values rather
        ' than renumbering.
        Dim l = s.Post(s.Web.Get("/Admin/Site/BranchPages.aspx?node=" & parent), "rpt_pages$ctl00$lb_movedown")
        Assert.Equal(sb & "|" & sa, Node(a, "sort_order") & "|" & Node(b, "sort_order"))
        Assert.True(l.Body.IndexOf(">Second<") < l.Body.IndexOf(">First<"))
        ' After the swap First is listed second (ctl01), so moving it up restores both values.
        s.Post(l, "rpt_pages$ctl01$lb_moveup")
        Assert.Equal(sa & "|" & sb, Node(a, "sort_order") & "|" & Node(b, "sort_order"))
    End Sub

    <Fact>
    Public Sub RenamingAPageMovesItsPublicAddress()
        Dim p = AddPage(s.HomeId, "Old name")
        Dim pub As New Http() With {.Host = s.Domain}
        ' The old address is read before the rename so it can be checked to give 404 afterwards.
        Dim before = Node(p, "virtual_path_rewritten")
        Assert.Equal(200, pub.Get(before).Status)
        s.Post(Designer(p), "nodeheader$lb_save", "nodeheader$txt_menu_item_text", "New name", "txt_slug", "new-name")
        Dim after = Node(p, "virtual_path_rewritten")
        ' The slug becomes the page's new address, e.g. "new-name" gives /new-name.aspx.
        Assert.Equal("/new-name.aspx", after)
        Assert.Equal(200, pub.Get(after).Status)
        Assert.Equal(404, pub.Get(before).Status)
    End Sub

    <Fact>
    Public Sub ALayoutInUseOffersNoDelete()
        Dim l = s.Web.Get("/Admin/Host/Layouts.aspx")
        ' The layout is in use because Home and every page added by the tests name it as their
        ' child layout.
        Dim used = Regex.Split(l.Body.Substring(l.Body.IndexOf("class=""layouts""")), "<li>").First(Function(r) r.Contains("node=" & s.LayoutId & """"))
        Assert.Contains("In use", used)
        Assert.DoesNotContain("dwiz", used)
    End Sub

    <Fact>
    Public Sub BranchPagesListsTogglesAndSortsPages()
        Dim parent = AddPage(s.HomeId, "Branch")
        Dim a = AddPage(parent, "Alpha", beneath:=True), b = AddPage(parent, "Beta", beneath:=True)
        Dim url = "/Admin/Site/BranchPages.aspx?node=" & parent
        Dim l = s.Web.Get(url)
        Assert.Contains("Designer.aspx?node=" & a, l.Body)
        For Each flag In {"display", "display_in_lists", "display_in_menus"}
            Dim before = Node(a, flag)
            ' Each flag link acts on the first row, Alpha, and must flip the stored value
            ' whichever way it stood.
            l = s.Post(l, "rpt_pages$ctl00$lb_" & flag)
            Assert.NotEqual(before, Node(a, flag))
        Next
        ' lb_sort saves every row's sort-order box at once: 7 for Alpha and 3 for Beta.
        l = s.Post(l, "lb_sort", "rpt_pages$ctl00$txt_sortorder", "7", "rpt_pages$ctl01$txt_sortorder", "3")
        Assert.Equal("7|3", Node(a, "sort_order") & "|" & Node(b, "sort_order"))
    End Sub

    <Fact>
    Public Sub NodeHeaderEditsTypeNamesLinksAndDeletes()
        Dim p = AddPage(s.HomeId, "Header page")
        Dim d = Designer(p)
        Assert.Contains("Alravia ID: </span>" & p, d.Body)
        Assert.Matches("hyp_preview""[^>]*href=""[^""]+", d.Body)
        ' Node types are picked by their position in the type repeater: ctl01 stores type 2, and
        ' ctl00 stores type 1.
        d = s.Post(d, "rpt_node_type$ctl01$lb_node_type")
        Assert.Equal("2", Node(p, "node_type_id"))
        d = s.Post(d, "rpt_node_type$ctl00$lb_node_type")
        Assert.Equal("1", Node(p, "node_type_id"))
        d = s.Post(d, "nodeheader$lb_save", "nodeheader$txt_menu_item_text", "Renamed", "txt_slug", "renamed-page")
        Assert.Equal("Renamed", Node(p, "menu_item_text"))
        Assert.Contains("renamed-page", Node(p, "virtual_path_rewritten"))
        d = s.Post(d, "lht_page_link_text>Save", "lht_page_link_text$txt", "Link text")
        d = s.Post(d, "lht_short_description>Save", "lht_short_description$txt", "Short words")
        Assert.Equal("Link text|Short words", Node(p, "CONCAT(page_link_text,'|',short_description)"))
        ' The third type, ctl02, is chosen before the external URL is saved.
        d = s.Post(d, "rpt_node_type$ctl02$lb_node_type")
        d = s.Post(d, "lb_save_external_url", "txt_external_url", "http://example.org/", "ddl_link_target", "_blank")
        Assert.Equal("http://example.org/|_blank", Node(p, "CONCAT(external_url,'|',external_target)"))
        d = s.Post(d, "dwiz>Delete this page")
        ' PostBack is called directly so the 302 that answers the confirmed delete can be checked
        ' as it is.
        Dim gone = s.Web.PostBack(d, EditingSite.Target(d, "dwiz>Delete"), EditingSite.Form(d))
        Assert.Equal(302, gone.Status)
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_node_tbl WHERE node_id=" & p))
    End Sub

    <Fact>
    Public Sub PageSettingsSavesFlagsTextsChoicesGroupsAndTags()
        Dim p = AddPage(s.HomeId, "Settings page")
        Dim d = Designer(p)
        For Each flag In {"display_in_menus", "display_in_lists", "display"}
            Dim before = Node(p, flag)
            ' Each box posts back on its own. Posting "" unticks it and "on" ticks it, opposite to
            ' the stored value.
            d = s.Post(d, "chk_" & flag, "chk_" & flag, If(before = "1", "", "on"))
            Assert.NotEqual(before, Node(p, flag))
        Next
        d = s.Post(d, "lht_change_image>Save", "lht_change_image$txt", "/uploads/main.jpg")
        ' The one image editor saves the main photo first. lb_view_image switches it to the
        ' thumbnail, so the second save lands there.
        d = s.Post(d, "lb_view_image")
        d = s.Post(d, "lht_change_image>Save", "lht_change_image$txt", "/uploads/thumb.jpg")
        Assert.Equal("/uploads/main.jpg|/uploads/thumb.jpg", Node(p, "CONCAT(main_photo,'|',thumbnail)"))
        d = s.Post(d, "lb_save_pd", "txt_publish_date", "2020-03-04")
        Assert.StartsWith("2020-03-04", Node(p, "publish_date"))
        For Each f In {"page_title", "meta_keywords", "meta_description", "meta_abstract", "meta_author", "meta_robots", "meta_copyright", "menu_item_css", "page_link_css", "link_title", "link_rel", "anchor_name"}
            d = s.Post(d, "lht_" & f & ">Save", "lht_" & f & "$txt", "v " & f)
            ' The anchor_name editor stores into the page_anchor column.
            Assert.Equal("v " & f, Node(p, If(f = "anchor_name", "page_anchor", f)))
        Next
        d = s.Post(d, "lhddl_sitemap_url_priority>Save", "lhddl_sitemap_url_priority$ddl", "0.0")
        ' Form's chosen-option match depends on this exact markup, which also shows the 0.0 choice
        ' was stored.
        Assert.Contains("<option selected=""selected"" value=""0.0"">", Designer(p).Body)
        d = s.Post(d, "lhddl_sitemap_url_priority>Save", "lhddl_sitemap_url_priority$ddl", "0.8")
        d = s.Post(d, "lhddl_sitemap_change_frequency>Save", "lhddl_sitemap_change_frequency$ddl", "weekly")
        d = s.Post(d, "lhddl_child_sort>Save", "lhddl_child_sort$ddl", "1")
        d = s.Post(d, "lhddl_child_layout>Save", "lhddl_child_layout$ddl", CStr(s.LayoutId))
        ' Stored forms: 0.8 reads back as 0.80, and weekly as w.
        Assert.Equal("0.80|w|1|" & s.LayoutId, Node(p, "CONCAT(sitemap_url_priority,'|',sitemap_change_frequency,'|',child_sort_type_id,'|',child_layout_node_id)"))
        d = s.Post(d, "lhddl_groups>Save", "lhddl_groups$ddl", CStr(s.GroupId))
        Assert.Equal("1", Q("SELECT COUNT(*) FROM alravia_nodegroup_xref WHERE node_id=" & p))
        d = s.Post(d, "rpt_groups$ctl00$lb_delete_group")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_nodegroup_xref WHERE node_id=" & p))
        ' "red blue" makes two tags, and deleting the first leaves one, as the count below checks.
        d = s.Post(d, "lht_add_tag>Save", "lht_add_tag$txt", "red blue")
        Assert.Contains(">blue<", d.Body)
        d = s.Post(d, "rpt_tags$ctl00$lb_delete_tag")
        Assert.Equal("1", Q("SELECT COUNT(*) FROM alravia_taggedentity_xref x JOIN alravia_node_tbl n ON n.entity_key=x.entity_key WHERE n.node_id=" & p))
        ' Managing by publishing ties the page's controls to the current publish and copies them into
        ' the working publish; unmanaging frees them and drops the copies.
        Dim current As String = "SELECT COUNT(*) FROM alravia_nodecontrol_tbl c JOIN alravia_publish_tbl b ON b.publish_id=c.publish_id WHERE b.publish_type='c' AND c.node_id=" & p
        ' The same count over the working ('w') publish.
        Dim working As String = current.Replace("'c'", "'w'")
        d = s.Post(d, "chk_managed_on_publish", "chk_managed_on_publish", "on")
        Assert.Equal("1", Node(p, "managed_on_publish"))
        Assert.NotEqual("0", Q(current))
        ' Equal counts mean each control tied to the current publish has its copy in the working
        ' one.
        Assert.Equal(Q(current), Q(working))
        d = s.Post(d, "chk_managed_on_publish", "chk_managed_on_publish", "")
        Assert.Equal("0|0|0", Node(p, "managed_on_publish") & "|" & Q(current) & "|" & Q(working))
    End Sub

    <Fact>
    Public Sub ContentPlaceHolderManagerPlacesMovesEditsAndRemovesControls()
        Dim p = AddPage(s.HomeId, "Controls page")
        Dim d = Designer(p)
        Assert.Contains("Unused Controls (Orphaned)", d.Body)
        For Each n In {"Box A", "Box B"}
            d = s.Post(d, "lb_add", "ddl_cph", "side", "cphmanager$txt_name", n, "ddl_control", CStr(s.ControlId))
        Next
        Dim side As String = "SELECT COUNT(*) FROM alravia_nodecontrol_tbl WHERE contentplaceholder='side' AND node_id=" & p
        Assert.Equal("2", Q(side))
        ' Placeholders in master order: head, main, side (cphitem_2), then the orphaned row.
        Dim order As String = Q("SELECT sort_order FROM alravia_nodecontrol_tbl WHERE Name='Box B' AND node_id=" & p)
        ' Box B is the second control in side (ctl01). Moving it up trades sort orders with Box A,
        ' so B takes A's place one lower and A takes B's old value.
        d = s.Post(d, "cphitem_2$rpt_controls$ctl01$lb_sortup")
        Assert.Equal(CStr(CInt(order) - 1), Q("SELECT sort_order FROM alravia_nodecontrol_tbl WHERE Name='Box B' AND node_id=" & p))
        Assert.Equal(order, Q("SELECT sort_order FROM alravia_nodecontrol_tbl WHERE Name='Box A' AND node_id=" & p))
        Assert.True(d.Body.IndexOf(">Box B<") < d.Body.IndexOf(">Box A<"), "Box B did not move up")
        ' Box B now lists first (ctl00), and its editor shows the control's own output.
        d = s.Post(d, "cphitem_2$rpt_controls$ctl00$lb_call_editor")
        Assert.Contains("placed control", d.Body)
        d = s.Post(Designer(p), "cphitem_2$rpt_controls$ctl00$lb_move")
        ' The placeholder list posts back when changed, so the link target is the list itself.
        d = s.Post(d, "cphitem_2$rpt_controls$ctl00$ddl_cph", "cphitem_2$rpt_controls$ctl00$ddl_cph", "main")
        Assert.Equal("1", Q(side))
        ' Moved to "unused", a control is listed in the orphaned row (cphitem_3) and can be deleted there.
        d = s.Post(d, "cphitem_2$rpt_controls$ctl00$lb_move")
        ' The orphaned entry's value is read from the page rather than fixed here.
        d = s.Post(d, "cphitem_2$rpt_controls$ctl00$ddl_cph", "cphitem_2$rpt_controls$ctl00$ddl_cph", Regex.Match(d.Body, "value=""([^""]*)"">Unused Controls \(Orphaned\)<").Groups(1).Value)
        Assert.Equal("0", Q(side))
        d = s.Post(s.Post(d, "cphitem_3$rpt_controls$ctl00$dwiz>Delete"), "cphitem_3$rpt_controls$ctl00$dwiz>Delete")
        ' After the delete, a single box remains, so GROUP_CONCAT yields just "main".
        Assert.Equal("main", Q("SELECT GROUP_CONCAT(contentplaceholder) FROM alravia_nodecontrol_tbl WHERE Name LIKE 'Box _' AND node_id=" & p))
        d = s.Post(d, "lhddl_theme>Save", "lhddl_theme$ddl", CStr(s.ThemeId))
        Assert.Equal(CStr(s.ThemeId), Node(p, "theme_id"))
        d = s.Post(d, "lhddl_masterpage>Save", "lhddl_masterpage$ddl", CStr(s.Master2))
        Assert.Equal(CStr(s.Master2), Node(p, "master_template_id"))
        ' Once the page is managed by publishing (here from a second window), a change of its
        ' master page waits as a publish task.
        Dim other = Designer(p)
        d = s.Post(d, "chk_managed_on_publish", "chk_managed_on_publish", "on")
        s.Post(other, "lhddl_masterpage>Save", "lhddl_masterpage$ddl", CStr(s.Master1))
        Assert.Equal(CStr(s.Master2), Node(p, "master_template_id"))
        Assert.Equal("setmasterpage node_id=" & p & ",master_template_id=" & s.Master1, Q("SELECT CONCAT(t.task,' ',t.parameter_list) FROM alravia_publishtask_tbl t JOIN alravia_publish_tbl b ON b.publish_id=t.publish_id WHERE b.root_id=" & s.RootId))
    End Sub

    <Fact>
    Public Sub EndToEndAPageMadeHereShowsOnThePublicSite()
        Dim p = AddPage(s.HomeId, "Public page")
        Dim d = Designer(p)
        d = s.Post(d, "lb_add", "ddl_cph", "main", "cphmanager$txt_name", "Public box", "ddl_control", CStr(s.ControlId))
        d = s.Post(d, "lht_page_title>Save", "lht_page_title$txt", "The public title")
        d = s.Post(d, "lht_meta_keywords>Save", "lht_meta_keywords$txt", "kw1, kw2")
        d = s.Post(d, "lhddl_theme>Save", "lhddl_theme$ddl", CStr(s.ThemeId))
        d = s.Post(d, "lhddl_masterpage>Save", "lhddl_masterpage$ddl", CStr(s.Master2))
        d = s.Post(d, "nodeheader$lb_save", "nodeheader$txt_menu_item_text", "Public page", "txt_slug", "public-page")
        Dim pub As New Http() With {.Host = s.Domain}
        ' The public client, whose Host is the site's domain, requests the page's rewritten
        ' address. Every change made above must show in its output.
        Dim page = pub.Get(Node(p, "virtual_path_rewritten"))
        Assert.Equal(200, page.Status)
        Assert.Contains("edtest master 2", page.Body)
        ' The theme's stylesheet is linked from the page, which shows the page took the theme.
        Assert.Contains("App_Themes/EdTheme/ed.css", page.Body)
        Assert.Matches("<title>\s*The public title\s*</title>", page.Body)
        Assert.Matches("<meta[^>]*content=""kw1, kw2""", page.Body)
        Assert.Contains("placed control", page.Body)
    End Sub
End Class

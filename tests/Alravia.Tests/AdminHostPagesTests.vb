Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A website of its own for the host-page tests, with a domain, chosen for this session through the
''' host navigation's website switch; plus the helpers that post the admin pages back as a browser would.
''' </summary>
Public Class HostPagesSite
    Implements IDisposable
    ''' <summary>
    ''' Shared by every test in AdminHostPagesTests: the website switch made in the constructor
    ''' belongs to this session, so only requests sent through this object see the test website as
    ''' the current one.
    ''' </summary>
    Public ReadOnly Web As New Http()
    ''' <summary>
    ''' Unique on each run because it comes from the clock's ticks. It is used as the website name
    ''' and domain prefix, and inside every file and folder name the tests create, which is how
    ''' Dispose finds them again.
    ''' </summary>
    Public ReadOnly Tag As String = "hp" & DateTime.Now.Ticks.ToString()
    ''' <summary>
    ''' Base folder for WebFile in the tests and for the clean-up in Dispose.
    ''' </summary>
    Public ReadOnly WebRoot As String
    ''' <summary>
    ''' Sql returns a string; VB's implicit conversion turns the new id into this Integer.
    ''' </summary>
    Public ReadOnly RootId As Integer

    ''' <summary>
    ''' Order matters: the website and its domain must exist in the database before the host
    ''' navigation can list them and switch to them.
    ''' </summary>
    Public Sub New()
        WebRoot = EditingSite.FindWebRoot()
        ' Two statements in one call: the insert, then LAST_INSERT_ID(), which returns the id of
        ' that insert on the same connection.
        RootId = Sql("INSERT INTO alravia_root_tbl (name) VALUES ('" & Tag & "'); SELECT LAST_INSERT_ID();")
        ' The domain is marked primary, so the new website has a primary domain from the start.
        Sql("INSERT INTO alravia_domain_tbl (root_id, domain_name, primary_domain) VALUES (" & RootId & ",'" & Tag & ".test',1)")
        ' Without any default website the admin has none to open on; then this one is made the default.
        If Sql("SELECT COUNT(*) FROM alravia_root_tbl WHERE admin_initial_root=1") = "0" Then Sql("UPDATE alravia_root_tbl SET admin_initial_root=1 WHERE root_id=" & RootId)
        ' Any host page that shows the navigation will do here; the current website is shown in
        ' <strong>.
        Dim p = Web.Get("/Admin/Host/PingServices.aspx")
        ' If the session already has this website selected, nothing is posted. Otherwise the
        ' navigation link showing Tag, inside an lb_root target, is posted back.
        If Not p.Body.Contains("<strong>" & Tag & "</strong>") Then p = Post(Web, p, "lb_root>" & Tag)
        ' Fails the whole fixture if the switch did not take, so no test runs against another
        ' website.
        Assert.Contains("<strong>" & Tag & "</strong>", p.Body)
    End Sub

    ''' <summary>Removes the files and folders the tests made in the web root (their names hold Tag).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Each of these folders must exist under the web root, because
        ' Directory.GetFileSystemEntries throws for a missing directory. Rows the tests left in
        ' the database are not touched here.
        For Each d In {"Masters", "Controls", "App_Themes", "uploads", "App_Data/ThemeManifests"}
            ' The pattern only matches entries directly in each folder. An example is the theme
            ' folder "Hp" & Tag in App_Themes, which contains Tag.
            For Each f In Directory.GetFileSystemEntries(Path.Combine(WebRoot, d), "*" & Tag & "*")
                ' Folders are removed with everything inside them; plain files are deleted one by
                ' one.
                If Directory.Exists(f) Then Directory.Delete(f, True) Else File.Delete(f)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every query result comes back as a string, so the tests compare counts and ids as text, such
    ''' as "0" or "1".
    ''' </summary>
    Public Shared Function Sql(ByVal q As String) As String
        Return EditingSite.Sql(q)
    End Function

    ''' <summary>
    ''' The postback target of a link: "scope&gt;text" is the first link showing text whose target contains
    ''' scope, found after the text given as after; otherwise the target ending with $spec.
    ''' </summary>
    Public Shared Function Target(ByVal page As Http.Answer, ByVal spec As String, Optional ByVal after As String = Nothing) As String
        ' When after is given, it must occur in the body. Otherwise IndexOf gives -1 and Substring
        ' throws. The search then starts at the first occurrence, so the first matching link after
        ' that text wins.
        Dim body As String = page.Body.Substring(If(after Is Nothing, 0, page.Body.IndexOf(after)))
        ' Exactly one ">" selects the scope-and-text form. With none, or with more than one, the
        ' whole spec is treated as a target suffix.
        Dim p() As String = spec.Split(">"c)
        ' The pattern opens at either postback script call and takes an optional backslash and a
        ' quote in any of its raw or HTML-encoded forms. It then starts capture group 1, the
        ' target, which the two patterns below close.
        Dim t As String = "(?:__doPostBack\(|WebForm_PostBackOptions\()\\?(?:'|&#39;|&#039;|&quot;|"")([^'&""\\]*"
        ' Scope form: the target must contain the scope and continue to its closing quote; the
        ' rest of the tag follows, and then the link text must be exactly the given text before
        ' </a>. For example, "lb_root>hp1" captures the target of the link whose whole text is
        ' hp1. Suffix form: the target must end in "$" and spec, directly before a quote, & or
        ' backslash, so "lb_add" does not match "$lb_add2".
        Dim m As Match = If(p.Length = 2,
            Regex.Match(body, t & Regex.Escape(p(0)) & "[^'&""]*)[^>]*>" & Regex.Escape(p(1)) & "</a>"),
            Regex.Match(body, t & "\$" & Regex.Escape(spec) & ")[\\'&""]"))
        ' On failure the message names the page's URL and its first h2 heading, which shows which
        ' page came back instead.
        Assert.True(m.Success, "no link " & spec & " in " & page.Url & ": " & Regex.Match(page.Body, "<h2[^>]*>[^<]*").Value)
        ' The captured target is the control's full postback name. Post passes such a name
        ' straight through because it holds "$" and no ">".
        Return m.Groups(1).Value
    End Function

    ''' <summary>
    ''' Posts the page back to the link named by target (see Target; "" for none), with fields given as
    ''' name suffix, value pairs (Nothing leaves the field out); follows one redirect.
    ''' </summary>
    Public Shared Function Post(ByVal w As Http, ByVal page As Http.Answer, ByVal target As String, ByVal ParamArray fields() As String) As Http.Answer
        ' Starts from the fields the page itself would post. The pairs below then override or
        ' remove fields.
        Dim f As Dictionary(Of String, String) = EditingSite.Form(page)
        ' Fields must come in pairs; an odd count reads past the end of the array.
        For i As Integer = 0 To fields.Length - 1 Step 2
            ' A name starting with "ctl00$" is used as it is. Any other name is a suffix, such as
            ' "lht_name$txt", which EditingSite.Name resolves to the full field name on this page.
            Dim n As String = If(fields(i).StartsWith("ctl00$"), fields(i), EditingSite.Name(page, fields(i)))
            ' A Nothing value removes the field, which is how an unticked check box is left out of
            ' a browser's post.
            If fields(i + 1) Is Nothing Then f.Remove(n) Else f(n) = fields(i + 1)
        Next
        ' A ticked box of a check box list posts its value.
        For Each m As Match In Regex.Matches(page.Body, "<input[^>]*type=""checkbox""[^>]*name=""([^""]*)""[^>]*value=""([^""]*)""")
            If f.ContainsKey(m.Groups(1).Value) Then f(m.Groups(1).Value) = m.Groups(2).Value
        Next
        ' "" posts with no event target. A name with "$" and no ">" is already a full target.
        ' Anything else, such as "lb_add" or "lht_name>Save", is resolved through Target on this
        ' page.
        Dim a = w.PostBack(page, If(target = "", "", If(target.Contains("$") AndAlso Not target.Contains(">"), target, HostPagesSite.Target(page, target))), f)
        ' One redirect is followed, with Location resolved against the answer's URL and fetched by
        ' GET. A second redirect would fail the status check below.
        If a.Status = 302 Then a = w.Get(New Uri(New Uri(a.Url), a.Headers("Location")).ToString())
        ' The failure message adds the server's exception text, taken from an error page's markup
        ' when there is one.
        Assert.True(a.Status = 200, a.Status & Regex.Match(a.Body, "exceptionMessage"">[^<]*|details"">[^\n]*\n[^\n]*").Value)
        Return a
    End Function

    ''' <summary>Opens a commit wizard (its start link, after the text given) and commits it.</summary>
    Public Shared Function Commit(ByVal w As Http, ByVal page As Http.Answer, ByVal wizard As String, ByVal start As String, ByVal done As String, Optional ByVal after As String = Nothing) As Http.Answer
        ' The start link is resolved here, because only this step takes the after text; Post's own
        ' call to Target searches the whole page.
        page = Post(w, page, Target(page, wizard & ">" & start, after))
        ' The done link is searched on the page the wizard opened, scoped to the same wizard name.
        Return Post(w, page, wizard & ">" & done)
    End Function
End Class

''' <summary>
''' xUnit makes one HostPagesSite for the class and runs its tests one after another. All of them
''' share its session, its website and its Tag.
''' </summary>
Public Class AdminHostPagesTests
    Implements IClassFixture(Of HostPagesSite)

    Private ReadOnly s As HostPagesSite
    Private ReadOnly w As Http
    Public Sub New(ByVal site As HostPagesSite)
        s = site
        w = site.Web
    End Sub

    Private Function Q(ByVal sql As String) As String
        Return HostPagesSite.Sql(sql)
    End Function
    Private Function Post(ByVal page As Http.Answer, ByVal target As String, ByVal ParamArray fields() As String) As Http.Answer
        Return HostPagesSite.Post(w, page, target, fields)
    End Function
    Private Function Commit(ByVal page As Http.Answer, ByVal wizard As String, ByVal start As String, ByVal done As String, Optional ByVal after As String = Nothing) As Http.Answer
        Return HostPagesSite.Commit(w, page, wizard, start, done, after)
    End Function
    ''' <summary>
    ''' Gives the absolute path of rel under the web root. With text it also writes the file,
    ''' creating any missing folders; without text the file system is left as it is.
    ''' </summary>
    Private Function WebFile(ByVal rel As String, Optional ByVal text As String = Nothing) As String
        Dim f As String = Path.Combine(s.WebRoot, rel)
        If text IsNot Nothing Then
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            File.WriteAllText(f, text)
        End If
        Return f
    End Function

    ''' <summary>
    ''' MySQL gives 1 or 0 for the comparison, so exactly the given website becomes the default and
    ''' every other one is cleared. An empty root string leaves the table as it is.
    ''' </summary>
    Private Sub RestoreDefault(ByVal root As String)
        If root <> "" Then Q("UPDATE alravia_root_tbl SET admin_initial_root = (root_id = " & root & ")")
    End Sub

    <Fact>
    Public Sub NavigationSwitchesWebsitesLinksTheHostPagesAndMakesTheWebsiteTheDefault()
        ' The current default is recorded so the Finally block can put it back.
        Dim before As String = Q("SELECT root_id FROM alravia_root_tbl WHERE admin_initial_root=1")
        ' Cleared so that this website is not the default, and the set-default link can be shown
        ' for it.
        Q("UPDATE alravia_root_tbl SET admin_initial_root=0 WHERE root_id=" & s.RootId)
        ' After this post, the test website is no longer shown as the current one; the next post
        ' switches back to it through its own link.
        Dim p = Post(w.Get("/Admin/Host/TagsGroups.aspx"), "lb_root")
        Assert.DoesNotContain("<strong>" & s.Tag & "</strong>", p.Body)
        p = Post(p, "lb_root>" & s.Tag)
        Assert.Contains("<strong>" & s.Tag & "</strong>", p.Body)
        ' Once a website is selected, the navigation links each of these host pages by a relative
        ' href.
        For Each page In {"WebsiteInformation", "MasterPages", "Themes", "UserControlsRegistry", "UserControlEditor", "TagsGroups", "PingServices", "Layouts"}
            Assert.Contains("href=""" & page & ".aspx""", p.Body)
        Next
        ' The file manager opens in a new window rather than inside the admin.
        Assert.Contains("_opener"" target=""_blank"" href=""FileManager.aspx""", p.Body)
        Assert.Contains("hyp_dashboard"" href=""../""", p.Body)
        Assert.Contains("href=""../Membership/Users.aspx""", p.Body)
        ' Finally restores the recorded default even when an assertion in the block fails.
        Try
            p = Post(p, "lb_setdefault")
            Assert.Equal("1", Q("SELECT admin_initial_root FROM alravia_root_tbl WHERE root_id=" & s.RootId))
            ' Once the website is the default, the set-default link is no longer offered.
            Assert.DoesNotContain("lb_setdefault", p.Body)
        Finally
            RestoreDefault(before)
        End Try
    End Sub

    <Fact>
    Public Sub WebsiteInformationAddsEditsAndDeletesAWebsiteAndItsDomains()
        ' A separate session, so the website this test adds and deletes never becomes the current
        ' one in the shared session used by the other tests.
        Dim own As New Http()
        Dim p = own.Get("/Admin/Host/WebsiteInformation.aspx")
        p = HostPagesSite.Commit(own, p, "addwiz", "Add a new website", "Add website")
        ' Several websites may carry this name; the highest id is taken as the one just added.
        Dim id As String = Q("SELECT MAX(root_id) FROM alravia_root_tbl WHERE name='New website'")
        ' Adding a website also creates exactly one publish row of type 'c' for it.
        Assert.Equal("1", Q("SELECT COUNT(*) FROM alravia_publish_tbl WHERE publish_type='c' AND root_id=" & id))
        Dim name As String = s.Tag & "new"
        p = HostPagesSite.Post(own, p, "lht_name>Save", "lht_name$txt", name)
        p = HostPagesSite.Post(own, p, "lht_description>Save", "lht_description$txt", "About it")
        Assert.Equal(name & "|About it", Q("SELECT CONCAT(name,'|',description) FROM alravia_root_tbl WHERE root_id=" & id))
        ' Saved again as the browser shows it, the multi-line description stays as it was.
        p = HostPagesSite.Post(own, p, "lht_description>Save")
        Assert.Equal("About it", Q("SELECT description FROM alravia_root_tbl WHERE root_id=" & id))
        p = HostPagesSite.Post(own, p, "lb_add", "txt_domainname", "http://a." & name & ".test")
        p = HostPagesSite.Post(own, p, "lb_add", "txt_domainname", "b." & name & ".test")
        Assert.Equal("a." & name & ".test", Q("SELECT domain_name FROM alravia_domain_tbl WHERE root_id=" & id & " ORDER BY domain_id LIMIT 1"))
        ' Scoped to the text after "b." & name, so the Make primary link of domain b is posted,
        ' not the one for a.
        p = HostPagesSite.Post(own, p, HostPagesSite.Target(p, "lb_primary>Make primary", "b." & name))
        Assert.Equal("b." & name & ".test", Q("SELECT domain_name FROM alravia_domain_tbl WHERE primary_domain=1 AND root_id=" & id))
        ' Only domain b is left after this delete, which the count of 1 confirms.
        p = HostPagesSite.Commit(own, p, "dwiz", "Delete", "Delete domain", "a." & name)
        Assert.Equal("1", Q("SELECT COUNT(*) FROM alravia_domain_tbl WHERE root_id=" & id))
        ' The check box is both the postback target and the field; the tick is posted and then
        ' removed again.
        p = HostPagesSite.Post(own, p, "chk_enforce_primary_domain", "chk_enforce_primary_domain", "on")
        Assert.Equal("1", Q("SELECT enforce_primary_domain FROM alravia_root_tbl WHERE root_id=" & id))
        p = HostPagesSite.Post(own, p, "chk_enforce_primary_domain", "chk_enforce_primary_domain", Nothing)
        Assert.Equal("0", Q("SELECT enforce_primary_domain FROM alravia_root_tbl WHERE root_id=" & id))
        Dim before As String = Q("SELECT root_id FROM alravia_root_tbl WHERE admin_initial_root=1")
        Try
            ' Deleting a website can change which one is the default, so the recorded default is
            ' restored in Finally.
            HostPagesSite.Commit(own, p, "dwiz", "Delete this website", "Delete website")
            Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_root_tbl WHERE root_id=" & id))
        Finally
            RestoreDefault(before)
        End Try
        ' The initial website offers no delete.
        Assert.DoesNotContain("Delete this website", own.Get("/Admin/Host/WebsiteInformation.aspx").Body)
    End Sub

    <Fact>
    Public Sub MasterPagesCreateRegisterRenameAndDeleteTemplatesAndFolders()
        Dim dir As String = "/Masters/" & s.Tag & "/"
        ' The check box and drop-down posts below name the control as their own target, as an
        ' automatic postback would.
        Dim p = Post(w.Get("/Admin/Host/MasterPages.aspx"), "ddl_dir", "ddl_dir", "/Masters/")
        p = Post(p, "lb_showsubdir")
        ' The inner post opens the create-folder wizard; the outer one fills in the name and
        ' creates the folder.
        p = Post(Post(p, "cwiz_createdirectory>Create folder"), "cwiz_createdirectory>Create", "txt_subdir", s.Tag)
        Assert.True(Directory.Exists(WebFile("Masters/" & s.Tag)))
        ' The new folder becomes the selected entry of the folder list.
        Assert.Contains("selected=""selected"" value=""" & dir & """", p.Body)
        p = Post(p, "lb_showaddmaster")
        p = Post(Post(p, "cwiz_newmasterpage>Create master page"), "cwiz_newmasterpage>Create", "txt_newmasterpage", "one")
        Dim master As String = WebFile("Masters/" & s.Tag & "/one.master")
        ' A new master page is a copy of the code template in App_Data/CodeTemplates.
        Assert.Equal(File.ReadAllText(WebFile("App_Data/CodeTemplates/masterpage.config")), File.ReadAllText(master))
        ' The folder holds a file now, so it offers no delete.
        Assert.Contains("Only an empty folder can be deleted.", p.Body)
        p = Post(p, "lb_associate", "txt_alias", "Hp one")
        ' The new template is found by its alias and this website's id.
        Dim id As String = Q("SELECT master_template_id FROM alravia_mastertemplate_tbl WHERE name='Hp one' AND root_id=" & s.RootId)
        Assert.Equal("~" & dir & "one.master", Q("SELECT master_virtual_path FROM alravia_mastertemplate_tbl WHERE master_template_id=" & id))
        Assert.Contains("MasterPageEditor.aspx?master=" & id, p.Body)
        Assert.Contains("Hp one", w.Get("/Admin/Host/DesignFiles.aspx").Body)
        p = Post(p, "lht_alias>Save", "lht_alias$txt", "Hp renamed")
        Assert.Equal("Hp renamed", Q("SELECT name FROM alravia_mastertemplate_tbl WHERE master_template_id=" & id))
        ' A template in use by a page offers no delete.
        Dim node As String = Q("INSERT INTO alravia_node_tbl (root_id, master_template_id) VALUES (" & s.RootId & "," & id & "); SELECT LAST_INSERT_ID();")
        ' The last piece after splitting on the alias is that template's row and everything after
        ' it; the check is cut at the row's first </li>.
        Dim row As String = w.Get("/Admin/Host/MasterPages.aspx").Body.Split({"Hp renamed"}, StringSplitOptions.None).Last()
        Assert.DoesNotContain("$dwiz", row.Substring(0, row.IndexOf("</li>")))
        ' The page row is removed again, so the template can be deleted below.
        Q("DELETE FROM alravia_node_tbl WHERE node_id=" & node)
        ' after is the alias, so the Delete link of this template's row is used.
        p = Commit(w.Get("/Admin/Host/MasterPages.aspx"), "dwiz", "Delete", "Delete template", "Hp renamed")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_mastertemplate_tbl WHERE master_template_id=" & id))
        ' Design files registers the file again and deletes that template.
        Dim d = Post(Post(w.Get("/Admin/Host/DesignFiles.aspx"), "ddl_dir", "ddl_dir", dir), "lb_add", "txt_alias", "Hp design")
        id = Q("SELECT master_template_id FROM alravia_mastertemplate_tbl WHERE name='Hp design' AND root_id=" & s.RootId)
        Assert.Equal("~" & dir & "one.master", Q("SELECT master_virtual_path FROM alravia_mastertemplate_tbl WHERE master_template_id=" & id))
        Commit(d, "dwiz", "Delete", "Delete template", "Hp design")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_mastertemplate_tbl WHERE master_template_id=" & id))
        ' A name ending in "master" keeps its last letter before ".master".
        Dim mp = Post(Post(w.Get("/Admin/Host/MasterPages.aspx"), "ddl_dir", "ddl_dir", dir), "lb_showaddmaster")
        ' For the name "webmaster", the file is expected to be webmaster.master, with no letters
        ' dropped before the extension.
        Post(Post(mp, "cwiz_newmasterpage>Create master page"), "cwiz_newmasterpage>Create", "txt_newmasterpage", "webmaster")
        Assert.True(File.Exists(WebFile("Masters/" & s.Tag & "/webmaster.master")))
        ' Both master files are removed so the folder is empty and offers its delete wizard.
        File.Delete(WebFile("Masters/" & s.Tag & "/webmaster.master"))
        File.Delete(master)
        ' Selecting /Masters/ and then the folder again reloads the list before the folder's
        ' delete wizard is used.
        p = Commit(Post(Post(w.Get("/Admin/Host/MasterPages.aspx"), "ddl_dir", "ddl_dir", "/Masters/"), "ddl_dir", "ddl_dir", dir), "dwiz_dir", "Delete this folder", "Delete folder")
        Assert.False(Directory.Exists(WebFile("Masters/" & s.Tag)))
    End Sub

    <Fact>
    Public Sub MasterPageEditorShowsAndSavesTheSourceAndTemplateDiscoveryListsPlaceholders()
        ' Two placeholders, main and side, which discovery must list in the same order.
        Dim src As String = "<%@ Master %><html><head runat=""server""><title></title></head><body><form runat=""server""><asp:ContentPlaceHolder ID=""main"" runat=""server"" /><asp:ContentPlaceHolder ID=""side"" runat=""server"" /></form></body></html>"
        WebFile("Masters/" & s.Tag & "ed.master", src)
        ' Registered directly in the database, pointing at the file written above.
        Dim id As String = Q("INSERT INTO alravia_mastertemplate_tbl (root_id, Name, master_virtual_path) VALUES (" & s.RootId & ",'Hp ed','~/Masters/" & s.Tag & "ed.master'); SELECT LAST_INSERT_ID();")
        Dim d = w.Get("/Admin/Masters/template_discovery.aspx?master=" & id)
        Assert.Equal("<ContentPlaceHolderList MasterPageFile=""~/Masters/" & s.Tag & "ed.master""><ContentPlaceHolder id=""main""/><ContentPlaceHolder id=""side""/></ContentPlaceHolderList>", d.Body)
        ' Without a master id, discovery answers with an Error element.
        Assert.Contains("<Error", w.Get("/Admin/Masters/template_discovery.aspx").Body)
        Dim p = w.Get("/Admin/Host/MasterPageEditor.aspx?master=" & id)
        Assert.Contains(Net.WebUtility.HtmlEncode(src), p.Body)
        ' Only the placeholder ID contains "side", so it becomes "aside".
        Dim edited As String = src.Replace("side", "aside")
        ' The inner post opens the save wizard; the outer one posts the edited source and
        ' confirms.
        p = Post(Post(p, "cwiz_save>Save"), "cwiz_save>Save master page", "txt_source_editor", edited)
        Assert.Equal(edited, File.ReadAllText(WebFile("Masters/" & s.Tag & "ed.master")))
        Assert.Contains(Net.WebUtility.HtmlEncode(edited), p.Body)
    End Sub

    <Fact>
    Public Sub ThemesRegisterConfigureAndUnregisterATheme()
        Dim theme As String = "Hp" & s.Tag
        WebFile("App_Themes/" & theme & "/a.css", "p{}")
        Dim node As String = Q("INSERT INTO alravia_node_tbl (root_id) VALUES (" & s.RootId & "); SELECT LAST_INSERT_ID();")
        Dim p = w.Get("/Admin/Host/Themes.aspx")
        ' Finds the check box of the themes list whose label is exactly this theme's folder name.
        Dim box As String = Regex.Match(p.Body, "name=""([^""]*chkl_themes\$\d+)""[^>]*/><label[^>]*>" & theme & "<").Groups(1).Value
        ' Ticking the box posts it back, which registers the theme for the website.
        p = Post(p, box, box, "on")
        Dim id As String = Q("SELECT theme_id FROM alravia_theme_tbl WHERE name='" & theme & "' AND root_id=" & s.RootId)
        Assert.NotEqual("", id)
        ' Setting the global theme is expected to give the website's page row this theme.
        p = Post(p, "lhddl_globaltheme>Save", "lhddl_globaltheme$ddl", id)
        Assert.Equal(id, Q("SELECT theme_id FROM alravia_node_tbl WHERE node_id=" & node))
        p = Post(p, "ddl_theme_config", "ddl_theme_config", id)
        ' Manifest files are named from the theme folder with "_theme.manifest".
        Dim manifest As String = WebFile("App_Data/ThemeManifests/" & theme & "_theme.manifest")
        ' Both boxes are ticked in one post, with bundle as the target.
        p = Post(p, "chk_manifest_bundle", "chk_manifest_bundle", "on", "chk_manifest_compress", "on")
        Assert.Contains("bundle=""true""", File.ReadAllText(manifest).ToLower())
        Assert.Contains("a.css", p.Body)
        p = Post(p, "lhddl_moveto_group>Save", "lhddl_moveto_group$ddl", "[if IE]")
        p = Post(p, "lht_media>Save", "lht_media$txt", "print")
        Dim m As String = File.ReadAllText(manifest)
        Assert.Contains("[if IE]", m)
        Assert.Contains("print", m)
        p = Post(p, "chk_manifest_bundle", "chk_manifest_bundle", Nothing)
        Assert.Contains("bundle=""false""", File.ReadAllText(manifest).ToLower())
        ' The theme's box is unticked before lb_delete removes the theme's row.
        p = Post(p, box, box, Nothing)
        p = Post(p, "lb_delete")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_theme_tbl WHERE theme_id=" & id))
    End Sub

    <Fact>
    Public Sub UserControlsRegistryRegistersSharesAndDeletesControls()
        Dim name As String = s.Tag & "reg"
        WebFile("Controls/" & name & ".ascx", "<%@ Control %>")
        WebFile("Controls/" & name & "Editor.ascx", "<%@ Control %>")
        Dim p = w.Get("/Admin/Host/UserControlsRegistry.aspx")
        p = Post(p, "ddl_dir", "ddl_dir", "/Controls/")
        p = Post(p, "chk_has_editor", "chk_has_editor", "on")
        ' The file, its editor file and the name go in one post; chk_has_editor was ticked first.
        p = Post(p, "lb_add", "ddl_ascx", name & ".ascx", "ddl_ascx_editor", name & "Editor.ascx", "txt_name", name)
        Dim id As String = Q("SELECT control_id FROM alravia_control_tbl WHERE Name='" & name & "'")
        ' Expected: this website's id, the editor's virtual path and has_editor 1, joined by "|".
        Assert.Equal(s.RootId & "|~/Controls/" & name & "Editor.ascx|1", Q("SELECT CONCAT(root_id,'|',ascx_source_editor,'|',has_editor) FROM alravia_control_tbl WHERE control_id=" & id))
        ' A registered file is no longer offered in the file list.
        Assert.DoesNotContain(">" & name & ".ascx<", p.Body)
        p = Post(p, HostPagesSite.Target(p, "lb_share>Share", name))
        ' Sharing clears root_id; IFNULL turns the NULL into 0.
        Assert.Equal("0", Q("SELECT IFNULL(root_id,0) FROM alravia_control_tbl WHERE control_id=" & id))
        p = Post(p, HostPagesSite.Target(p, "lb_removeshare>Stop sharing", name))
        Assert.Equal(CStr(s.RootId), Q("SELECT root_id FROM alravia_control_tbl WHERE control_id=" & id))
        p = Commit(p, "dwiz", "Delete", "Delete control", name)
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_control_tbl WHERE control_id=" & id))
    End Sub

    <Fact>
    Public Sub UserControlEditorCreatesEditsAndDeletesOnlyUnregisteredFiles()
        Dim name As String = s.Tag & "ed"
        Dim p = w.Get("/Admin/Host/UserControlEditor.aspx")
        ' Saving with a name creates the file, which the check below finds under Controls.
        p = Post(p, "lb_save", "txt_ascx_name", name, "txt_ascx", "<%@ Control %>one")
        Dim f As String = WebFile("Controls/" & name & ".ascx")
        Assert.Equal("<%@ Control %>one", File.ReadAllText(f))
        Assert.Contains("selected=""selected"" value=""/Controls/" & name & ".ascx""", p.Body)
        ' With no name given, the file already selected is overwritten.
        p = Post(p, "lb_save", "txt_ascx", "<%@ Control %>two")
        Assert.Equal("<%@ Control %>two", File.ReadAllText(f))
        ' The register tag offered for the file uses the lower-cased name, HTML-encoded.
        Assert.Contains("tagname=&quot;" & name.ToLower(), p.Body)
        ' A name in use is refused.
        Dim again = Post(w.Get("/Admin/Host/UserControlEditor.aspx"), "lb_save", "txt_ascx_name", name, "txt_ascx", "x")
        Assert.Contains("A file of that name exists already.", again.Body)
        Assert.Equal("<%@ Control %>two", File.ReadAllText(f))
        ' A registered file offers no delete.
        Dim ctl As String = Q("INSERT INTO alravia_control_tbl (component_id, root_id, Name, ascx_source) VALUES (1," & s.RootId & ",'" & name & "','~/Controls/" & name & ".ascx'); SELECT LAST_INSERT_ID();")
        Assert.DoesNotContain("Delete this file", Post(w.Get("/Admin/Host/UserControlEditor.aspx"), "ddl_ascx", "ddl_ascx", "/Controls/" & name & ".ascx").Body)
        Q("DELETE FROM alravia_control_tbl WHERE control_id=" & ctl)
        p = Post(w.Get("/Admin/Host/UserControlEditor.aspx"), "ddl_ascx", "ddl_ascx", "/Controls/" & name & ".ascx")
        Commit(p, "dwiz", "Delete this file", "Delete file")
        Assert.False(File.Exists(f))
    End Sub

    <Fact>
    Public Sub TagsGroupsBundlesTagsAndEditsGroups()
        Dim tag As String = Q("INSERT INTO alravia_tag_tbl (root_id, Name) VALUES (" & s.RootId & ",'" & s.Tag & "t'); SELECT LAST_INSERT_ID();")
        ' The tag is given one tagged entity with a new UUID as its key.
        Q("INSERT INTO alravia_taggedentity_xref (tag_id, entity_key) VALUES (" & tag & ", UUID())")
        Dim p = w.Get("/Admin/Host/TagsGroups.aspx")
        p = Post(p, "lb_save_bundle", "txt_bundle", "Hp bundle")
        Dim bundle As String = Q("SELECT bundle_id FROM alravia_tagbundle_tbl WHERE Name='Hp bundle' AND root_id=" & s.RootId)
        ' Scoped to a target containing "$lb" whose link text is the tag's name.
        p = Post(p, HostPagesSite.Target(p, "$lb>" & s.Tag & "t"))
        Assert.Contains("Select destination bundle", p.Body)
        p = Post(p, "ddl_movebundle", "ddl_movebundle", bundle)
        Assert.Equal(bundle, Q("SELECT bundle_id FROM alravia_tag_tbl WHERE tag_id=" & tag))
        ' Selecting the tag again and choosing "0" takes it out of any bundle; the column is then
        ' NULL.
        p = Post(Post(p, HostPagesSite.Target(p, "$lb>" & s.Tag & "t")), "ddl_movebundle", "ddl_movebundle", "0")
        Assert.Equal("0", Q("SELECT IFNULL(bundle_id,0) FROM alravia_tag_tbl WHERE tag_id=" & tag))
        p = Commit(p, "dwiz_bundle", "Delete bundle", "Delete", "Hp bundle")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_tagbundle_tbl WHERE bundle_id=" & bundle))
        p = Post(p, "lb_group_add", "txt_group_name", "Hp group", "txt_group_description", "first")
        Dim group As String = Q("SELECT group_id FROM alravia_group_tbl WHERE Name='Hp group' AND root_id=" & s.RootId)
        ' These names do not start with "ctl00$", so they are resolved as suffixes; "ctl00" here
        ' is the first repeater item.
        p = Post(p, "lb_save", "rpt_groups$ctl00$txt_group_name", "Hp group 2", "rpt_groups$ctl00$txt_group_description", "second")
        Assert.Equal("Hp group 2|second", Q("SELECT CONCAT(Name,'|',description) FROM alravia_group_tbl WHERE group_id=" & group))
        Commit(p, "dwiz_group", "Delete", "Delete group")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_group_tbl WHERE group_id=" & group))
    End Sub

    <Fact>
    Public Sub PingServicesAreAddedEditedAndDeleted()
        Dim uri As String = "http://" & s.Tag & ".test/ping"
        Dim p = Post(w.Get("/Admin/Host/PingServices.aspx"), "lb_add", "txt_name", uri)
        Dim id As String = Q("SELECT ping_service_id FROM alravia_pingservice_tbl WHERE uri='" & uri & "'")
        Assert.Contains(uri, p.Body)
        ' The row's text box is the first field ending in "$lht$txt" after the URI.
        Dim box As String = Regex.Match(p.Body.Substring(p.Body.IndexOf(uri)), "name=""([^""]*\$lht\$txt)""").Groups(1).Value
        Dim f = EditingSite.Form(p)
        f(box) = uri & "2"
        ' The form is posted directly with the full name of that row's text box, and the Save link
        ' is scoped to the same row.
        p = w.PostBack(p, HostPagesSite.Target(p, "lht>Save", uri), f)
        Assert.Equal(uri & "2", Q("SELECT uri FROM alravia_pingservice_tbl WHERE ping_service_id=" & id))
        Commit(p, "dwiz", "Delete", "Delete ping service", uri & "2")
        Assert.Equal("0", Q("SELECT COUNT(*) FROM alravia_pingservice_tbl WHERE ping_service_id=" & id))
    End Sub

    <Fact>
    Public Sub FileManagerUploadsAllowedTypesAndManagesFoldersAndFiles()
        Dim p = w.Get("/Admin/Host/FileManager.aspx")
        p = Post(p, "lb_add_dir", "txt_dir_name", s.Tag)
        Dim dir As String = WebFile("uploads/" & s.Tag)
        Assert.True(Directory.Exists(dir))
        Assert.Contains("/uploads/" & s.Tag & "/", p.Body)
        ' The upload answers with a redirect, which Upload follows.
        p = Upload(w.Get("/Admin/Host/FileManager.aspx?dir=/uploads/" & s.Tag & "/"), "a.png", "png")
        Assert.True(File.Exists(Path.Combine(dir, "a.png")))
        ' Image files are listed with a 50-pixel thumbnail taken from the file itself.
        Assert.Contains("src=""../../uploads/" & s.Tag & "/a.png"" alt=""a.png"" style=""width:50px;""", p.Body)
        p = Upload(p, "b.exe", "MZ")
        ' An .exe upload is not stored in the folder.
        Assert.False(File.Exists(Path.Combine(dir, "b.exe")))
        ' This renames the file the page has open, a.png, to c.png.
        p = Post(p, "lht_filename>Save", "lht_filename$txt", "c.png")
        Assert.True(File.Exists(Path.Combine(dir, "c.png")))
        p = Commit(p, "dwiz", "Delete", "Delete file", "c.png")
        Assert.False(File.Exists(Path.Combine(dir, "c.png")))
        ' The folder is empty again, so the folder's delete wizard can remove it.
        p = Commit(w.Get("/Admin/Host/FileManager.aspx?dir=/uploads/" & s.Tag & "/"), "dwiz_dir", "Delete this folder", "Delete folder")
        Assert.False(Directory.Exists(dir))
    End Sub

    Private Function Upload(ByVal page As Http.Answer, ByVal name As String, ByVal data As String) As Http.Answer
        Dim f = EditingSite.Form(page)
        ' The event target is set by hand, because PostFile takes the form as it is given.
        f("__EVENTTARGET") = HostPagesSite.Target(page, "lb_upload")
        Dim a = w.PostFile(page, f, EditingSite.Name(page, "up_file"), name, data)
        ' Unlike Post, a successful upload must redirect; the redirected page is returned.
        Assert.Equal(302, a.Status)
        Return w.Get(New Uri(New Uri(a.Url), a.Headers("Location")).ToString())
    End Function

    <Fact>
    Public Sub EmbeddedControlsPlacesControlsInTheEmbeddedControlsNode()
        Dim ctl As String = Q("INSERT INTO alravia_control_tbl (component_id, root_id, Name, ascx_source) VALUES (1," & s.RootId & ",'Hp embedded','~/Controls/" & s.Tag & "emb.ascx'); SELECT LAST_INSERT_ID();")
        WebFile("Controls/" & s.Tag & "emb.ascx", "<%@ Control %>")
        Dim p = w.Get("/Admin/Host/EmbeddedControls.aspx")
        ' Opening the page gives the website a node for embedded controls, so the id must not be
        ' 0.
        Dim node As String = Q("SELECT embedded_control_node_id FROM alravia_root_tbl WHERE root_id=" & s.RootId)
        Assert.NotEqual("0", node)
        ' Takes the value of the first option of the placeholder drop-down.
        Dim cph As String = Regex.Match(p.Body, "name=""[^""]*ddl_cph""[^>]*>\s*<option[^>]*value=""([^""]*)""").Groups(1).Value
        p = Post(p, "lb_add", "ddl_cph", cph, "txt_name", "Hp box", "ddl_control", ctl)
        ' The new node control is stored on that node, with the chosen placeholder.
        Assert.Equal(cph, Q("SELECT contentplaceholder FROM alravia_nodecontrol_tbl WHERE Name='Hp box' AND node_id=" & node))
        Assert.Contains("Hp box", p.Body)
    End Sub
End Class

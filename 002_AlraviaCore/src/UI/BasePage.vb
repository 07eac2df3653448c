' Serves a public page for the current site node. OnPreInit answers 404 for an unknown host, a
' node outside the current root, a hidden, future or layout node seen by a non-admin, a folder, or
' an external node without a URL. It answers 301 for ?node=/?permid links and for external nodes,
' and otherwise sets the master page and theme. OnLoad fills the title, node controls and meta
' tags into the master's placeholders. Render adds theme header HTML, fixes the form action and,
' for admins, splices in an edit link. Each stage reads Groove.site_current_node afresh.
Imports Alravia.Base.Configuration

Namespace UI
    Public Class BasePage
        Inherits Base.UI.BasePage

#Region "methods"

        ''' <summary>
        ''' An unknown host answers 404 before any node lookup.
        ''' </summary>
        Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
            MyBase.OnPreInit(e)
            If Groove.site_root Is Nothing Then
                ' Server Name (Domain Name) not registered with Alravia. Mono answers an
                ' HttpException thrown here with 500, so the 404 is set directly.
                Web.HttpContext.Current.Response.StatusCode = 404
                Me.Response.End()
                ' Exit Sub stops the later checks from running if Response.End returns instead of
                ' aborting the request thread.
                Exit Sub
            End If

            '301 re-direct to virtual link if node query string passed
            'Note: This must be before the live node check
            If (Me.Page.IsPostBack = False And Me.Page.IsCallback = False) Then
                If Not Me.Request.RawUrl Is Nothing Then
                    ' The text must directly follow "?", so only a first query parameter is
                    ' recognised, and "?permid" has no "=", so any first key starting with permid
                    ' matches.
                    If (Me.Request.RawUrl.Contains("?node=") = True) Or (Me.Request.RawUrl.Contains("?permid") = True) Then
                        If Not Groove.site_current_node Is Nothing Then
                            Me.Response.Clear()
                            Me.Response.StatusCode = 301
                            Me.Response.AddHeader("location", Groove.site_current_node.GetVirtualPath)
                            Me.Response.End()
                        End If
                    End If
                End If
            End If

            'Redirect to 404 if ID not valid
            If Groove.site_current_node Is Nothing OrElse Groove.site_current_node.root_id <> Groove.site_root.root_id Then
                Web.HttpContext.Current.Response.StatusCode = 404
                Me.Response.End()
                Exit Sub
            End If

            'Redirect to 404 if node is inactive or if layout
            'Only admins can see this page via a preview mode
            If (Groove.site_current_node.display = False) Or (Date.Compare(Groove.site_current_node.publish_date, Date.Now) > 0) Or (Groove.site_current_node.layout = True) Then
                If Me.Context.User.IsInRole("Alravia Admin") = False Then
                    Web.HttpContext.Current.Response.StatusCode = 404
                    Me.Response.End()
                    Exit Sub
                End If
            End If

            'Check for external URL probably should be done in OnLoad instead
            If Groove.site_current_node.node_type = BLL.NodeType.ExternalUrl Then
                ' Clearing first drops any output already buffered, so the redirect or 404 carries
                ' no page body.
                Me.Response.Clear()
                If String.IsNullOrEmpty(Groove.site_current_node.external_url) Then
                    Web.HttpContext.Current.Response.StatusCode = 404
                    Me.Response.End()
                    Exit Sub
                Else
                    Me.Response.StatusCode = 301
                    Me.Response.AddHeader("location", Groove.site_current_node.external_url)
                End If
                Me.Response.End()
                Exit Sub
            ElseIf Groove.site_current_node.node_type = BLL.NodeType.Folder Then
                ' A folder node has no page of its own, so it is answered like a missing node.
                Web.HttpContext.Current.Response.StatusCode = 404
                Me.Response.End()
                Exit Sub
            End If

            'Load current master 
            Dim mastertemplate As BLL.MasterTemplate = BLL.MasterTemplate.GetMasterTemplate(Groove.site_current_node.master_template_id)
            ' MasterPageFile and Theme can only be assigned during PreInit, which is why both are
            ' chosen here and not in OnLoad.
            Me.MasterPageFile = mastertemplate.master_virtual_path

            'set theme
            If Groove.site_current_node.theme_id > 0 Then
                Dim t As BLL.Theme = BLL.Theme.GetTheme(Groove.site_current_node.theme_id)
                Me.Theme = t.name
            End If

            'increment view count
            'We decided not to increment when a role admin is logged in
            If Me.Context.User.IsInRole("Alravia Admin") = False Then
                ' This runs on every non-admin request that gets this far, postbacks included.
                Groove.site_current_node.IncrementViewcount()
            End If


        End Sub

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)

            ' OnLoad relies on OnPreInit having ended the response for a missing node; otherwise
            ' site_current_node would be Nothing here.
            Me.Page.Title = Groove.site_current_node.page_title

            'Load node Controls
            Dim phs As Dictionary(Of String, Web.UI.WebControls.ContentPlaceHolder) = Base.Reflection.ContentPlaceHolderDictionary(Me.Master)
            Dim node_control As BLL.NodeControl = Nothing
            For Each node_control In Groove.site_current_node.node_controls
                ' A node control whose placeholder is not in the current master is skipped without
                ' any message.
                If phs.ContainsKey(node_control.contentplaceholder) Then
                    Dim ctl As Object = LoadControl(node_control.control.ascx_source)
                    Try
                        ' ctl is typed Object, so this assignment is late-bound; a control without
                        ' a node_control_id member throws, and the empty Catch lets it still be
                        ' added.
                        ctl.node_control_id = node_control.node_control_id
                    Catch ex As Exception
                    End Try
                    Try
                        phs.Item(node_control.contentplaceholder).Controls.Add(ctl)
                    Catch ex As Exception
                        ' If adding fails, the exception text is shown in that placeholder
                        ' instead, and the remaining controls still load.
                        phs.Item(node_control.contentplaceholder).Controls.Add(New Web.UI.LiteralControl(ex.Message))
                    End Try
                End If
            Next

            'Insert meta in head
            Dim cphHead As Web.UI.WebControls.ContentPlaceHolder = Nothing
            ' "Head" wins over "head". With neither, cphHead stays Nothing and AddMetaTag falls
            ' back to Page.Header.
            If phs.ContainsKey("Head") Then
                cphHead = phs.Item("Head")
                'any other head place holder checks need to be added for site frameworks that use different ids for the head
            ElseIf phs.ContainsKey("head") Then
                cphHead = phs.Item("head")
            End If
            AddMetaTag("keywords", Groove.site_current_node.meta_keywords, cphHead)
            AddMetaTag("description", Groove.site_current_node.meta_description, cphHead)
            AddMetaTag("abstract", Groove.site_current_node.meta_abstract, cphHead)
            AddMetaTag("author", Groove.site_current_node.meta_author, cphHead)
            AddMetaTag("robots", Groove.site_current_node.meta_robots, cphHead)
            AddMetaTag("copyright", Groove.site_current_node.meta_copyright, cphHead)
            ' The distribution value is a constant and never empty, so this tag is always written.
            AddMetaTag("distribution", "Global", cphHead)

            ' The [[Alravia.site_root]] token is replaced by ConfigurationBase before the RSD link
            ' is added to the head.
            Groove.AddGenericLink(Me.Page, "edituri", ConfigurationBase.GetTranslatedConfigurationUrl("http://[[Alravia.site_root]]rsd.axd"), "application/rsd+xml", "RSD")

        End Sub

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            Dim alraviaBadge As Boolean = False
            ' The setting string is converted to Boolean by VB here, so it has to read True, False
            ' or a number, or the conversion throws.
            If CoreSettings.GetSetting("ADMIN_DisplayPublicAlraviaAdminLink") Then
                If Me.Context.User.IsInRole("Alravia Admin") Then
                    alraviaBadge = True
                End If
            End If

            'node theme
            If (Not Groove.site_current_node.theme Is Nothing) Then
                RemoveAppThemeGeneratedHtmlLinks()
                Dim manifest As BLL.ThemeCSSManifest = Groove.site_current_node.theme.manifest
                Dim html As String = manifest.GetHeaderHtml
                If String.IsNullOrEmpty(html) = False Then
                    Me.Page.Header.Controls.Add(New System.Web.UI.LiteralControl(html))
                End If
                manifest = Nothing
            End If

            Dim appPath As String = Context.Request.ApplicationPath
            ' A site at the web root gives "" rather than "/", so joined paths do not start with
            ' "//". Example: ADMIN_Directory "~/Admin" and node 7 give
            ' "/Admin/Site/Designer.aspx?node=7".
            If String.Equals(appPath, "/") Then appPath = String.Empty

            If alraviaBadge = True Then
                'Inject basic Alravia header style
                'Get CSS from disk
                Dim strCSS As String = Groove.GetTextFileContents(Me.Server.MapPath("~/App_Data/CodeTemplates/alraviabadgestyle.config"))
                strCSS = strCSS.Replace("[virtual_dir]", appPath)
                Groove.AddControlToHeader(Me.Page, New Web.UI.LiteralControl(strCSS))
            End If

            'Fix url rewrite 
            CorrectUrlRewriteFormAction()

            ' Inject Alravia badge
            If alraviaBadge = True Then
                Dim sw As New IO.StringWriter
                Dim htw As New System.Web.UI.HtmlTextWriter(sw)
                ' The whole page is rendered into a string so the link can be inserted before the
                ' last </body>. The search is made on a lowercased copy so any casing matches.
                ' With no </body>, LastIndexOf gives -1 and Insert throws.
                MyBase.Render(htw)
                Dim html As String = sw.ToString()

                Dim admin_designer_url As String = String.Format("{0}{1}Designer.aspx?node={2}", appPath, Groove.path_admin_site.Replace("~", String.Empty), Groove.site_current_node.node_id.ToString)
                Dim html_admin_link As String = String.Format("<span id=""alraviaBadge""><a href=""{0}"" title=""Link to Alravia page administration"">Edit this page</a></span>", admin_designer_url)
                html = html.Insert(html.ToLowerInvariant.LastIndexOf("</body>"), html_admin_link)
                writer.Write(html)
            Else
                MyBase.Render(writer)
            End If
        End Sub

        ''' <summary>
        ''' Empty or Nothing content adds no tag. Without a head placeholder, the tag goes straight
        ''' into Page.Header.
        ''' </summary>
        Private Sub AddMetaTag(ByVal name As String, ByVal content As String, ByVal cph As Web.UI.WebControls.ContentPlaceHolder)
            If String.IsNullOrEmpty(content) = False Then
                Dim ctl As New Web.UI.HtmlControls.HtmlMeta
                ctl.Name = name
                ctl.Content = content
                If cph Is Nothing Then
                    Me.Page.Header.Controls.Add(ctl)
                Else : cph.Controls.Add(ctl)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rewriting the action to RawUrl posts the form back to the address the browser asked for.
        ''' The per-request Items flag makes the assignment happen once, even if it is reached from
        ''' more than one place.
        ''' </summary>
        Private Sub CorrectUrlRewriteFormAction()
            'Fix for Alravia running under Url Rewriter
            Dim current As Web.HttpContext = Web.HttpContext.Current
            If current.Items("FormActionAlreadyWritten") Is Nothing Then
                Me.Page.Form.Action = current.Request.RawUrl
                current.Items("FormActionAlreadyWritten") = True
            End If
        End Sub


#End Region

    End Class
End Namespace

' Builds the host admin navigation menu for the currently selected site root. On each load it
' points the tool links at pages under the host admin path, hides entries that do not apply, sets
' the preview link and lists the other roots to switch to. When no admin root is selected, the
' request is sent to the website information page and the menu is hidden. Switching roots, adding
' a site and marking the current root as default each save admin root state, then refresh or
' redirect so the next load shows the change.
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace UserControls
    Partial Public Class Host_navigation
        Inherits Core.UI.CoreControlBase

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


            'Dashboard
            hyp_websiteinfo.NavigateUrl = String.Format("{0}WebsiteInformation.aspx", Groove.path_admin_host)
            hyp_masterpages.NavigateUrl = String.Format("{0}MasterPages.aspx", Groove.path_admin_host)
            hyp_masterpageeditor.NavigateUrl = String.Format("{0}MasterPageEditor.aspx", Groove.path_admin_host)
            hyp_themes.NavigateUrl = String.Format("{0}Themes.aspx", Groove.path_admin_host)
            hyp_stylesheeteditor.NavigateUrl = String.Format("{0}StyleSheetEditor.aspx", Groove.path_admin_host)

            hyp_managecontrols.NavigateUrl = String.Format("{0}UserControlsRegistry.aspx", Groove.path_admin_host)
            hyp_usercontroleditor.NavigateUrl = String.Format("{0}UserControlEditor.aspx", Groove.path_admin_host)

            hyp_tagsgroups.NavigateUrl = String.Format("{0}TagsGroups.aspx", Groove.path_admin_host)
            hyp_pingservices.NavigateUrl = String.Format("{0}PingServices.aspx", Groove.path_admin_host)

            ' The file manager opener takes its address straight from the FILEMANAGER_Link
            ' setting.
            opener.HRef = CoreSettings.Settings.SettingsItem("FILEMANAGER_Link").Value


            ' The master page editor is hidden only when a root exists and has no master
            ' templates; with no root the whole control is hidden further down anyway.
            If Not Groove.admin_root Is Nothing AndAlso Groove.admin_root.master_templates.Count = 0 Then
                li_masterpageeditor.Visible = False
            End If

            ' The style sheet editor entry is always hidden here, even though its link was set
            ' above.
            li_stylesheeteditor.Visible = False


            If Not Groove.admin_root Is Nothing Then

                lit_rootname.Text = Groove.admin_root.name
                hyp_dash.NavigateUrl = Groove.path_admin

                'Preview
                If Not Groove.admin_current_node Is Nothing Then
                    ' External URL nodes get no preview, and a failing GetLink hides the preview
                    ' instead of breaking the menu.
                    If Groove.admin_current_node.node_type <> NodeType.ExternalUrl Then
                        Try
                            hyp_preview.NavigateUrl = Groove.admin_current_node.GetLink.ToString
                        Catch ex As Exception
                            hyp_preview.Visible = False
                        End Try
                    Else
                        hyp_preview.Visible = False

                    End If

                Else
                    Try
                        ' With no current node, the preview points at the root's default node; any
                        ' exception from that lookup hides the link.
                        hyp_preview.NavigateUrl = Groove.admin_root.default_node.GetLink.ToString

                    Catch ex As Exception
                        hyp_preview.Visible = False
                    End Try
                End If


                'switch roots
                Dim roots As List(Of Root) = Root.GetRoots

                ' With a single root there is nothing to switch to; otherwise the repeater lists
                ' every root but the current one, e.g. roots 1, 2, 3 with root 2 selected lists 1
                ' and 3.
                If roots.Count = 1 Then
                    switch_list.Visible = False
                Else
                    Dim nav_roots As New List(Of Root)

                    Dim r As Root = Nothing
                    For Each r In roots

                        If r.root_id <> Groove.admin_root.root_id Then
                            nav_roots.Add(r)
                        End If

                    Next

                    rpt.DataSource = nav_roots
                    rpt.DataBind()

                End If

                ' The set default button is pointless when this root is already the initial admin
                ' root.
                If Groove.admin_root.admin_initial_root Then
                    lb_setdefault.Visible = False
                End If

                If Not Groove.admin_root.embedded_controls_layout Is Nothing Then
                    hyp_embeddedcontrols.NavigateUrl = String.Format("{0}EmbeddedControls.aspx", Groove.path_admin_host)

                End If

                hyp_layouts.NavigateUrl = String.Format("{0}Layouts.aspx", Groove.path_admin_host)

            Else
                hyp_preview.Visible = False

                ' Without this check, the website information page would redirect to itself on
                ' every load.
                If Not Request.Url.AbsolutePath.Contains("WebsiteInformation.aspx") Then
                    Response.Redirect(hyp_websiteinfo.NavigateUrl)
                End If

                Me.Visible = False

            End If


        End Sub

        ''' <summary>
        ''' Each repeater item gets the root's name as text and its id as CommandArgument, which
        ''' lb_root_Click reads back.
        ''' </summary>
        Protected Sub rpt_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt.ItemDataBound
            Dim root As Root = CType(e.Item.DataItem, Root)

            If Not root Is Nothing Then
                Dim lb_root As LinkButton = CType(e.Item.FindControl("lb_root"), LinkButton)

                lb_root.Text = root.name
                lb_root.CommandArgument = root.root_id
            End If

        End Sub

        Protected Sub lb_root_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            ' The id is converted back to an integer and that root is saved as the admin root; the
            ' refresh makes Page_Load rebuild the menu for it.
            Dim root_id As Integer = CType(CType(sender, LinkButton).CommandArgument, Integer)

            Root.SaveAdminSiteRoot(Root.GetRoot(root_id))

            Groove.RefreshPage()

        End Sub

        ''' <summary>
        ''' Inserts a root named "New website"; only a positive id gets an initial publish entry,
        ''' then the root is selected and the user is sent to its website information page.
        ''' </summary>
        Protected Sub addwiz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles addwiz.Click
            'Add Root
            Dim root_id As Integer = Root.InsertRoot("New website", "", False, 0, 0, False)

            If root_id > 0 Then
                'Add default first Publish
                BLL.Publish.InsertPublish(root_id, Date.Now, "c", "")
            End If


            Root.SaveAdminSiteRoot(Root.GetRoot(root_id))

            Response.Redirect(hyp_websiteinfo.NavigateUrl)

        End Sub

        ''' <summary>
        ''' After the refresh, Page_Load sees admin_initial_root set and hides this button.
        ''' </summary>
        Protected Sub lb_setdefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_setdefault.Click
            Root.SetAdminInitialRoot(Groove.admin_root.root_id)
            Groove.RefreshPage()

        End Sub


    End Class

End Namespace

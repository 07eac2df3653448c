' Builds the admin icon menu from the current admin root. Page_Load decides whether the sitemap,
' publish and extensions items appear and where their links go. Binding the extensions list to the
' repeater then runs rpt_ItemDataBound once per extension to fill that row's link.
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports System.Web.UI.WebControls
Imports Alravia.Core.UI

Namespace UserControls
Public Class Admin_IconNavigation
    Inherits AdminNavControlBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Hidden by default; only the branch with a default node and publish-managed nodes shows
        ' it again.
        li_publish.Visible = False

        ' There are three cases: requirements met but no layouts sends the sitemap link to the
        ' host Layouts page, requirements unmet hides the sitemap item, and otherwise the link
        ' targets the default node or the Designer.
        If Groove.admin_root.HasNodeCreationRequirements And Not Groove.admin_root.HasLayoutNodes Then
            hyp_sitemap_opener.NavigateUrl = String.Format("{0}Layouts.aspx", Groove.path_admin_host)
        ElseIf Not Groove.admin_root.HasNodeCreationRequirements Then
            li_sitemap.Visible = False
        Else
            li_sitemap.Attributes.Add("title", String.Format("Go to {0}'s sitemap", Groove.admin_root.name))
            If Not Groove.admin_root.default_node Is Nothing Then
                hyp_sitemap_opener.NavigateUrl = GetGoToNodeUrl(Groove.admin_root.default_node_id)
                If Groove.admin_root.HasNodesManagedByPublish Then
                    li_publish.Visible = True
                    hyp_publish.NavigateUrl = String.Format("{0}Publisher.aspx", Groove.path_admin_site)
                End If
            Else
                hyp_sitemap_opener.NavigateUrl = String.Format("{0}Designer.aspx", Groove.path_admin_site)
            End If

        End If

        If (Groove.extensions.Count > 0) Then
            li_extensions.Visible = True
            rpt.DataSource = Groove.extensions
            rpt.DataBind()
        Else
            li_extensions.Visible = False
        End If

        hyp_dashboard.NavigateUrl = Groove.path_admin
        hyp_membership.NavigateUrl = String.Format("{0}Users.aspx", Groove.path_admin_membership)

    End Sub

    Protected Sub rpt_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt.ItemDataBound
        Dim c As Component = DirectCast(e.Item.DataItem, Component)
        If Not c Is Nothing Then

            Dim hyp_action As HyperLink = DirectCast(e.Item.FindControl("hyp"), HyperLink)

            ' Empty menu text falls back to the component name, and an empty admin path falls back
            ' to the dashboard URL.
            If (Not String.IsNullOrEmpty(c.menu_text)) Then
                hyp_action.Text = c.menu_text
            Else
                hyp_action.Text = c.name
            End If

            If (Not String.IsNullOrEmpty(c.admin_virtual_path)) Then
                hyp_action.NavigateUrl = c.admin_virtual_path
            Else
                hyp_action.NavigateUrl = Groove.path_admin
            End If

        End If
    End Sub
End Class
End Namespace

' Creates or edits a layout node for the admin root. On the first request, Page_Load fills every
' dropdown and then BindPage copies the current node's stored values into the form. When there is
' no current node, the form stays empty for a new layout. lb_save_Click either inserts a new node
' or updates the existing one. It can then make that node the root's child layout, and finally
' redirects back to this editor with the node's id.
Imports System.Web.UI.WebControls
Imports Alravia.Core.UI.Groove
Namespace Webpages
Public Class LayoutEditor
    Inherits Core.UI.BaseAdminPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The cancel link is set on every request, postbacks included, because it sits outside the
        ' first-load branch.
        hyp_cancel.NavigateUrl = String.Format("{0}Layouts.aspx", path_admin_host)
        If Not Page.IsPostBack Then
            ddl_child_layout.DataSource = admin_root.layouts
            ddl_child_layout.DataTextField = "menu_item_text"
            ddl_child_layout.DataValueField = "node_id"
            ddl_child_layout.DataBind()
            ' If the root has no layouts, the child-layout list is empty, so its label is hidden.
            If ddl_child_layout.Items.Count = 0 Then lbl_ddl_child_layout.Visible = False

            ddl_child_sort.DataSource = Core.BLL.ChildNodeSort.GetChildNodeSortOrders
            ddl_child_sort.DataTextField = "name"
            ddl_child_sort.DataValueField = "child_sort_type_id"
            ddl_child_sort.DataBind()
            ' New layouts default to ManualNodesInsertedLast; BindPage overwrites this with the
            ' stored sort when a node exists.
            ddl_child_sort.SelectedValue = CStr(Core.BLL.ChildSortType.ManualNodesInsertedLast)
            Dim components As List(Of Core.BLL.Component) = Core.BLL.Component.GetComponentsManageNode(admin_root.root_id)
            ' With zero or one node-managing component, both component lists stay unbound and
            ' hidden. lb_save_Click repeats the same count check and uses "Core" instead, and the
            ' update path reads these labels' visibility.
            If components.Count <= 1 Then
                lbl_ddl_component.Visible = False
                lbl_ddl_child_component.Visible = False
            Else
                lbl_ddl_component.Visible = True
                ddl_component.DataSource = components
                ddl_component.DataTextField = "name"
                ddl_component.DataValueField = "component_id"
                ddl_component.DataBind()
                lbl_ddl_child_component.Visible = True
                ddl_child_component.DataSource = components
                ddl_child_component.DataTextField = "name"
                ddl_child_component.DataValueField = "component_id"
                ddl_child_component.DataBind()
            End If

            ddl_mastertemplate.DataSource = admin_root.master_templates
            ddl_mastertemplate.DataTextField = "name"
            ddl_mastertemplate.DataValueField = "master_template_id"
            ddl_mastertemplate.DataBind()

            ddl_theme.DataSource = admin_root.themes
            ddl_theme.DataTextField = "name"
            ddl_theme.DataValueField = "theme_id"
            ddl_theme.DataBind()
            If ddl_theme.Items.Count = 0 Then
                lbl_ddl_theme.Visible = False
            Else
                ' The value-0 entry lets a layout have no theme. It is added only when themes
                ' exist, matching lb_save_Click, which reads this list only when themes.Count > 0.
                ddl_theme.Items.Insert(0, New ListItem("No ASP.NET Theme", CStr(0)))
            End If
            ' A root that needs nodes but has no layout yet must take this first layout as its
            ' root layout, so the box is forced on and locked.
            If admin_root.HasNodeCreationRequirements And Not admin_root.HasLayoutNodes Then
                chk_root_layout.Checked = True
                chk_root_layout.Enabled = False
            End If
            BindPage()
        End If
    End Sub

    Private Sub BindPage()
        Dim node As Core.BLL.Node = admin_current_node
        If node IsNot Nothing Then
            h3cph.Visible = True
            hyp_cancel.Visible = True

            txt_name.Text = node.menu_item_text
            ' A layout that is already the root's child layout cannot be unchecked here, and
            ' neither can the only layout the root has.
            chk_root_layout.Checked = (node.root.child_layout_node_id = node.node_id)
            If chk_root_layout.Checked Then chk_root_layout.Enabled = False
            If admin_root.layouts.Count = 1 Then chk_root_layout.Enabled = False
            ddl_mastertemplate.SelectedValue = node.master_template_id.ToString
            ddl_theme.SelectedValue = node.theme_id.ToString()
            ddl_child_component.SelectedValue = CStr(node.child_component_id)
            ddl_child_sort.SelectedValue = CStr(node.child_sort_type_id)
            ddl_child_layout.SelectedValue = node.child_layout_node_id.ToString

        Else
            ' The heading placeholder appears only when editing an existing node.
            h3cph.Visible = False
        End If
    End Sub

    Protected Sub lb_save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_save.Click
        Dim node As Core.BLL.Node = admin_current_node
        Dim component_id As Integer = 0
        Dim child_component_id As Integer = 0
        ' A site with one node-managing component or none (the lists were left unbound) always
        ' uses the "Core" component for both the layout and its children.
        If Core.BLL.Component.GetComponentsManageNode(admin_root.root_id).Count <= 1 Then
            component_id = Base.Globals.Settings.Components.ComponentItem("Core").component_id
            child_component_id = component_id
        Else
            component_id = CInt(ddl_component.SelectedValue)
            child_component_id = CInt(ddl_child_component.SelectedValue)
        End If
        ' Stays 0 when the root has no themes, matching the "No ASP.NET Theme" value.
        Dim theme_id As Integer = 0
        If admin_root.themes.Count > 0 Then theme_id = CInt(ddl_theme.SelectedValue)
        If node Is Nothing Then
            ' This is the same condition Page_Load used to force the root-layout checkbox.
            Dim root_is_layout As Boolean = (admin_root.HasNodeCreationRequirements And Not admin_root.HasLayoutNodes)
            ' The layout node uses the name as its menu text and link text, and "Layout: name" as
            ' its title. Its sixth argument is 0, the slot where the Home insert below passes the
            ' new layout's id.
            Dim root_layout_node_id As Integer = Core.BLL.Node.InsertNode(0, admin_root.root_id, Core.BLL.NodeType.WebPage, component_id, CInt(ddl_mastertemplate.SelectedValue), 0, child_component_id, CInt(ddl_child_sort.SelectedValue), theme_id, txt_name.Text, Nothing, txt_name.Text, Nothing, Nothing, Nothing, Nothing, String.Format("Layout: {0}", txt_name.Text), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Date.MinValue, Nothing, Nothing, Nothing, False, True, True, False, True, False, Nothing, 0.5, "m")
            If root_is_layout Then

                ' Creates a "Home" page that uses the new layout, dated today, so the root gets a
                ' default page along with its first layout.
                Dim root_default_node_id As Integer = Core.BLL.Node.InsertNode(0, admin_root.root_id, Core.BLL.NodeType.WebPage, component_id, CInt(ddl_mastertemplate.SelectedValue), root_layout_node_id, child_component_id, CInt(ddl_child_sort.SelectedValue), theme_id, "Home", Nothing, "Home", Nothing, Nothing, Nothing, Nothing, "Home", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Date.Today, Nothing, Nothing, Nothing, True, True, True, False, False, False, String.Empty, 0.5, "m")
                Core.BLL.Publish.InsertPublish(admin_root.root_id, Date.Now, "c", "")
                ' The root is pointed at both new nodes and saved, so it now has a layout and a
                ' default page.
                With admin_root
                    .child_layout_node_id = root_layout_node_id
                    .default_node_id = root_default_node_id
                    .Update()
                End With

            End If
            ' The node is reloaded so the root-layout step and the redirect can use its new
            ' node_id.
            node = Core.BLL.Node.GetNode(root_layout_node_id)
        Else
            node.menu_item_text = txt_name.Text
            node.page_link_text = txt_name.Text
            node.page_title = String.Format("Layout: {0}", txt_name.Text)
            node.master_template_id = CInt(ddl_mastertemplate.SelectedValue)
            ' The component is overwritten only when its list was shown; otherwise the stored
            ' value is kept.
            If lbl_ddl_component.Visible Then node.component_id = CInt(ddl_component.SelectedValue)
            node.child_sort_type_id = CInt(ddl_child_sort.SelectedValue)
            If lbl_ddl_child_component.Visible Then node.child_component_id = CInt(ddl_child_component.SelectedValue)
            node.child_layout_node_id = CInt(ddl_child_layout.SelectedValue)
            node.theme_id = theme_id
            node.Update()
        End If

        ' For a forced first layout, the checkbox is on, so child_layout_node_id is written again
        ' with the same id.
        If chk_root_layout.Checked Then
            With admin_root
                .child_layout_node_id = node.node_id
                .Update()
            End With
        End If
        ' Redirects rather than rebinding, so the editor reloads for this node, including one just
        ' created.
        Response.Redirect(String.Format("{0}LayoutEditor.aspx?node={1}", path_admin_host, node.node_id))
    End Sub

End Class
End Namespace

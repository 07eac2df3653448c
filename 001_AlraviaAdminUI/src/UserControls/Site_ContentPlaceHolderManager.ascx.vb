' Manages the user controls placed in a node's content placeholders. Page_Load picks the node from
' the usage: the host's embedded-control node, or the current node for a layout or a page. It
' hides the control unless that node is a web page. On every request it binds a repeater over the
' placeholder names plus the orphaned title, and each row loads its own item control. For page
' usage a designer area also offers master page and theme drop-downs. BindControl fills these and
' the add form on the first request and after a drop-down change. lhddl_Click either writes the
' master template directly or queues it as a publish task when the node is managed on publish.
Imports System.Web.UI.WebControls
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports Alravia.Admin.UI.Controls

Namespace UserControls
Partial Public Class Site_ContentPlaceHolderManager
    Inherits ContentPlaceHolderManagerBase

    Protected Sub Page_Load(
                ByVal sender As Object,
                ByVal e As System.EventArgs) Handles Me.Load
        div_designer.Visible = False

        Dim cphmanager_items_title As String = String.Empty

        ' For a page managed on publish, the working publish id is kept in publish_id, which
        ' BindControl later uses to lock the master page choice.
        Select Case usage
            Case cphmanager_usage.embedded_controls
                obj_node = Node.GetNode(Groove.admin_root.embedded_control_node_id)
                cphmanager_items_title = "Place a user control in this host's embedded controls"
            Case cphmanager_usage.layout
                obj_node = Groove.admin_current_node
                cphmanager_items_title = "Place a user control in this layout"
            Case cphmanager_usage.page
                cphmanager_items_title = "Add a User Control"
                obj_node = Groove.admin_current_node
                If obj_node.managed_on_publish Then
                    publish_id = Groove.publish_admin_working.publish_id
                End If
                div_designer.Visible = True
        End Select

        litOpen.Text = String.Concat(
            "<span class='buttonWrap'><button type='button' class='button add reveal'>+</button><span>", 
            cphmanager_items_title, "</span></span>")

        If obj_node Is Nothing OrElse obj_node.node_type_id <> NodeType.WebPage Then
            'Controls on the page node can be added from the sitemap admin
            Me.Visible = False
            Exit Sub
        End If

        ' The orphaned title is appended so that controls whose placeholder no longer exists still
        ' get a row.
        Dim al_uniquecph As New ArrayList
        al_uniquecph.AddRange(contentplaceholder_list) 'Convert from the list to the array and add the orphaned control title
        al_uniquecph.Add(orphaned_control_title)

        ' The repeater is rebound on postbacks as well, so the item controls loaded in
        ' rpt_cph_ItemDataBind exist again on every request.
        rpt_cph.DataSource = al_uniquecph
        rpt_cph.DataBind()

        If Not Page.IsPostBack Then BindControl()
    End Sub

    Private Sub BindControl()
        If div_designer.Visible Then
            lhddl_masterpage.Visible = True

            With lhddl_masterpage.dropdownlist
                .DataSource = Groove.admin_root.master_templates
                .DataTextField = "name"
                .DataValueField = "master_template_id"
                .DataBind()

                ' The saved master template id must be one of the bound master_template_id values,
                ' or setting SelectedValue fails.
                .SelectedValue = publish_mastertemplate.master_template_id
            End With

            lhddl_masterpage.CommandArgument = "masterpage"
            lhddl_masterpage.label = String.Format("{0}", publish_mastertemplate.name)

            ' A positive publish_id means the node has a working publish, so the master page
            ' cannot be changed here.
            If publish_id > 0 Then
                lhddl_masterpage.Enabled = False
                lhddl_masterpage.ToolTip = "Disabled until working version of the page is published"
            End If

            With lhddl_theme.dropdownlist
                .DataSource = Groove.admin_root.themes
                .DataTextField = "name"
                .DataValueField = "theme_id"
                .DataBind()
                .Items.Insert(0, New ListItem("None", 0))
                ' A node without a theme has theme_id 0, which matches the inserted None entry.
                .SelectedValue = obj_node.theme_id.ToString
            End With

            lhddl_theme.CommandArgument = "theme"
            If obj_node.theme IsNot Nothing Then
                lhddl_theme.label = String.Format("{0}", obj_node.theme.name)
            Else
                lhddl_theme.label = "This page does not use ASP.NET themes"
            End If
        End If

        ddl_control.DataSource = RegisteredControl.GetControls(Groove.admin_root.root_id)
        ddl_control.DataTextField = "name"
        ddl_control.DataValueField = "control_id"
        ddl_control.DataBind()
        ' The placeholder entry uses value 0, so no real control is selected by default.
        ddl_control.Items.Insert(0, New ListItem("Please select", 0))

        ddl_cph.DataSource = contentplaceholder_list
        ddl_cph.DataBind()
    End Sub

    Protected Sub rpt_cph_ItemDataBind(
                    ByVal sender As Object,
                    ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) _
                    Handles rpt_cph.ItemDataBound
        Dim cph As String = e.Item.DataItem
        ' An empty name leaves that row without a title or an item control.
        If String.IsNullOrEmpty(cph) Then Exit Sub

        With CType(e.Item.FindControl("lit_cph"), Literal)
            .Text = cph
        End With

        Dim item As Site_ContentPlaceHolderManagerItem = LoadControl( _
            String.Format("{0}Site_ContentPlaceHolderManagerItem.ascx", Groove.path_admin_controls))

        ' The ID is built from the row index, so it stays the same across requests while the
        ' placeholder order is unchanged.
        item.ID = "cphitem_" + e.Item.ItemIndex.ToString
        item.orphaned_control_title = Me.orphaned_control_title
        item.obj_node = obj_node
        item.usage = usage
        item.cph = cph

        With CType(e.Item.FindControl("ph"), PlaceHolder)
            .Controls.Add(item)
        End With
    End Sub

    Protected Sub lb_add_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_add.Click
        ' This local variable shadows the publish_id field and is worked out again from the node.
        Dim publish_id As Integer
        If Page.IsValid Then
            publish_id = 0
            If obj_node.managed_on_publish Then _
                publish_id = Groove.publish_admin_working.publish_id

            NodeControl.InsertNodeControl(obj_node.node_id, ddl_control.SelectedValue, txt_name.Text, ddl_cph.SelectedValue, 0, publish_id, True)
        End If
        ' The page is refreshed whether or not validation passed.
        Groove.RefreshPage()
    End Sub

    ''' <summary>
    ''' Both drop-downs share this handler and are told apart by the CommandArgument set in
    ''' BindControl.
    ''' </summary>
    Protected Sub lhddl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lhddl_theme.Click, lhddl_masterpage.Click
        Dim lhddl As LabelHiddenDropDownBox = sender
        ' SelectedValue is a string and is converted to Integer implicitly.
        Dim value As Integer = lhddl.dropdownlist.SelectedValue
        Dim refresh_page As Boolean = False

        Dim publish_id As Integer = 0
        If obj_node.managed_on_publish Then _
            publish_id = Groove.publish_admin_working.publish_id

        If lhddl.CommandArgument = "masterpage" Then
            ' Without a working publish, the master template is set directly on the node and the
            ' page must be refreshed to show it.
            If publish_id = 0 Then
                obj_node.master_template_id = value
                refresh_page = True
            Else
                ' This page's existing setmasterpage task is overwritten rather than a second one
                ' being queued.
                Dim publish_task As PublishTask = _
                    PublishTask.GetPublishTaskByTaskNameAndParameter(publish_id, "setmasterpage", "node_id", obj_node.node_id.ToString)

                If publish_task IsNot Nothing Then
                    publish_task.AddParameter("master_template_id", value)
                Else
                    PublishTask.InsertPublishTask_setmasterpage(publish_id, obj_node.node_id, value)
                End If
            End If
        ElseIf lhddl.CommandArgument = "theme" Then
            obj_node.theme_id = value
        End If

        ' Update runs in every branch, including when the master template only went into a publish
        ' task; only a direct master template change refreshes the page, and the other cases
        ' rebind.
        obj_node.Update()
        If refresh_page Then
            Groove.RefreshPage()
        Else
            BindControl()
        End If
    End Sub
End Class
End Namespace

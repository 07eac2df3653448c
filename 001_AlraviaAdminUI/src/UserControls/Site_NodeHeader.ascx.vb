' Header for the admin node editor, working on the node in Groove.admin_current_node. On the first
' request it binds the node-type repeater and fills the labels, text boxes and links through
' BindControl. Each postback handler reads the same current node, writes the edited values to it
' and calls Update. It then either rebinds through BindControl or reloads through
' Groove.RefreshPage, so the header shows the saved state. Deleting the node instead redirects to
' the Designer page of its parent, or of the root's default node.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Namespace UserControls
    Partial Public Class Site_NodeHeader
        Inherits Core.UI.CoreControlBase

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            ' With no current node, nothing is bound, so the control renders with its markup
            ' defaults.
            If Not Groove.admin_current_node Is Nothing Then
                ' Only the postback raised by lb_save_external_url keeps the saved message, since
                ' its click handler runs after Load and sets it visible again. Every other request
                ' hides it here.
                If Not Me.GetEventTargetClicked = lb_save_external_url.ClientID Then
                    lbl_message.Visible = False
                End If

                ' Binding happens only on the first request. On postbacks the controls keep their
                ' view state until a handler rebinds after saving.
                If Not Page.IsPostBack Then
                    Dim node_types As List(Of BLL.NodeTypeLookup) = BLL.NodeTypeLookup.GetNodeTypes

                    ' The default node is offered only the Webpage type, so its type cannot be
                    ' switched to anything else.
                    If Not Groove.admin_current_node.is_default_node Then
                        rpt_node_type.DataSource = node_types
                    Else
                        rpt_node_type.DataSource = GetWebpageNodeTypeList(node_types)

                    End If
                    rpt_node_type.DataBind()
                    BindControl()
                End If

            End If



        End Sub

        Private Sub BindControl()
            Dim cn As Node = Groove.admin_current_node
            lit_node_id.Text = String.Format("<span class=""page node_id""><span>Alravia ID: </span>{0}</span>", Groove.admin_current_node.node_id)
            ' Control modules get no preview link, because they have no page of their own to open.
            If cn.node_type = NodeType.Control_Module Then
                hyp_preview.Visible = False
            Else
                hyp_preview.Visible = True
                If Not Groove.admin_current_node Is Nothing Then
                    If Groove.admin_current_node.node_type <> NodeType.Control_Module Then
                        ' If building the link throws, the preview link is hidden and the rest of
                        ' the binding still runs.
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
                        hyp_preview.NavigateUrl = Groove.admin_root.default_node.GetLink.ToString
                    Catch ex As Exception
                        hyp_preview.Visible = False
                    End Try

                End If
            End If

            lbl_menu_item_text.Text = cn.menu_item_text
            txt_menu_item_text.Text = cn.menu_item_text
            txt_slug.Text = cn.slug

            ' The slug label is hidden unless the node is an ordinary webpage. The default node's
            ' address does not use its slug.
            If cn.node_type <> BLL.NodeType.Webpage Or cn.is_default_node Then
                lbl_txt_slug.Visible = False
            End If

            ' Cancel reloads the current URL, which discards unsaved edits in the text boxes.
            hyp_cancel.NavigateUrl = Me.Request.Url.PathAndQuery


            ' For example, if both texts are "About", the label shows the note instead of
            ' repeating "About".
            If cn.menu_item_text = cn.page_link_text Then
                lht_page_link_text.label = "<em>Page link text is the same as the menu item text</em>"
            Else
                lht_page_link_text.label = cn.page_link_text
            End If
            ' lht_Click uses this CommandArgument to decide which node field the edited text
            ' belongs to.
            lht_page_link_text.CommandArgument = "page_link_text"
            lht_page_link_text.Text = cn.page_link_text

            If String.IsNullOrEmpty(cn.short_description) Then
                lht_short_description.label = "(Click to add a short description)"
            Else
                lht_short_description.label = cn.short_description
            End If
            lht_short_description.CommandArgument = "short_description"
            lht_short_description.Text = cn.short_description

            If Groove.admin_current_node.can_be_deleted Then
                dwiz.Visible = True
            Else
                dwiz.Visible = False
            End If

            If fld_external.Visible Then
                txt_external_url.Text = cn.external_url
                ddl_link_target.SelectedValue = cn.external_target
            End If
            ' These node types need a path or URL target, so the external-link fields are shown
            ' only for them.
            If cn.node_type_id = NodeType.LocalFile Then
                fld_external.Visible = True
                lbl_txt_external_url.Text = "Enter the virtual path for the local file"
                lbl_external_example.Text = "example: /Documents/Site/Contact.pdf"
            ElseIf cn.node_type_id = NodeType.ExternalUrl Then
                fld_external.Visible = True
                lbl_txt_external_url.Text = "Enter the external url"
                lbl_external_example.Text = "example: www.sample-company.example"
            Else
                fld_external.Visible = False
            End If

            cn = Nothing
        End Sub

        ''' <summary>
        ''' Runs once per node type. The node's current type is marked selected and disabled, so
        ''' clicking it cannot trigger a pointless update.
        ''' </summary>
        Protected Sub rpt_node_type_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_node_type.ItemDataBound
            Dim ntl As BLL.NodeTypeLookup = DirectCast(e.Item.DataItem, BLL.NodeTypeLookup)
            If Not ntl Is Nothing Then
                Dim li As HtmlControls.HtmlGenericControl = DirectCast(e.Item.FindControl("li"), HtmlControls.HtmlGenericControl)
                Dim lb As LinkButton = DirectCast(e.Item.FindControl("lb_node_type"), LinkButton)
                Dim lbl_description As Label = DirectCast(e.Item.FindControl("lbl_description"), Label)
                If Groove.admin_current_node.node_type_id = ntl.node_type_id Then
                    li.Attributes.Add("class", "selected")
                    lb.Enabled = False
                End If

                ' lb_node_type_Click reads this id back as the new node type.
                lb.CommandArgument = ntl.node_type_id
                lb.Text = ntl.name
                ' Spaces are removed to form a single CSS class name, so "Local File" would become
                ' "LocalFile".
                lb.CssClass = ntl.name.Replace(" ", "")
                lbl_description.Text = ntl.description
            End If
        End Sub

        Protected Sub lb_node_type_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim cmd As LinkButton = DirectCast(sender, LinkButton)
            Dim cn As BLL.Node = Groove.admin_current_node

            ' After the type is saved, the page is refreshed so every part of the editor rebinds
            ' for the new type.
            cn.node_type_id = cmd.CommandArgument
            cn.Update()

            Groove.RefreshPage()

        End Sub

        Protected Sub lb_save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_save.Click
            If Page.IsValid Then
                Dim cn As BLL.Node = Groove.admin_current_node
                cn.menu_item_text = txt_menu_item_text.Text
                ' Only webpages use slugs. The rewritten virtual path is rebuilt from the new slug
                ' before Update, so both are saved together.
                If cn.node_type = NodeType.Webpage Then
                    cn.slug = txt_slug.Text
                    cn.ConstructVirtualPathRewritten(False)
                End If
                cn.Update()

                BindControl()
            End If
        End Sub

        ''' <summary>
        ''' One handler serves both inline editors, and the CommandArgument set in BindControl
        ''' selects the field. An unknown argument refreshes the page.
        ''' </summary>
        Protected Sub lht_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lht_page_link_text.Click, lht_short_description.Click
            If Page.IsValid Then
                Dim lht As Controls.LabelHiddenTextbox = DirectCast(sender, Controls.LabelHiddenTextbox)
                Dim cn As BLL.Node = Groove.admin_current_node
                Dim field_name As String = lht.CommandArgument
                If field_name = "menu_item_text" Then
                    cn.menu_item_text = lht.Text
                ElseIf field_name = "page_link_text" Then
                    ' A blank entry falls back to the menu text. BindControl then finds the two
                    ' texts equal and shows the "same as" note.
                    If String.IsNullOrEmpty(lht.Text) Then
                        cn.page_link_text = cn.menu_item_text
                    Else
                        cn.page_link_text = lht.Text
                    End If
                ElseIf field_name = "short_description" Then
                    cn.short_description = lht.Text
                Else
                    Groove.RefreshPage()
                End If

                cn.Update()
                BindControl()
            End If
        End Sub

        Protected Sub lb_save_external_url_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_save_external_url.Click
            If Page.IsValid Then
                Dim cn As BLL.Node = Groove.admin_current_node
                cn.external_url = txt_external_url.Text
                cn.external_target = ddl_link_target.SelectedValue
                cn.Update()
                ' Made visible after saving; Page_Load keeps it visible only for this button's
                ' postback.
                lbl_message.Visible = True
                BindControl()
            End If
        End Sub

        Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dwiz.Click
            ' A parent_id of 0 marks a top-level node. Such a node returns to the root's default
            ' node instead.
            Dim parent_id As Integer = Groove.admin_current_node.parent_id
            If parent_id = 0 Then parent_id = Groove.admin_root.default_node.node_id

            ' The return URL is built from the node's data before DeleteNode removes it.
            Dim retview As String = String.Format("{0}Designer.aspx?node={1}", Groove.path_admin_site, parent_id)
            Node.DeleteNode(Groove.admin_current_node.node_id)
            Response.Redirect(retview)
        End Sub

        ''' <summary>
        ''' Scans the list until the first Webpage entry and stops there. The result therefore holds
        ''' one item, or none if no Webpage type exists, in which case the repeater shows no types.
        ''' </summary>
        Private Function GetWebpageNodeTypeList(ByVal nodetypes As List(Of BLL.NodeTypeLookup)) As List(Of BLL.NodeTypeLookup)
            Dim ntl_list As List(Of BLL.NodeTypeLookup) = New List(Of BLL.NodeTypeLookup)
            Dim is_match As Boolean = False
            Dim l As Integer = 0
            While l < nodetypes.Count And Not is_match
                If nodetypes.Item(l).node_type_id = Core.BLL.NodeType.Webpage Then
                    ntl_list.Add(nodetypes.Item(l))
                    is_match = True
                Else
                    l += 1
                End If
            End While
            Return ntl_list
        End Function

    End Class
End Namespace

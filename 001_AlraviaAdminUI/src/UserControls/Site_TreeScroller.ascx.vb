' Renders an admin navigation strip for the current node: a breadcrumb of three slots, a row of
' columns that each list one level of the tree, and a form for adding a page. Page_Load builds the
' breadcrumb and picks the path to expand: either the current path, or the path named by an expand
' button clicked inside rpt_tree. Each rpt_tree item then loads a Site_TreeScrollerChildTree for
' one level of that path. lb_open_nodeform_Click stores the chosen node id on lb_add_node,
' lb_addref_Click switches between sibling and sub-page mode, and lb_add_node_Click creates the
' page and redirects.
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports Alravia.Core
Imports Alravia.Core.UI

Namespace UserControls
Public Class Site_TreeScroller : Inherits AdminNavControlBase

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' With no admin node and no default node, the breadcrumb and the add form stay hidden for
        ' the whole request.
        If current_node Is Nothing Then
            div_add_node.Visible = False
            div_breadcrumb.Visible = False
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Cancel reloads the same path and query, which drops the open add form.
        hyp_cancel_add_node.NavigateUrl = Me.Request.Url.PathAndQuery

        If current_node IsNot Nothing _
        AndAlso current_node.layout = False Then

            Dim branches = BLL.Node.GetNodeBreadCrumb(current_node.node_id)
            breadcrumb = New List(Of BLL.Node)

            Dim branch As BLL.Node = Nothing
            For Each branch In branches
                breadcrumb.Add(branch)
            Next

            'handle numbering gaps in breadcrumb list for UI
            If breadcrumb.Count < 3 Then
                ' Pads the list to exactly three slots, so a two-level path gets one Nothing
                ' appended. Padding only ever goes at the end, which keeps indices aligned with
                ' expand_list below. A path longer than three entries is left as it is.
                While breadcrumb.Count <> 3
                    breadcrumb.Add(Nothing)
                End While
            End If

            rpt_breadcrumb.DataSource = breadcrumb
            rpt_breadcrumb.DataBind()

            ' Child tree expand buttons are renamed "lbexpand" plus the id of the node's first
            ' child, so the event target ends in that id. For example, "...$lbexpand42" yields 42,
            ' and the path to node 42 becomes the expanded path, opening the level that holds it.
            If GetEventTargetClicked.StartsWith(rpt_tree.ClientID) Then
                Dim expand As String = GetEventTargetClicked.Substring(GetEventTargetClicked.IndexOf("lbexpand") + 8)
                expand_breadcrumb = BLL.Node.GetNodeBreadCrumb(CInt(expand))

            Else
                expand_breadcrumb = breadcrumb
            End If

            ' Nothing entries are dropped so that no column is made for a padding slot. Because
            ' padding sits only at the end, item i of rpt_tree still matches expand_breadcrumb(i).
            Dim expand_list As New List(Of BLL.Node)
            Dim node As BLL.Node = Nothing
            For Each node In expand_breadcrumb
                If node IsNot Nothing Then expand_list.Add(node)
            Next

            rpt_tree.DataSource = expand_list
            rpt_tree.DataBind()

            rpt_branchpages.DataSource = expand_list
            rpt_branchpages.DataBind()

        End If

        ' Only the first request starts with the add form hidden and sibling mode chosen. Later
        ' postbacks keep the view state left by the click handlers.
        If Page.IsPostBack = False Then
            BindControl()
        End If
    End Sub

    Private Sub BindControl()
        lb_addref_sibling.Enabled = False
        div_add_node.Visible = False
    End Sub

    Protected Sub rpt_breadcrumb_ItemDatabound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles rpt_breadcrumb.ItemDataBound
        Dim node As BLL.Node = e.Item.DataItem

        Dim hyp_node As HyperLink = e.Item.FindControl("hyp_node")
        Dim lb_open_nodeform As LinkButton = e.Item.FindControl("lb_open_nodeform")
        Dim spn_nopages As HtmlControls.HtmlGenericControl = e.Item.FindControl("spn_nopages")

        If node IsNot Nothing Then
            hyp_node.NavigateUrl = GetGoToNodeUrl(node.node_id)

            ' Names over 18 characters are cut to 15 characters plus "...", so a 20-character name
            ' shows as 18 characters.
            If node.menu_item_text.Length > 18 Then
                hyp_node.Text = String.Format("{0}...", node.menu_item_text.Substring(0, 15))
            Else
                hyp_node.Text = node.menu_item_text
            End If

            hyp_node.ToolTip = node.page_link_text
            lb_open_nodeform.CommandArgument = node.node_id
            spn_nopages.Visible = False

        Else
            ' Padding slots hide the link and the button but keep spn_nopages showing, since only
            ' real nodes hide it.
            If hyp_node IsNot Nothing Then hyp_node.Visible = False
            If lb_open_nodeform IsNot Nothing Then lb_open_nodeform.Visible = False

        End If

    End Sub

    Protected Sub rpt_branchpages_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_branchpages.ItemDataBound
        Dim n As BLL.Node = e.Item.DataItem

        If n IsNot Nothing Then
            Dim hyp As HyperLink = e.Item.FindControl("hyp")
            ' The link opens the branch pages of the node's parent, not of the node itself.
            hyp.NavigateUrl = String.Format("{0}BranchPages.aspx?node={1}", Groove.path_admin_site, n.parent_id)

        End If


    End Sub

    Protected Sub rpt_tree_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles rpt_tree.ItemDataBound
        Dim n As BLL.Node = e.Item.DataItem
        If n IsNot Nothing Then
            ' Each item gets its own child tree for the node at the same index. The fixed ID
            ' "tree" does not clash because each RepeaterItem is its own naming container.
            Dim tree As Site_TreeScrollerChildTree = LoadControl(String.Format("{0}Site_TreeScrollerChildTree.ascx", Groove.path_admin_controls))

            tree.ref_node = expand_breadcrumb(e.Item.ItemIndex)
            tree.breadcrumb = expand_breadcrumb
            tree.ID = "tree"

            Dim tree_placeholder As PlaceHolder = e.Item.FindControl("ph_tree")
            tree_placeholder.Controls.Add(tree)

        End If
    End Sub

    ''' <summary>
    ''' The button texts are built afresh from the chosen page's name, since view state keeps the
    ''' last texts. The node id passes on to lb_add_node.
    ''' </summary>
    Protected Sub lb_open_nodeform_Click(ByVal sender As Object, ByVal e As EventArgs)
        div_add_node.Visible = True

        Dim node_id As Integer = CType(sender, LinkButton).CommandArgument
        Dim n As BLL.Node = BLL.Node.GetNode(node_id)

        lb_addref_sibling.Text = String.Format("Add a page beside {0}", n.menu_item_text)
        lb_addref_subpage.Text = String.Format("Add a page beneath {0}", n.menu_item_text)

        lb_add_node.CommandArgument = CType(sender, LinkButton).CommandArgument


    End Sub

    ''' <summary>
    ''' The disabled button marks the chosen mode, and each click flips which one is disabled.
    ''' Sibling starts disabled in BindControl, so sibling mode is the default.
    ''' </summary>
    Protected Sub lb_addref_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_addref_sibling.Click, lb_addref_subpage.Click
        If lb_addref_sibling.Enabled Then
            lb_addref_sibling.Enabled = False
            lb_addref_subpage.Enabled = True
        Else
            lb_addref_sibling.Enabled = True
            lb_addref_subpage.Enabled = False
        End If
    End Sub

    Protected Sub lb_add_node_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_add_node.Click
        Dim new_node_id As Integer = 0

        If Page.IsValid Then
            Dim btn As LinkButton = sender
            Dim n As BLL.Node = BLL.Node.GetNode(CInt(btn.CommandArgument))

            Dim parent_node As BLL.Node = Nothing
            ' A disabled sibling button means sibling mode, so the new page goes under n's parent;
            ' otherwise it goes under n.
            If lb_addref_sibling.Enabled = False _
            Then parent_node = n.parent_node _
            Else parent_node = n

            ' A Nothing parent, as for a sibling of a top-level node, makes the new page a
            ' root-level node instead.
            If parent_node IsNot Nothing Then
                new_node_id = parent_node.SpawnChildNode(txt_menu_item_text.Text, Nothing)
            Else
                new_node_id = BLL.Node.InsertRootLevelNode(Groove.admin_root.root_id, txt_menu_item_text.Text)
            End If
        End If

        ' A zero id, which is also the result when validation fails, reloads the page. Any other
        ' id opens the designer for the new node.
        If new_node_id = 0 _
        Then Groove.RefreshPage() _
        Else Response.Redirect(String.Format("{0}Designer.aspx?node={1}", Groove.path_admin_site, new_node_id.ToString))

    End Sub

    ''' <summary>
    ''' Falls back to the root's default node, which can itself be Nothing, when no admin node is
    ''' set or the set node is a layout node.
    ''' </summary>
    Public ReadOnly Property current_node() As BLL.Node
        Get
            If Groove.admin_current_node Is Nothing Then
                If Groove.admin_root.default_node Is Nothing _
                Then Return Nothing _
                Else Return Groove.admin_root.default_node
            Else
                If Groove.admin_current_node.layout Then Return Groove.admin_root.default_node _
                                                    Else Return Groove.admin_current_node
            End If
        End Get
    End Property

    ''' <summary>
    ''' Holds the path whose levels rpt_tree shows. It is set in Page_Load and read by item index in
    ''' rpt_tree_ItemDataBound, and it is handed to each child tree.
    ''' </summary>
    Public Property expand_breadcrumb() As List(Of BLL.Node)
        Get
            Return _expand_breadcrumb
        End Get
        Set(ByVal value As List(Of BLL.Node))
            _expand_breadcrumb = value
        End Set
    End Property
    Private _expand_breadcrumb As List(Of BLL.Node)

End Class
End Namespace

' Lists the siblings of one node, ref_node, as a single column of the Site_TreeScroller tree; the
' parent control assigns ref_node and breadcrumb before Load. Each entry gets a type icon, a
' shortened link, an expand button when the node has children, and a "selected" class when it lies
' on the breadcrumb path or is the current node. The expand button's ID carries the id of the
' node's first child. The parent control reads that id back from the postback event target to
' choose the path to expand.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Alravia.Core
Imports Alravia.Core.UI

Namespace UserControls
Public Class Site_TreeScrollerChildTree : Inherits AdminNavControlBase

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        BindControl()
    End Sub

    Private Sub BindControl()
        ' Without a ref_node the whole column hides itself.
        If ref_node Is Nothing = False Then
            Dim sort_type As Integer = 0
            ' Top-level nodes use ManualNodesInsertedLast. Others use their parent's child sort setting.
            If ref_node.parent_id = 0 Then sort_type = BLL.ChildSortType.ManualNodesInsertedLast Else sort_type = ref_node.parent_node.child_sort_type_id

            ' The children of ref_node's parent are ref_node and all its siblings.
            rpt.DataSource = BLL.Node.GetChildNodes(Groove.admin_root.root_id, ref_node.parent_id, sort_type)
            rpt.DataBind()
        Else
            Me.Visible = False
        End If
    End Sub

    Protected Sub rpt_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt.ItemDataBound
        Dim node As BLL.Node = e.Item.DataItem

        If node IsNot Nothing Then
            Dim spn_icon As HtmlControls.HtmlGenericControl = e.Item.FindControl("spn_icon")
            Dim nodisplay As String = String.Empty
            ' For example, a hidden folder gets the class "folderNode nodisplay".
            If node.display = False Then nodisplay = " nodisplay"

            ' Types outside WebPage to LocalFile leave the icon unset.
            Select Case node.node_type_id
                Case BLL.NodeType.WebPage
                    spn_icon.InnerHtml = "Webpage"
                    spn_icon.Attributes.Add("class", String.Format("webpageNode{0}", nodisplay))

                Case BLL.NodeType.Folder
                    spn_icon.InnerHtml = "Folder"
                    spn_icon.Attributes.Add("class", String.Format("folderNode{0}", nodisplay))

                Case BLL.NodeType.ExternalUrl
                    spn_icon.InnerHtml = "External Url"
                    spn_icon.Attributes.Add("class", String.Format("externalUrlNode{0}", nodisplay))

                Case BLL.NodeType.LocalFile
                    spn_icon.InnerHtml = "Local File"
                    spn_icon.Attributes.Add("class", String.Format("localFileNode{0}", nodisplay))

            End Select

            Dim hyp_node As HyperLink = e.Item.FindControl("hyp_node")
            hyp_node.NavigateUrl = GetGoToNodeUrl(node.node_id)

            Dim txt As String = node.menu_item_text

            ' Names over 22 characters are cut to 20 characters plus "...", so a 30-character name
            ' shows as 23 characters.
            If txt.Length > 22 Then txt = txt.Substring(0, 20) + "..."
            hyp_node.Text = txt

            Dim lb_children As LinkButton = e.Item.FindControl("lb_children")
            If node.has_children Then
                lb_children.Visible = True
                ' The new ID is set during data binding, so the postback event target carries the
                ' child's id, which Site_TreeScroller's Page_Load parses.
                lb_children.ID = "lbexpand" + node.child_nodes(0).node_id.ToString
            Else
                lb_children.Visible = False
            End If

            ' A breadcrumb entry whose parent is this node marks the node as an ancestor on the
            ' expanded path, so it is highlighted like the current node.
            Dim expand_node As BLL.Node = ExpandTree(node)
            If expand_node IsNot Nothing Then
                Dim li As HtmlControls.HtmlGenericControl = e.Item.FindControl("li")
                li.Attributes.Add("class", "selected")

            ElseIf node.node_id = current_node.node_id Then
                Dim li As HtmlControls.HtmlGenericControl = e.Item.FindControl("li")
                li.Attributes.Add("class", "selected")

            End If


        End If
    End Sub

    ''' <summary>
    ''' Scans breadcrumb from its start and returns the first entry whose parent_id equals n's id,
    ''' or Nothing, stopping at the first Nothing padding slot. For example, with breadcrumb [A, B
    ''' under A, C under B], n = B returns C and n = C returns Nothing.
    ''' </summary>
    Protected Function ExpandTree(ByVal n As BLL.Node) As BLL.Node
        Dim expand As BLL.Node = Nothing
        Dim bc_counter As Integer = 0

        While bc_counter < breadcrumb.Count And expand Is Nothing
            If breadcrumb(bc_counter) Is Nothing Then
                Exit While
            ElseIf breadcrumb(bc_counter).parent_id = n.node_id Then
                expand = breadcrumb(bc_counter)
            Else
                bc_counter += 1
            End If
        End While

        Return expand
    End Function

    Protected Sub lb_children_Click(ByVal sender As Object, ByVal e As EventArgs)
        BindControl()
    End Sub

    ''' <summary>
    ''' CInt rounds halves to even: sort_order 25 with page_size 10 gives 2.5, which becomes 2,
    ''' while 35 gives 3.5, which becomes 4.
    ''' </summary>
    Private Function GetPageIndexToQuery(ByVal page_size As Integer) As Integer

        Return CInt(ref_node.sort_order / page_size)

    End Function

    Public Property ref_node() As BLL.Node
        Get
            Return _ref_node
        End Get
        Set(ByVal value As BLL.Node)
            _ref_node = value
        End Set
    End Property
    Private _ref_node As BLL.Node

    ''' <summary>
    ''' Unlike Site_TreeScroller's current_node, this returns a layout node as it is rather than
    ''' swapping it for the default node.
    ''' </summary>
    Public ReadOnly Property current_node() As BLL.Node
        Get
            If Groove.admin_current_node Is Nothing Then
                If Groove.admin_root.default_node Is Nothing _
                Then Return Nothing _
                Else Return Groove.admin_root.default_node
            Else
                Return Groove.admin_current_node
            End If
        End Get
    End Property

End Class
End Namespace

' An admin page that shows, in a repeater, either the child nodes of the node named in the node
' query string or the top-level nodes of the admin root when there is none. Each row gets a
' designer link, a type icon, toggles for display, list and menu visibility, and move-up/move-down
' links. lb_Click applies a toggle or a move and rebinds, and lb_sort_Click saves the sort orders
' typed into the rows. Sort controls appear only when ShowSortFields allows it, which depends on
' parent_node being loaded in Page_Load on every request, postbacks included.
Option Explicit On
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Alravia.Core.BLL
Imports Alravia.Core
Imports Alravia.Core.UI

Namespace Webpages
    Public Class BranchPages
        Inherits Core.UI.BaseAdminPage

        Protected WithEvents hyp_page As HyperLink
        Protected WithEvents up As UpdatePanel
        Protected WithEvents rpt_pages As Repeater
        Protected WithEvents lb_sort As LinkButton

#Region " Properties "
        ''' <summary>
        ''' Zero stands for no parent, which BindPage takes to mean the root level.
        ''' </summary>
        Public ReadOnly Property parent_node_id() As Integer
            Get
                If parent_node Is Nothing Then
                    Return 0
                Else
                    Return parent_node.node_id
                End If
            End Get
        End Property

        Private _parent_node As Node = Nothing
        Public Property parent_node() As Node
            Get
                Return _parent_node
            End Get
            Set(ByVal value As Node)
                _parent_node = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the row count from the latest BindPage so ItemDataBound can spot the last row.
        ''' </summary>
        Private _list_count As Integer = 0
        Public Property list_count() As Integer
            Get
                Return _list_count
            End Get
            Set(ByVal value As Integer)
                _list_count = value
            End Set
        End Property


#End Region
        ''' <summary>
        ''' Note:  This page is based off of a page with a query string of node, which determines
        ''' the parent_node.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Any exception from the lookup is caught and treated as no parent, so the page falls
            ' back to the root level instead of failing.
            Try
                parent_node = Node.GetNode(Request.QueryString("node"))
            Catch ex As Exception
                parent_node = Nothing
            End Try

            ' On postback the repeater rebuilds its rows from view state, so binding happens only
            ' on first load or when a command handler calls BindPage.
            If Page.IsPostBack Then
            Else
                BindPage()

            End If
        End Sub

        Protected Sub BindPage()
            Dim page_list As List(Of Node) = Nothing
            If Me.parent_node_id > 0 Then
                page_list = Node.GetChildNodes(Me.parent_node_id)
            Else
                page_list = Node.GetNodesByLevelInTree(Groove.admin_root.root_id, 0)
            End If

            ' Must be set before DataBind, because ItemDataBound compares each row index with it.
            list_count = page_list.Count

            rpt_pages.DataSource = page_list
            rpt_pages.DataBind()

            If ShowSortFields() = False Then
                lb_sort.Visible = False
            End If
        End Sub

        Protected Sub rpt_pages_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_pages.ItemDataBound
            ' Header, footer and separator items carry no DataItem, so only data rows pass the
            ' check below.
            Dim nv As Node = e.Item.DataItem
            If nv Is Nothing = False Then
                Dim hyp_page As HyperLink = e.Item.FindControl("hyp_page")
                hyp_page.NavigateUrl = String.Format("{0}/Designer.aspx?node={1}", Groove.path_admin_site, nv.node_id.ToString)
                hyp_page.Text = nv.menu_item_text

                Dim txt_sort As TextBox = e.Item.FindControl("txt_sortorder")
                ' sort_order is converted to text implicitly; lb_sort_Click converts it back.
                txt_sort.Text = nv.sort_order

                Dim spn_icon As HtmlControls.HtmlGenericControl = e.Item.FindControl("spn_icon")
                ' Hidden nodes get " nodisplay" appended, so a hidden folder gets the class
                ' "folderNode nodisplay".
                Dim cssClassAddition As String = String.Empty
                If nv.display = False Then
                    cssClassAddition = " nodisplay"
                End If
                ' Node types other than these four leave the icon span unchanged.
                Select Case nv.node_type_id
                    Case NodeType.WebPage
                        spn_icon.InnerHtml = "Webpage"
                        spn_icon.Attributes.Add("class", String.Format("webpageNode{0}", cssClassAddition))
                    Case NodeType.Folder
                        spn_icon.InnerHtml = "Folder"
                        spn_icon.Attributes.Add("class", String.Format("folderNode{0}", cssClassAddition))
                    Case NodeType.ExternalUrl
                        spn_icon.InnerHtml = "External Url"
                        spn_icon.Attributes.Add("class", String.Format("externalUrlNode{0}", cssClassAddition))
                    Case NodeType.LocalFile
                        spn_icon.InnerHtml = "Local File"
                        spn_icon.Attributes.Add("class", String.Format("localFileNode{0}", cssClassAddition))
                End Select


                Dim lb_display As LinkButton = e.Item.FindControl("lb_display")
                lb_display.CommandName = "display"
                ' The node id travels in CommandArgument so lb_Click can reload the node on
                ' postback.
                lb_display.CommandArgument = nv.node_id

                If nv.display Then
                    lb_display.Text = "Displays"
                    lb_display.CssClass = String.Empty
                Else
                    lb_display.Text = "Does not display"
                    lb_display.CssClass = "nodisplay"
                End If

                ' The default node shows no display toggle, so its display flag cannot be switched
                ' from this list.
                If nv.is_default_node Then
                    lb_display.Visible = False
                End If

                Dim lb_display_in_lists As LinkButton = e.Item.FindControl("lb_display_in_lists")
                lb_display_in_lists.CommandName = "display_in_lists"
                lb_display_in_lists.CommandArgument = nv.node_id
                If nv.display_in_lists Then
                    lb_display_in_lists.Text = "Displays in lists"
                    lb_display_in_lists.CssClass = String.Empty
                Else
                    lb_display_in_lists.Text = "Does not display in lists"
                    lb_display_in_lists.CssClass = "nodisplay"
                End If

                Dim lb_display_in_menus As LinkButton = e.Item.FindControl("lb_display_in_menus")
                lb_display_in_menus.CommandName = "display_in_menus"
                lb_display_in_menus.CommandArgument = nv.node_id
                If nv.display_in_menus Then
                    lb_display_in_menus.Text = "Displays in menus"
                    lb_display_in_menus.CssClass = String.Empty
                Else
                    lb_display_in_menus.Text = "Does not display in menus"
                    lb_display_in_menus.CssClass = "nodisplay"
                End If

                Dim lb_moveup As LinkButton = e.Item.FindControl("lb_moveup")
                lb_moveup.CommandName = "moveup"
                lb_moveup.CommandArgument = nv.node_id
                ' The first row has nowhere to move up to.
                If e.Item.ItemIndex <= 0 Then
                    lb_moveup.Visible = False
                End If

                Dim lb_movedown As LinkButton = e.Item.FindControl("lb_movedown")
                lb_movedown.CommandName = "movedown"
                lb_movedown.CommandArgument = nv.node_id
                ' Example: with 5 rows, the row at index 4 equals list_count - 1 and loses its
                ' move-down link.
                If e.Item.ItemIndex = list_count - 1 Then
                    lb_movedown.Visible = False
                End If


                ' Applied last, so it hides these controls even on rows where the checks above
                ' left them visible.
                If ShowSortFields() = False Then
                    txt_sort.Visible = False
                    lb_moveup.Visible = False
                    lb_movedown.Visible = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Dispatches on the CommandName set in ItemDataBound, reloads the node from
        ''' CommandArgument, saves the change, then rebinds so every row shows the new state.
        ''' </summary>
        Protected Sub lb_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim lb As LinkButton = DirectCast(sender, LinkButton)
            If lb Is Nothing = False Then


                Dim nv As Node = Node.GetNode(lb.CommandArgument)

                Select Case lb.CommandName
                    Case "display"
                        ' Each toggle flips the stored flag and saves the node at once.
                        nv.display = Not nv.display
                        nv.Update()
                    Case "display_in_lists"
                        nv.display_in_lists = Not nv.display_in_lists
                        nv.Update()
                    Case "display_in_menus"
                        nv.display_in_menus = Not nv.display_in_menus
                        nv.Update()
                    Case "moveup"
                        MoveSortUpDown(nv)
                    Case "movedown"
                        MoveSortUpDown(nv, False)
                End Select

                ' Rebinding also refreshes list_count and the move-link visibility after a
                ' reorder.
                BindPage()

            End If
        End Sub

#Region " Sort Stuff "

        Protected Sub lb_sort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lb_sort.Click
            'get sort order, parent
            Dim nodes As New List(Of Node)
            Dim sortorder_list As New List(Of Integer)
            Dim r As RepeaterItem = Nothing
            For Each r In rpt_pages.Items
                ' The row's node id is read back from lb_display's CommandArgument, set during
                ' binding.
                Dim nv As Node = Node.GetNode(DirectCast(r.FindControl("lb_display"), LinkButton).CommandArgument)
                If nv Is Nothing = False Then

                    Dim sort As Integer = nv.sort_order
                    Try
                        ' An empty or non-numeric entry fails the conversion and keeps the node's
                        ' current sort order.
                        sort = DirectCast(r.FindControl("txt_sortorder"), TextBox).Text

                    Catch ex As Exception
                        sort = nv.sort_order
                    End Try
                    sortorder_list.Add(sort)
                    nodes.Add(nv)

                End If
            Next

            ' The two lists stay index-aligned, so the i-th sort value belongs to the i-th node.
            Node.SyncListSortOrderToList(nodes, sortorder_list)

            BindPage()
        End Sub

        ''' <summary>
        ''' Swaps sort_order with the sibling whose order is exactly one away. Example: moving up a
        ''' node at 5 finds the sibling at 4, gives that sibling 5 and the node 4, then saves both.
        ''' When no sibling holds the adjacent value, nothing changes.
        ''' </summary>
        Private Sub MoveSortUpDown(ByVal n As Node, Optional ByVal up As Boolean = True)
            Dim l As List(Of Node) = Nothing
            ' A parent_id of 0 marks a top-level node, so its siblings come from the admin root's
            ' first level, as in BindPage.
            If n.parent_id = 0 Then
                l = Node.GetNodesByLevelInTree(Groove.admin_root.root_id, 0)
            Else
                l = Node.GetChildNodes(n.parent_id)
            End If

            Dim flag As Boolean = False
            For Each nv As Node In l
                If up Then
                    If nv.sort_order + 1 = n.sort_order Then
                        nv.sort_order = n.sort_order
                        n.sort_order -= 1
                        flag = True
                    End If
                Else
                    If nv.sort_order = n.sort_order + 1 Then
                        nv.sort_order = n.sort_order
                        n.sort_order += 1
                        flag = True
                    End If
                End If

                ' Stops after the first swap; continuing could match a second sibling against the
                ' node's new order and shift it again.
                If flag Then
                    nv.Update()
                    n.Update()
                    Exit For
                End If
            Next

        End Sub

        ''' <summary>
        ''' method to check whether or not we can show the sort fields
        ''' </summary>
        ''' <returns>True if the parent sorts its pages by hand</returns>
        Private Function ShowSortFields() As Boolean
            ' Root-level listings have no parent_node and always allow sorting; otherwise either
            ' manual child sort type allows it.
            If parent_node Is Nothing Then Return True
            If parent_node.child_sort_type = ChildSortType.ManualNodesInsertedFirst Or parent_node.child_sort_type = ChildSortType.ManualNodesInsertedLast Then
                Return True
            End If
            Return False
        End Function

#End Region

    End Class

End Namespace

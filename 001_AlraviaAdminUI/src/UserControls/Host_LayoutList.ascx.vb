' Lists the admin root's layout nodes, each with edit links and a delete wizard. Page_Load binds
' the list, and rpt_ItemDataBound sets up each row. dwiz_Click deletes the layout whose node id
' that row stored in the wizard's CommandArgument.
Imports System.Web.UI.WebControls
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports Alravia.Core.UI
Imports Alravia.Admin.UI.Controls

Namespace UserControls
Public Class Host_LayoutList
    Inherits CoreControlBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lit_noitems.Visible = False

        rpt.DataSource = Groove.admin_root.layouts
        rpt.DataBind()

        ' Checked after DataBind so the count reflects the bound layouts; zero rows shows the
        ' no-items literal.
        If rpt.Items.Count = 0 Then
            lit_noitems.Visible = True
        End If

    End Sub

    Protected Sub rpt_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt.ItemDataBound
        Dim layoutNode As Node = DirectCast(e.Item.DataItem, Node)
        If Not layoutNode Is Nothing Then
            Dim url As String = String.Format("{0}LayoutEditor.aspx?node={1}", Groove.path_admin_host, layoutNode.node_id)
            Dim hyp_name As HyperLink = DirectCast(e.Item.FindControl("hyp_layout"), HyperLink)
            hyp_name.NavigateUrl = url
            hyp_name.ToolTip = layoutNode.menu_item_text
            hyp_name.Text = layoutNode.menu_item_text

            Dim hyp_edit As HyperLink = DirectCast(e.Item.FindControl("hyp_edit"), HyperLink)
            hyp_edit.Text = "edit"
            hyp_edit.ToolTip = "Edit"
            hyp_edit.NavigateUrl = url

            Dim dwiz As CommitWizard = DirectCast(e.Item.FindControl("dwiz"), 
                CommitWizard)
            dwiz.ToolTip = "Delete"
            Dim lit_inuse As Literal = DirectCast(e.Item.FindControl("lit_inuse"), Literal)

            ' A layout still in use cannot be deleted. For example, node 42 used by 3 nodes gives
            ' 3 > 0, so the wizard is hidden and the in-use note is shown. Only unused layouts get
            ' their id stored for dwiz_Click.
            If Node.GetNodesUseLayoutCount(layoutNode.node_id) > 0 Then
                dwiz.Visible = False
                lit_inuse.Visible = True
            Else
                dwiz.CommandArgument = CStr(layoutNode.node_id)
                lit_inuse.Visible = False
            End If

        End If
    End Sub

    Protected Sub dwiz_Click(sender As Object, e As EventArgs)
        Dim dwiz As CommitWizard = DirectCast(sender, CommitWizard)
        ' Parses the node id stored at bind time, deletes that layout and refreshes the page.
        Dim layout As Node = Node.GetNode(CInt(dwiz.CommandArgument))
        layout.Delete()
        Groove.RefreshPage()

    End Sub

End Class
End Namespace

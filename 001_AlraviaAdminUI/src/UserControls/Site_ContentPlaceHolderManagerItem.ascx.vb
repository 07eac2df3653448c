' Lists, in a repeater, the node controls placed in one content placeholder of the current node,
' or the node's orphaned controls when the placeholder name equals the inherited orphan title. An
' admin can open an item's editor, reorder items, move one to another placeholder or delete one.
' Page_Load binds on every request, and each postback handler then changes ViewState or stored
' data and calls BindControl again so that ItemDataBound renders the new state. The ViewState keys
' load_editor and editor_index remember which row's editor is open.
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports Alravia.Admin.UI.Controls
Imports Alravia.Core.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Web.Security

Namespace UserControls
Partial Public Class Site_ContentPlaceHolderManagerItem
    Inherits ContentPlaceHolderManagerBase

    ''' <summary>
    ''' Filled by BindControl on every load, so the row indexes and neighbours used by the click
    ''' handlers refer to this request's freshly queried list.
    ''' </summary>
    Public Property nodecontrols As List(Of Core.BLL.NodeControl) = Nothing

    Public Property cph As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without a placeholder name there is nothing to query, so the control hides itself and
        ' binds nothing.
        If String.IsNullOrEmpty(Me.cph) Then
            Me.Visible = False
            Exit Sub
        End If

        ' Only a non-postback request resets the editor state; postbacks keep what a click handler
        ' stored, so an opened editor survives later postbacks raised inside it.
        If Page.IsPostBack = False Then
            ViewState("load_editor") = False
            ViewState("editor_index") = -1
        End If

        '   BIND
        BindControl()
    End Sub

    Private Sub BindControl()
        ' When the node is managed on publish, the inherited publish_id becomes the working
        ' publish's id, and ItemDataBound checks it to flag missing publish information.
        If obj_node.managed_on_publish Then publish_id = Core.UI.Groove.publish_admin_working.publish_id
        If String.Equals(cph, orphaned_control_title) = False Then
            nodecontrols = NodeControl.GetNodeControlsByContentPlaceHolder(obj_node.node_id, publish_id, cph)
        Else
            nodecontrols = NodeControl.GetOrphanedNodeControlsByNodeID(obj_node.node_id, publish_id, contentplaceholder_list)
        End If
        rpt_controls.DataSource = nodecontrols
        rpt_controls.DataBind()
    End Sub


#Region "REPEATER"

    Protected Sub rpt_controls_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rpt_controls.ItemDataBound
        Dim obj_nodecontrol = DirectCast(e.Item.DataItem, NodeControl)

        If obj_nodecontrol IsNot Nothing Then
            Dim li = DirectCast(e.Item.FindControl("li"), System.Web.UI.HtmlControls.HtmlGenericControl)
            li.Attributes.Add("class", "contentControl")

            '   editor link
            Dim lb_call_editor As LinkButton = DirectCast(e.Item.FindControl("lb_call_editor"), LinkButton)
            ' The row index is stored, not the id; lb_call_editor_Click applies it to
            ' nodecontrols, which Page_Load has rebound before the click runs.
            lb_call_editor.CommandArgument = e.Item.ItemIndex
            lb_call_editor.Text = obj_nodecontrol.name
            If Me.publish_id > 0 Then
                If obj_nodecontrol.ControlSettingDictionary.ContainsKey("publish") Then
                    If obj_nodecontrol.ControlSettingDictionary("publish").value = False Then
                        lb_call_editor.Text &= " <span class=""review"">(Missing publish information)</span>"
                    End If
                End If
            End If

            lb_call_editor.ToolTip = "Click to open"

            '   close link
            Dim hyp_close_editor = DirectCast(e.Item.FindControl("hyp_close_editor"), HyperLink)
            hyp_close_editor.NavigateUrl = Me.Request.Url.AbsoluteUri
            hyp_close_editor.Text = obj_nodecontrol.name
            hyp_close_editor.Visible = False 'start inactive/hidden
            hyp_close_editor.ToolTip = "Click to close"

            '   sorting
            Dim lb_sortup As LinkButton = DirectCast(e.Item.FindControl("lb_sortup"), LinkButton)
            lb_sortup.CommandArgument = obj_nodecontrol.node_control_id
            lb_sortup.CommandName = "sortup"

            ' The first row gets no up link and, below, the last row no down link, so each
            ' rendered sort link has a neighbour on its side in the bound list.
            If e.Item.ItemIndex = 0 Then lb_sortup.Visible = False

            Dim lb_sortdown As LinkButton = DirectCast(e.Item.FindControl("lb_sortdown"), LinkButton)
            lb_sortdown.CommandArgument = obj_nodecontrol.node_control_id
            lb_sortdown.CommandName = "sortdown"

            If e.Item.ItemIndex >= nodecontrols.Count - 1 Then lb_sortdown.Visible = False

            '   MOVE FIELDSET
            Dim lb_move As LinkButton = DirectCast(e.Item.FindControl("lb_move"), LinkButton)
            lb_move.CommandArgument = obj_nodecontrol.node_control_id

            Dim ddl_cph As DropDownList = DirectCast(e.Item.FindControl("ddl_cph"), DropDownList)

            Dim fld_move = DirectCast(e.Item.FindControl("fld_move"), System.Web.UI.HtmlControls.HtmlGenericControl)
            ' The move fieldset is filled and shown only on the postback raised by this row's move
            ' link or dropdown; in every other case it stays hidden and unbound.
            If Me.GetEventTargetClicked <> lb_move.ClientID And Me.GetEventTargetClicked <> ddl_cph.ClientID Then
                fld_move.Visible = False
            Else
                ddl_cph.DataSource = contentplaceholder_list
                ddl_cph.DataBind()

                ' The extra orphan entry carries the MD5 hash of the title as its value, which
                ' ddl_cph_SelectedIndexChanged then stores as the placeholder name.
                ddl_cph.Items.Add(New ListItem(orphaned_control_title, FormsAuthentication.HashPasswordForStoringInConfigFile(orphaned_control_title, "MD5")))
                ddl_cph.SelectedValue = obj_nodecontrol.contentplaceholder

                fld_move.Visible = True
            End If

            '   delete wizard
            Dim dwiz = DirectCast(e.Item.FindControl("dwiz"), CommitWizard)
            dwiz.CommandArgument = obj_nodecontrol.node_control_id

            '   put up node 
            Dim lit_node_control_id = DirectCast(e.Item.FindControl("lit_node_control_id"), Literal)
            lit_node_control_id.Text = obj_nodecontrol.node_control_id.ToString

            '   topline (register label)
            Dim lbl_register As Label = DirectCast(e.Item.FindControl("lbl_register"), Label)

            '   bottom line (display text on page)
            Dim lbl_callout As Label = DirectCast(e.Item.FindControl("lbl_callout"), Label)

            '   turn the source into the register tag name
            Dim filename = obj_nodecontrol.control.ascx_source
            ' Keeps the file name after the last slash, lowercased, without .ascx:
            ' ~/controls/TextBlock.ascx gives textblock; with no slash LastIndexOf returns -1 and
            ' the whole string is used.
            Dim tagname As String = filename.Substring(filename.LastIndexOf("/") + 1).ToLower.Replace(".ascx", "")
            tagname = tagname.ToLower

            '   add registration
            lbl_register.Text = Server.HtmlEncode(String.Format("<%@ register tagprefix=""mfb"" tagname=""{0}"" src=""{1}"" %>", tagname, obj_nodecontrol.control.ascx_source))

            '   add call out tag
            lbl_callout.Text = Server.HtmlEncode(String.Format("<mfb:{0} runat=""server"" node_control_id=""{1}"" />", tagname, obj_nodecontrol.node_control_id))

            '--------------------------------------------------------------------------------------------

            '   DIV EDITOR LAYER
            Dim control_editor_id As String = String.Format("{0}_{1}", e.Item.ClientID, "TAGGEDEDITOR")
            Dim div_editor As System.Web.UI.HtmlControls.HtmlGenericControl = DirectCast(e.Item.FindControl("div_editor"), System.Web.UI.HtmlControls.HtmlGenericControl)

            ' And binds tighter than Or: the editor opens when ViewState marks this row as open,
            ' or when the event target contains this row's editor prefix.
            If CBool(ViewState("load_editor")) = True And CInt(ViewState("editor_index")) = e.Item.ItemIndex Or Me.GetEventTargetClicked.Contains(control_editor_id) Then

                '   set initial state of objects, both are visible, but turned off
                hyp_close_editor.Visible = True
                lb_call_editor.Visible = False

                dwiz.Enabled = False 'disable delete so they have to close their editor first.
                li.Attributes.Add("class", "contentControl box enriched active") 'green text class

                '   LOAD
                Dim ascx_loaded As Object = Nothing
                If String.IsNullOrEmpty(obj_nodecontrol.control.ascx_source_editor) = False Then
                    ascx_loaded = Me.LoadControl(obj_nodecontrol.control.ascx_source_editor)
                Else
                    ascx_loaded = Me.LoadControl(obj_nodecontrol.control.ascx_source)
                End If

                '   set defaults
                Try
                    ' ascx_loaded is typed Object, so this late-bound assignment throws at run
                    ' time when the loaded control lacks the property.
                    ascx_loaded.node_control_id = obj_nodecontrol.node_control_id
                Catch ex As Exception
                    '   current control does not have node_control_id
                End Try
                ascx_loaded.ID = "TAGGEDEDITOR"

                Dim hyp_close As New HyperLink
                ' Cancel links to the current path and query, so following it is a new
                ' non-postback request that resets the editor state in Page_Load.
                hyp_close.NavigateUrl = Me.Request.Url.PathAndQuery
                hyp_close.Text = "Cancel"
                hyp_close.CssClass = "button enriched cancel"

                div_editor.Controls.Add(ascx_loaded)
                div_editor.Controls.Add(hyp_close)
                div_editor.Visible = True
            Else
                div_editor.Visible = False
            End If
        End If
    End Sub

    Protected Sub lb_call_editor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lb_call_editor As LinkButton = DirectCast(sender, LinkButton)
        Dim item_index = CInt(lb_call_editor.CommandArgument)

        Dim nc = nodecontrols(item_index)

        If nc IsNot Nothing Then
            ViewState("load_editor") = True
            ViewState("editor_index") = item_index
        End If

        ' Page_Load already bound before this event ran, so binding again lets ItemDataBound see
        ' the new ViewState and open the editor.
        BindControl()
    End Sub

    Protected Sub lb_sort_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lb As LinkButton = DirectCast(sender, LinkButton)
        Dim obj_nodecontrol = NodeControl.GetNodeControl(lb.CommandArgument)
        ' The neighbour it passes, as Page_Load bound the list, takes this control's old order,
        ' and this control moves one beyond it.
        Dim i As Integer = nodecontrols.FindIndex(Function(nc) nc.node_control_id = obj_nodecontrol.node_control_id)
        ' Example: neighbouring rows with orders 4 and 5, sort up on the 5 at index i: the row at
        ' i-1 gets 5 and this one 4.
        Dim other As NodeControl = nodecontrols(If(lb.CommandName = "sortup", i - 1, i + 1))
        other.sort_order = obj_nodecontrol.sort_order
        other.Update()
        If lb.CommandName = "sortup" Then
            obj_nodecontrol.sort_order = obj_nodecontrol.sort_order - 1
        Else
            obj_nodecontrol.sort_order = obj_nodecontrol.sort_order + 1
        End If
        obj_nodecontrol.Update()

        BindControl()
    End Sub

    Protected Sub lb_move_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lb As LinkButton = DirectCast(sender, LinkButton)
        Dim ncid = CInt(lb.CommandArgument)

        ' Page_Load's binding already showed this row's fieldset, since the event target was this
        ' link; the hidden field keeps the id for the dropdown's later postback.
        hid_node_control_id.Value = ncid
    End Sub

    Protected Sub ddl_cph_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ddl_cph As DropDownList = DirectCast(sender, DropDownList)
        Dim ncid = CInt(hid_node_control_id.Value)

        Dim nc = NodeControl.GetNodeControl(ncid)
        nc.contentplaceholder = ddl_cph.SelectedValue
        nc.Update()

        Groove.RefreshPage()
    End Sub

    Protected Sub dwiz_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wiz = DirectCast(sender, CommitWizard)
        Dim ncid = CInt(wiz.CommandArgument)

        NodeControl.DeleteNodeControl(ncid)

        ' Rebinding after the delete drops the row, which Page_Load bound before it was removed.
        BindControl()
    End Sub

#End Region
End Class
End Namespace

<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Site_ContentPlaceHolderManagerItem" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<ul class="contentControls">
<asp:Repeater ID="rpt_controls" runat="server">
    <ItemTemplate>
        <li id="li" runat="server">
            <asp:LinkButton ID="lb_call_editor" runat="server" CausesValidation="false" OnClick="lb_call_editor_Click" />
            <asp:HyperLink ID="hyp_close_editor" runat="server" />
            <asp:LinkButton ID="lb_sortup" runat="server" Text="Up" CausesValidation="false" OnClick="lb_sort_Click" />
            <asp:LinkButton ID="lb_sortdown" runat="server" Text="Down" CausesValidation="false" OnClick="lb_sort_Click" />
            <asp:LinkButton ID="lb_move" runat="server" Text="Move" CausesValidation="false" OnClick="lb_move_Click" />
            <fieldset id="fld_move" runat="server">
                <asp:DropDownList ID="ddl_cph" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_cph_SelectedIndexChanged" />
            </fieldset>
            <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete" message="The control will be removed from this page." OnClick="dwiz_Click" />
            <span class="nodeControlId"><asp:Literal ID="lit_node_control_id" runat="server" /></span>
            <code><asp:Label ID="lbl_register" runat="server" /></code>
            <code><asp:Label ID="lbl_callout" runat="server" /></code>
            <div id="div_editor" runat="server" class="editor"></div>
        </li>
    </ItemTemplate>
</asp:Repeater>
</ul>
<asp:HiddenField ID="hid_node_control_id" runat="server" />

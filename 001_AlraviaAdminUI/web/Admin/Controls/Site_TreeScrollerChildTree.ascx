<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Site_TreeScrollerChildTree" %>
<ul>
<asp:Repeater ID="rpt" runat="server">
    <ItemTemplate>
        <li id="li" runat="server">
            <span id="spn_icon" runat="server"></span>
            <asp:HyperLink ID="hyp_node" runat="server" />
            <asp:LinkButton ID="lb_children" runat="server" Text="&gt;" ToolTip="Show sub-pages" CausesValidation="false" OnClick="lb_children_Click" />
        </li>
    </ItemTemplate>
</asp:Repeater>
</ul>

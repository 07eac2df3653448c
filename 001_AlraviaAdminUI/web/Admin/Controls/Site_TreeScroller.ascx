<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Site_TreeScroller" %>
<asp:UpdatePanel ID="up" runat="server">
    <ContentTemplate>
        <div id="div_breadcrumb" runat="server" class="breadcrumb">
            <ul>
            <asp:Repeater ID="rpt_breadcrumb" runat="server">
                <ItemTemplate>
                    <li>
                        <asp:HyperLink ID="hyp_node" runat="server" />
                        <asp:LinkButton ID="lb_open_nodeform" runat="server" Text="+" ToolTip="Add a page here" CausesValidation="false" OnClick="lb_open_nodeform_Click" />
                        <span id="spn_nopages" runat="server">No pages</span>
                    </li>
                </ItemTemplate>
            </asp:Repeater>
            </ul>
            <div class="tree">
            <asp:Repeater ID="rpt_tree" runat="server">
                <ItemTemplate><div class="level"><asp:PlaceHolder ID="ph_tree" runat="server" /></div></ItemTemplate>
            </asp:Repeater>
            </div>
            <div class="branchpages">
            <asp:Repeater ID="rpt_branchpages" runat="server">
                <ItemTemplate><asp:HyperLink ID="hyp" runat="server" Text="List the pages of this level" /></ItemTemplate>
            </asp:Repeater>
            </div>
        </div>
        <div id="div_add_node" runat="server" class="addNode">
            <asp:LinkButton ID="lb_addref_sibling" runat="server" Text="Add a page beside {0}" CausesValidation="false" />
            <asp:LinkButton ID="lb_addref_subpage" runat="server" Text="Add a page beneath {0}" CausesValidation="false" />
            <asp:Label ID="lbl_txt_menu_item_text" runat="server">Menu item text <asp:TextBox ID="txt_menu_item_text" runat="server" /></asp:Label>
            <asp:RequiredFieldValidator ID="rfv_menu_item_text" runat="server" ControlToValidate="txt_menu_item_text" ValidationGroup="addnode" ErrorMessage="Enter the menu item text" Display="Dynamic" />
            <asp:LinkButton ID="lb_add_node" runat="server" Text="Add page" ValidationGroup="addnode" />
            <asp:HyperLink ID="hyp_cancel_add_node" runat="server" Text="Cancel" />
        </div>
    </ContentTemplate>
</asp:UpdatePanel>

<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Site_NodeHeader" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:ScriptManagerProxy ID="smp" runat="server" />
<ul class="nodeTypes">
<asp:Repeater ID="rpt_node_type" runat="server">
    <ItemTemplate>
        <li id="li" runat="server">
            <asp:LinkButton ID="lb_node_type" runat="server" CausesValidation="false" OnClick="lb_node_type_Click" />
            <asp:Label ID="lbl_description" runat="server" />
        </li>
    </ItemTemplate>
</asp:Repeater>
</ul>
<asp:UpdatePanel ID="up" runat="server">
    <ContentTemplate>
        <asp:Literal ID="lit_node_id" runat="server" />
        <asp:HyperLink ID="hyp_preview" runat="server" Text="Preview" Target="_blank" />
        <h2><asp:Label ID="lbl_menu_item_text" runat="server" /></h2>
        <fieldset>
            <label>Menu item text <asp:TextBox ID="txt_menu_item_text" runat="server" /></label>
            <asp:RequiredFieldValidator ID="rfv_menu_item_txt" runat="server" ControlToValidate="txt_menu_item_text" ValidationGroup="nodeheader" ErrorMessage="Enter the menu item text" Display="Dynamic" />
            <asp:Label ID="lbl_txt_slug" runat="server">Slug <asp:TextBox ID="txt_slug" runat="server" /></asp:Label>
            <asp:LinkButton ID="lb_save" runat="server" Text="Save" ValidationGroup="nodeheader" />
            <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
        </fieldset>
        <alc:LabelHiddenTextbox ID="lht_page_link_text" runat="server" />
        <alc:LabelHiddenTextbox ID="lht_short_description" runat="server" textbox_rows="3" />
        <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete this page" commit_text="Delete" message="The page will be deleted." />
        <asp:HyperLink ID="hyp_children" runat="server" Visible="false" />
    </ContentTemplate>
</asp:UpdatePanel>
<fieldset id="fld_external" runat="server">
    <asp:UpdatePanel ID="upex" runat="server">
        <ContentTemplate>
            <asp:Label ID="lbl_txt_external_url" runat="server" AssociatedControlID="txt_external_url" />
            <asp:TextBox ID="txt_external_url" runat="server" />
            <asp:RequiredFieldValidator ID="rfv_external_url" runat="server" ControlToValidate="txt_external_url" ValidationGroup="external" ErrorMessage="Enter the address" Display="Dynamic" />
            <asp:Label ID="lbl_external_example" runat="server" />
            <asp:Label ID="lbl_ddl_link_target" runat="server" AssociatedControlID="ddl_link_target" Text="Open in" />
            <asp:DropDownList ID="ddl_link_target" runat="server">
                <asp:ListItem Value="" Text="(default)" />
                <asp:ListItem Value="_self" Text="The same window" />
                <asp:ListItem Value="_blank" Text="A new window" />
            </asp:DropDownList>
            <asp:LinkButton ID="lb_save_external_url" runat="server" Text="Save" ValidationGroup="external" />
            <asp:Label ID="lbl_message" runat="server" Text="Saved" />
        </ContentTemplate>
    </asp:UpdatePanel>
</fieldset>

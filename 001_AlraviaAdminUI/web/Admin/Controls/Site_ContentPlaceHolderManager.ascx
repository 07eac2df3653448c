<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Site_ContentPlaceHolderManager" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<div class="cphmanager">
    <asp:Literal ID="litOpen" runat="server" />
    <fieldset class="addControl">
        <asp:Label ID="lbl_ddl_cph" runat="server">Placeholder <asp:DropDownList ID="ddl_cph" runat="server" /></asp:Label>
        <asp:Label ID="lbl_name" runat="server">Name <asp:TextBox ID="txt_name" runat="server" /></asp:Label>
        <asp:RequiredFieldValidator ID="rfv_txt_name" runat="server" ControlToValidate="txt_name" ValidationGroup="cph_add" ErrorMessage="Enter a name" Display="Dynamic" />
        <asp:Label ID="lbl_ddl_control" runat="server">Control <asp:DropDownList ID="ddl_control" runat="server" /></asp:Label>
        <asp:RequiredFieldValidator ID="rfv_ddl_control" runat="server" ControlToValidate="ddl_control" InitialValue="0" ValidationGroup="cph_add" ErrorMessage="Select a control" Display="Dynamic" />
        <asp:LinkButton ID="lb_add" runat="server" Text="Add" ValidationGroup="cph_add" />
    </fieldset>
    <asp:Repeater ID="rpt_cph" runat="server">
        <ItemTemplate>
            <div class="contentPlaceHolder">
                <h4><asp:Literal ID="lit_cph" runat="server" /></h4>
                <asp:PlaceHolder ID="ph" runat="server" />
            </div>
        </ItemTemplate>
    </asp:Repeater>
    <asp:UpdatePanel ID="upds" runat="server">
        <ContentTemplate>
            <div id="div_designer" runat="server" class="designer">
                <alc:LabelHiddenDropDownBox ID="lhddl_masterpage" runat="server" />
                <alc:LabelHiddenDropDownBox ID="lhddl_theme" runat="server" />
            </div>
        </ContentTemplate>
    </asp:UpdatePanel>
</div>

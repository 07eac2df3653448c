<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Host_themes" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:UpdatePanel ID="up" runat="server">
    <ContentTemplate>
        <asp:CheckBoxList ID="chkl_themes" runat="server" AutoPostBack="true" />
        <asp:Literal ID="lit_success" runat="server" Text="<p class='success'>The theme was registered.</p>" />
        <asp:Panel ID="pnl_delete" runat="server">
            <p>Unregister this theme? <asp:Literal ID="lit_remove_name" runat="server" /></p>
            <asp:LinkButton ID="lb_delete" runat="server" Text="Unregister" CausesValidation="false" />
            <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
        </asp:Panel>
        <alc:LabelHiddenDropDownBox ID="lhddl_globaltheme" runat="server" />
    </ContentTemplate>
</asp:UpdatePanel>

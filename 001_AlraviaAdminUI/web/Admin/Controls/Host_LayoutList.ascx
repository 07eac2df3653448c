<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Host_LayoutList" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:UpdatePanel ID="up" runat="server">
    <ContentTemplate>
        <ul class="layouts">
        <asp:Repeater ID="rpt" runat="server">
            <ItemTemplate>
                <li>
                    <asp:HyperLink ID="hyp_layout" runat="server" />
                    <asp:HyperLink ID="hyp_edit" runat="server" />
                    <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete" message="The layout will be deleted." OnClick="dwiz_Click" />
                    <asp:Literal ID="lit_inuse" runat="server" Text="<span class='inuse'>In use</span>" />
                </li>
            </ItemTemplate>
        </asp:Repeater>
        </ul>
        <asp:Literal ID="lit_noitems" runat="server" Text="<p>There are no layouts yet.</p>" />
    </ContentTemplate>
</asp:UpdatePanel>

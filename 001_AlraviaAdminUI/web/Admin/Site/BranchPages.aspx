<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.BranchPages" ClientIDMode="AutoID" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <table class="branchPages">
            <asp:Repeater ID="rpt_pages" runat="server">
                <ItemTemplate>
                    <tr>
                        <td><asp:TextBox ID="txt_sortorder" runat="server" Columns="3" /></td>
                        <td><span id="spn_icon" runat="server"></span> <asp:HyperLink ID="hyp_page" runat="server" /></td>
                        <td><asp:LinkButton ID="lb_display" runat="server" CausesValidation="false" OnClick="lb_Click" /></td>
                        <td><asp:LinkButton ID="lb_display_in_lists" runat="server" CausesValidation="false" OnClick="lb_Click" /></td>
                        <td><asp:LinkButton ID="lb_display_in_menus" runat="server" CausesValidation="false" OnClick="lb_Click" /></td>
                        <td><asp:LinkButton ID="lb_moveup" runat="server" Text="Up" CausesValidation="false" OnClick="lb_Click" />
                            <asp:LinkButton ID="lb_movedown" runat="server" Text="Down" CausesValidation="false" OnClick="lb_Click" /></td>
                    </tr>
                </ItemTemplate>
            </asp:Repeater>
            </table>
            <asp:LinkButton ID="lb_sort" runat="server" Text="Save the sort order" CausesValidation="false" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

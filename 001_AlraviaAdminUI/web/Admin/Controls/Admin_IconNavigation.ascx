<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Admin_IconNavigation" %>
<ul class="iconnavigation">
    <li><asp:HyperLink ID="hyp_dashboard" runat="server" Text="Dashboard" /></li>
    <li id="li_sitemap" runat="server"><asp:HyperLink ID="hyp_sitemap_opener" runat="server" Text="Sitemap" /></li>
    <li id="li_publish" runat="server"><asp:HyperLink ID="hyp_publish" runat="server" Text="Publish" /></li>
    <li><asp:HyperLink ID="hyp_membership" runat="server" Text="Membership" /></li>
    <li id="li_extensions" runat="server">Extensions
        <ul>
            <asp:Repeater ID="rpt" runat="server">
                <ItemTemplate><li><asp:HyperLink ID="hyp" runat="server" /></li></ItemTemplate>
            </asp:Repeater>
        </ul>
    </li>
    <li id="li_help" runat="server" visible="false">Help</li>
</ul>

<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.PingServices" Title="Ping services" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Ping services</h2>
    <alc:HtmlRetriever ID="Htmlretriever1" runat="server" html_for="pingservices" page_group="host" />
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <asp:Label ID="lbl_txt_name" runat="server" AssociatedControlID="txt_name" Text="Ping service URL" />
            <asp:TextBox ID="txt_name" runat="server" />
            <asp:RequiredFieldValidator ID="rfv_txt_name" runat="server" ControlToValidate="txt_name" ValidationGroup="add" ErrorMessage="Enter a URL" Display="Dynamic" />
            <asp:LinkButton ID="lb_add" runat="server" Text="Add" ValidationGroup="add" />
            <ul class="pingservices">
                <asp:Repeater ID="rpt" runat="server">
                    <ItemTemplate>
                        <li>
                            <alc:LabelHiddenTextbox ID="lht" runat="server" OnClick="lht_Click" />
                            <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete ping service" message="The ping service will be deleted." Causesvalidation="false" OnClick="dwiz_Click" />
                        </li>
                    </ItemTemplate>
                </asp:Repeater>
            </ul>
            <asp:Label ID="lbl_message" runat="server" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

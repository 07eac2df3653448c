<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.WebsiteInformation" Title="Website information" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Website information</h2>
    <asp:UpdatePanel ID="up_generalinfo" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Name</legend>
                <alc:LabelHiddenTextbox ID="lht_name" runat="server" />
            </fieldset>
            <fieldset>
                <legend>Description</legend>
                <alc:LabelHiddenTextbox ID="lht_description" runat="server" textbox_rows="4" label="(No description)" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="up_existdomains" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Domains</legend>
                <ul class="domains">
                    <asp:Repeater ID="rpt" runat="server">
                        <ItemTemplate>
                            <li>
                                <asp:Label ID="lbl_domain_name" runat="server" />
                                <asp:LinkButton ID="lb_primary" runat="server" Text="Make primary" OnClick="lb_primary_Click" CausesValidation="false" />
                                <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete domain" message="The domain will be deleted." Causesvalidation="false" OnClick="dwiz_Domain_Click" />
                            </li>
                        </ItemTemplate>
                    </asp:Repeater>
                </ul>
                <asp:Label ID="lbl_domainname" runat="server" AssociatedControlID="txt_domainname" Text="Domain name" />
                <asp:TextBox ID="txt_domainname" runat="server" />
                <asp:RequiredFieldValidator ID="rfv_domainname" runat="server" ControlToValidate="txt_domainname" ValidationGroup="domain" ErrorMessage="Enter a domain name" Display="Dynamic" />
                <asp:LinkButton ID="lb_add" runat="server" Text="Add domain" ValidationGroup="domain" />
                <p>
                    <asp:CheckBox ID="chk_enforce_primary_domain" runat="server" AutoPostBack="true" Text="Enforce the primary domain" />
                    <span id="saved_message" runat="server" visible="false" class="saved">Saved</span>
                </p>
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="up_delete" runat="server">
        <ContentTemplate>
            <fieldset id="fs_delete" runat="server">
                <legend id="lgd_delete" runat="server">Delete Website</legend>
                <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete this website" commit_text="Delete website" message="The website and all its pages will be deleted." Causesvalidation="false" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

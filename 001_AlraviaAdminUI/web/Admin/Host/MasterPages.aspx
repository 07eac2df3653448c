<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.MasterPages" Title="Master pages" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Master pages</h2>
    <alc:HtmlRetriever ID="htmlretriever" runat="server" html_for="masterpages" page_group="host" />
    <asp:UpdatePanel ID="upio" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Folders</legend>
                <asp:Label ID="lbl_ddl_dir" runat="server" AssociatedControlID="ddl_dir" Text="Folder" />
                <asp:DropDownList ID="ddl_dir" runat="server" AutoPostBack="true" />
                <asp:LinkButton ID="lb_showsubdir" runat="server" CommandArgument="subdir" Text="Add a sub-folder" CausesValidation="false" />
                <asp:LinkButton ID="lb_showaddmaster" runat="server" CommandArgument="addmaster" Text="Add a master page" CausesValidation="false" />
                <asp:HyperLink ID="hyp_cancelshow" runat="server" />
                <alc:CommitWizard ID="dwiz_dir" runat="server" start_text="Delete this folder" commit_text="Delete folder" message="The empty folder will be deleted." ValidationGroup="deletedir" />
                <asp:Label ID="lbl_nodeletedir" runat="server" Text="Only an empty folder can be deleted." />
                <asp:Panel ID="pnl_subdir" runat="server">
                    <asp:Label ID="lbl_txt_subdir" runat="server" AssociatedControlID="txt_subdir" Text="Sub-folder name" />
                    <asp:TextBox ID="txt_subdir" runat="server" />
                    <asp:RequiredFieldValidator ID="rfv_txt_subdir" runat="server" ControlToValidate="txt_subdir" ValidationGroup="subdir" ErrorMessage="Enter a folder name" Display="Dynamic" />
                    <alc:CommitWizard ID="cwiz_createdirectory" runat="server" CommandArgument="subdir" ValidationGroup="subdir" start_text="Create folder" commit_text="Create" message="The folder will be created." />
                </asp:Panel>
                <asp:Panel ID="pnl_addmaster" runat="server">
                    <asp:Label ID="lbl_txt_newmasterpage" runat="server" AssociatedControlID="txt_newmasterpage" Text="Master page file name" />
                    <asp:TextBox ID="txt_newmasterpage" runat="server" />
                    <asp:RequiredFieldValidator ID="rfv_txt_newmasterpage" runat="server" ControlToValidate="txt_newmasterpage" ValidationGroup="masterpage" ErrorMessage="Enter a file name" Display="Dynamic" />
                    <alc:CommitWizard ID="cwiz_newmasterpage" runat="server" CommandArgument="masterpage" ValidationGroup="masterpage" start_text="Create master page" commit_text="Create" message="The master page will be created from the code template." />
                </asp:Panel>
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Master pages in this folder not yet registered</legend>
                <asp:Repeater ID="rpt_files" runat="server">
                    <HeaderTemplate><ul class="files"></HeaderTemplate>
                    <ItemTemplate>
                        <li>
                            <asp:Literal ID="lit_filename" runat="server" />
                            <asp:TextBox ID="txt_alias" runat="server" />
                            <asp:RequiredFieldValidator ID="rfv_alias" runat="server" ControlToValidate="txt_alias" ErrorMessage="Enter an alias" Display="Dynamic" />
                            <asp:LinkButton ID="lb_associate" runat="server" Text="Register" OnClick="lb_associate_Click" />
                        </li>
                    </ItemTemplate>
                    <FooterTemplate></ul></FooterTemplate>
                </asp:Repeater>
                <asp:Literal ID="lit_nofiles" runat="server" Text="<p>There are no unregistered master pages in this folder.</p>" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="uplist" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Registered master templates</legend>
                <asp:Repeater ID="rpt_mastertemplates" runat="server">
                    <HeaderTemplate><ul class="mastertemplates"></HeaderTemplate>
                    <ItemTemplate>
                        <li>
                            <alc:LabelHiddenTextbox ID="lht_alias" runat="server" validate="true" ErrorMessage="Enter an alias" OnClick="lht_alias_Click" />
                            <asp:HyperLink ID="hyp_master_virtual_path" runat="server" />
                            <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete template" message="The master template will be unregistered." Causesvalidation="false" OnClick="dwiz_Click" />
                        </li>
                    </ItemTemplate>
                    <FooterTemplate></ul></FooterTemplate>
                </asp:Repeater>
                <asp:Literal ID="lit_nomasterpages" runat="server" Text="<p>No master templates are registered.</p>" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

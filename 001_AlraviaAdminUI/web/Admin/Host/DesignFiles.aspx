<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.DesignFiles" Title="Design files" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Design files</h2>
    <asp:Label ID="lbl_ddl_dir" runat="server" AssociatedControlID="ddl_dir" Text="Folder" />
    <asp:DropDownList ID="ddl_dir" runat="server" AutoPostBack="true" />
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
                            <asp:LinkButton ID="lb_add" runat="server" Text="Register" OnClick="lb_add_Click" />
                        </li>
                    </ItemTemplate>
                    <FooterTemplate></ul></FooterTemplate>
                </asp:Repeater>
                <asp:Literal ID="lit_nofiles" runat="server" Text="<p>There are no unregistered master pages in this folder.</p>" />
            </fieldset>
            <fieldset>
                <legend>Registered master templates</legend>
                <asp:Repeater ID="rpt_mastertemplates" runat="server">
                    <HeaderTemplate><ul class="mastertemplates"></HeaderTemplate>
                    <ItemTemplate>
                        <li>
                            <alc:LabelHiddenTextbox ID="lht_alias" runat="server" validate="true" ErrorMessage="Enter an alias" OnClick="lht_alias_Click" />
                            <asp:Literal ID="lit_master_virtual_path" runat="server" />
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

<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.UserControlsRegistry" Title="User controls" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>User controls</h2>
    <alc:HtmlRetriever ID="Htmlretriever1" runat="server" html_for="usercontrols" page_group="host" />
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Register a user control</legend>
                <asp:Label ID="lbl_ddl_dir" runat="server" AssociatedControlID="ddl_dir" Text="Folder" />
                <asp:DropDownList ID="ddl_dir" runat="server" AutoPostBack="true" />
                <asp:Label ID="lbl_ddl_ascx" runat="server" AssociatedControlID="ddl_ascx" Text="User control" />
                <asp:DropDownList ID="ddl_ascx" runat="server" />
                <asp:Literal ID="lit_no_ascx" runat="server" Text="<span>There are no unregistered user controls in this folder.</span>" />
                <asp:CheckBox ID="chk_has_editor" runat="server" AutoPostBack="true" Text="The control has an editor" />
                <asp:Panel ID="pnl_editor" runat="server">
                    <asp:Label ID="lbl_ddl_dir_editor" runat="server" AssociatedControlID="ddl_dir_editor" Text="Editor folder" />
                    <asp:DropDownList ID="ddl_dir_editor" runat="server" AutoPostBack="true" />
                    <asp:Label ID="lbl_ddl_ascx_editor" runat="server" AssociatedControlID="ddl_ascx_editor" Text="Editor" />
                    <asp:DropDownList ID="ddl_ascx_editor" runat="server" />
                    <asp:Literal ID="lit_no_ascx_editor" runat="server" Text="<span>There are no unregistered user controls in this folder.</span>" />
                </asp:Panel>
                <asp:Label ID="lbl_txt_name" runat="server" AssociatedControlID="txt_name" Text="Name" />
                <asp:TextBox ID="txt_name" runat="server" />
                <asp:RequiredFieldValidator ID="rfv_txt_name" runat="server" ControlToValidate="txt_name" ValidationGroup="register" ErrorMessage="Enter a name" Display="Dynamic" />
                <asp:LinkButton ID="lb_add" runat="server" Text="Register" ValidationGroup="register" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="upgvw" runat="server">
        <ContentTemplate>
            <asp:Panel ID="pnl_specifichost" runat="server">
                <h3>Controls of this website</h3>
                <asp:GridView ID="gvw_hostspecific" runat="server" AutoGenerateColumns="false" EmptyDataText="No controls are registered for this website.">
                    <Columns>
                        <asp:BoundField DataField="Name" HeaderText="Name" />
                        <asp:BoundField DataField="ascx_source" HeaderText="Control" />
                        <asp:BoundField DataField="ascx_source_editor" HeaderText="Editor" />
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:LinkButton ID="lb_share" runat="server" Text="Share" OnClick="lb_sharing_Click" CausesValidation="false" />
                                <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete" commit_text="Delete control" message="The control will be unregistered." Causesvalidation="false" OnClick="dwiz_Click" />
                                <asp:Literal ID="lit_used" runat="server" Text="<span>In use</span>" />
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:Panel>
            <h3>Shared controls</h3>
            <asp:GridView ID="gvw_shared" runat="server" AutoGenerateColumns="false" EmptyDataText="No controls are shared.">
                <Columns>
                    <asp:BoundField DataField="Name" HeaderText="Name" />
                    <asp:BoundField DataField="ascx_source" HeaderText="Control" />
                    <asp:BoundField DataField="ascx_source_editor" HeaderText="Editor" />
                    <asp:TemplateField>
                        <ItemTemplate>
                            <asp:LinkButton ID="lb_removeshare" runat="server" Text="Stop sharing" OnClick="lb_sharing_Click" CausesValidation="false" />
                        </ItemTemplate>
                    </asp:TemplateField>
                </Columns>
            </asp:GridView>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

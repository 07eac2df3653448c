<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.UserControlEditor" Title="User control editor" ValidateRequest="false" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>User control editor</h2>
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <fieldset id="fld_editor" runat="server">
                <asp:Label ID="lbl_ddl_ascx" runat="server" AssociatedControlID="ddl_ascx" Text="User control" />
                <asp:DropDownList ID="ddl_ascx" runat="server" AutoPostBack="true" />
                <asp:Label ID="lbl_txt_ascx_name" runat="server">New file name
                    <asp:TextBox ID="txt_ascx_name" runat="server" />.ascx
                    <asp:RequiredFieldValidator ID="rfv_txt_ascx_name" runat="server" ControlToValidate="txt_ascx_name" ErrorMessage="Enter a file name" Display="Dynamic" />
                </asp:Label>
                <asp:Label ID="lbl_fileexists" runat="server" Text="A file of that name exists already." />
                <div id="designer_info" runat="server" class="designerinfo">
                    <p>Register: <asp:Label ID="lbl_register" runat="server" /></p>
                    <p>Call out: <asp:Label ID="lbl_callout" runat="server" /></p>
                </div>
                <ul id="ulCodeTemplates" runat="server" class="codetemplates">
                    <li><asp:LinkButton ID="lb_nodeinfo" runat="server" Text="Node information" CausesValidation="false" /></li>
                    <li><asp:LinkButton ID="lb_list" runat="server" Text="List" CausesValidation="false" /></li>
                    <li><asp:LinkButton ID="lb_custom" runat="server" Text="Custom" CausesValidation="false" /></li>
                </ul>
                <asp:Label ID="lbl_txt_ascx" runat="server" AssociatedControlID="txt_ascx" Text="Source" />
                <asp:TextBox ID="txt_ascx" runat="server" TextMode="MultiLine" Rows="30" Columns="100" />
                <asp:LinkButton ID="lb_save" runat="server" Text="Save" />
                <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
                <alc:CommitWizard ID="dwiz" runat="server" start_text="Delete this file" commit_text="Delete file" message="The user control file will be deleted." Causesvalidation="false" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

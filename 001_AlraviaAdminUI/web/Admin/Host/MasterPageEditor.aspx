<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.MasterPageEditor" Title="Master page editor" ValidateRequest="false" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Master page editor</h2>
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <asp:Label ID="lbl_ddl_site_masters" runat="server" AssociatedControlID="ddl_site_masters" Text="Master template" />
            <asp:DropDownList ID="ddl_site_masters" runat="server" AutoPostBack="true" />
            <asp:Label ID="lbl_txt_source_editor" runat="server" AssociatedControlID="txt_source_editor" Text="Source" />
            <asp:TextBox ID="txt_source_editor" runat="server" TextMode="MultiLine" Rows="30" Columns="100" />
            <alc:CommitWizard ID="cwiz_save" runat="server" start_text="Save" commit_text="Save master page" message="The master page file will be overwritten." />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

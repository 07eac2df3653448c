<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.LayoutEditor" ClientIDMode="AutoID" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<%@ Register TagPrefix="alu" TagName="ContentPlaceHolderManager" Src="../Controls/Site_ContentPlaceHolderManager.ascx" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Layout</h2>
    <alc:HtmlRetriever ID="htmlretriever" runat="server" html_for="layouteditor" page_group="host" />
    <fieldset class="layout">
        <asp:Label ID="lbl_txt_name" runat="server" AssociatedControlID="txt_name" Text="Name" />
        <asp:TextBox ID="txt_name" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_name" runat="server" ControlToValidate="txt_name" ErrorMessage="Enter a name" Display="Dynamic" />
        <asp:CheckBox ID="chk_root_layout" runat="server" Text="Use as the website's layout" />
        <asp:Label ID="lbl_ddl_mastertemplate" runat="server">Master template <asp:DropDownList ID="ddl_mastertemplate" runat="server" /></asp:Label>
        <asp:Label ID="lbl_ddl_theme" runat="server">Theme <asp:DropDownList ID="ddl_theme" runat="server" /></asp:Label>
        <asp:Label ID="lbl_ddl_component" runat="server">Component <asp:DropDownList ID="ddl_component" runat="server" /></asp:Label>
        <asp:Label ID="lbl_child_sort" runat="server">Sort sub-pages by <asp:DropDownList ID="ddl_child_sort" runat="server" /></asp:Label>
        <asp:Label ID="lbl_ddl_child_layout" runat="server">Layout of sub-pages <asp:DropDownList ID="ddl_child_layout" runat="server" /></asp:Label>
        <asp:Label ID="lbl_ddl_child_component" runat="server">Component of sub-pages <asp:DropDownList ID="ddl_child_component" runat="server" /></asp:Label>
        <asp:LinkButton ID="lb_save" runat="server" Text="Save" />
        <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
    </fieldset>
    <h3 id="h3cph" runat="server">Controls in this layout</h3>
    <alu:ContentPlaceHolderManager ID="ctl_cphmanager" runat="server" usage="layout" />
</asp:Content>

<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.Layouts" ClientIDMode="AutoID" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<%@ Register TagPrefix="alu" TagName="LayoutList" Src="../Controls/Host_LayoutList.ascx" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Layouts</h2>
    <alc:HtmlRetriever ID="htmlretriever" runat="server" html_for="layouts" page_group="host" />
    <alu:LayoutList ID="layoutlist" runat="server" />
    <a href="LayoutEditor.aspx" class="button add">Add a layout</a>
</asp:Content>

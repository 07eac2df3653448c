<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.EmbeddedControls" Title="Embedded controls" ClientIDMode="AutoID" %>
<%@ Register TagPrefix="aluc" TagName="Site_ContentPlaceHolderManager" Src="../Controls/Site_ContentPlaceHolderManager.ascx" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <h2>Embedded controls</h2>
    <aluc:Site_ContentPlaceHolderManager ID="cphmanager" runat="server" usage="embedded_controls" />
</asp:Content>

<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.Designer" ClientIDMode="AutoID" %>
<%@ Register TagPrefix="alu" TagName="TreeScroller" Src="../Controls/Site_TreeScroller.ascx" %>
<%@ Register TagPrefix="alu" TagName="NodeHeader" Src="../Controls/Site_NodeHeader.ascx" %>
<%@ Register TagPrefix="alu" TagName="ContentPlaceHolderManager" Src="../Controls/Site_ContentPlaceHolderManager.ascx" %>
<%@ Register TagPrefix="alu" TagName="PageSettings" Src="../Controls/Site_PageSettings.ascx" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <alu:TreeScroller ID="treescroller" runat="server" />
    <alu:NodeHeader ID="nodeheader" runat="server" />
    <alu:ContentPlaceHolderManager ID="cphmanager" runat="server" usage="page" />
    <alu:PageSettings ID="pagesettings" runat="server" />
</asp:Content>

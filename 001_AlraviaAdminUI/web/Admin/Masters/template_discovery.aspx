<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.template_discovery" EnableViewState="false" %>

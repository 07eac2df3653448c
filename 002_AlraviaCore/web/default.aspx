<%@ Page Inherits="Alravia.Core.UI.BasePage" %>

<%@ Page AutoEventWireup="false" Inherits="Alravia.Admin.UI.Webpages.Themes" Title="Themes" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:Content ContentPlaceHolderID="content" runat="server">
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <h2>Themes</h2>
    <alc:HtmlRetriever ID="htmlretriever" runat="server" html_for="themes" page_group="host" />
    <asp:UpdatePanel ID="up" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Registered themes</legend>
                <asp:CheckBoxList ID="chkl_themes" runat="server" AutoPostBack="true" />
                <asp:Literal ID="lit_success" runat="server" Text="<p class='success'>The theme was registered.</p>" />
                <asp:Panel ID="pnl_delete" runat="server">
                    <p>Unregister this theme? <asp:Literal ID="lit_remove_name" runat="server" /></p>
                    <asp:LinkButton ID="lb_delete" runat="server" Text="Unregister" CausesValidation="false" />
                    <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
                </asp:Panel>
                <alc:LabelHiddenDropDownBox ID="lhddl_globaltheme" runat="server" />
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdatePanel ID="up_themeconfig" runat="server">
        <ContentTemplate>
            <fieldset>
                <legend>Theme style sheets</legend>
                <asp:Label ID="lbl_ddl_theme_config" runat="server" AssociatedControlID="ddl_theme_config" Text="Theme" />
                <asp:DropDownList ID="ddl_theme_config" runat="server" AutoPostBack="true" />
                <asp:HyperLink ID="hyp_stylesheeteditor" runat="server" Text="Style sheet editor" />
                <asp:CheckBox ID="chk_manifest_bundle" runat="server" AutoPostBack="true" Text="Bundle" />
                <asp:CheckBox ID="chk_manifest_compress" runat="server" AutoPostBack="true" Text="Compress" />
                <asp:CheckBox ID="chk_manifest_removewhitespace" runat="server" AutoPostBack="true" Text="Remove white space" />
                <asp:Repeater ID="rpt_theme_conditions" runat="server">
                    <ItemTemplate>
                        <div class="condition">
                            <h4><asp:Label ID="lbl_condition" runat="server" /></h4>
                            <asp:Repeater ID="rpt_stylesheets" runat="server" OnItemDataBound="rpt_stylesheets_ItemDataBound">
                                <HeaderTemplate><ul></HeaderTemplate>
                                <ItemTemplate>
                                    <li>
                                        <asp:Label ID="lbl_css" runat="server" />
                                        <alc:LabelHiddenDropDownBox ID="lhddl_moveto_group" runat="server" label="Move to group" OnClick="lhddl_moveto_group_Click" />
                                        <alc:LabelHiddenTextbox ID="lht_media" runat="server" label="No media set" OnClick="lht_media_Click" />
                                    </li>
                                </ItemTemplate>
                                <FooterTemplate></ul></FooterTemplate>
                            </asp:Repeater>
                        </div>
                    </ItemTemplate>
                </asp:Repeater>
            </fieldset>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>

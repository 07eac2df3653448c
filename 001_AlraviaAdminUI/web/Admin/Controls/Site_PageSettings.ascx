<%@ Control AutoEventWireup="false" Inherits="Alravia.Admin.UI.UserControls.Site_PageSettings" %>
<%@ Register Assembly="AlraviaAdminUI" Namespace="Alravia.Admin.UI.Controls" TagPrefix="alc" %>
<asp:UpdatePanel ID="up" runat="server">
    <ContentTemplate>
        <div class="status">
            <asp:Label ID="lbl_display" runat="server" />
            <asp:LinkButton ID="lb_display_toggle" runat="server" CausesValidation="false" />
            <asp:CheckBox ID="chk_display" runat="server" AutoPostBack="true" Text="Display" />
            <asp:CheckBox ID="chk_display_in_menus" runat="server" AutoPostBack="true" Text="Display in menus" />
            <asp:CheckBox ID="chk_display_in_lists" runat="server" AutoPostBack="true" Text="Display in lists" />
            <asp:CheckBox ID="chk_managed_on_publish" runat="server" AutoPostBack="true" Text="Managed by publishing" />
            <asp:CheckBox ID="chk_archived" runat="server" AutoPostBack="true" Text="Archived" />
        </div>
        <div class="image">
            <asp:Label ID="lbl_imagetype" runat="server" />
            <img id="img" runat="server" alt="" />
            <alc:LabelHiddenTextbox ID="lht_change_image" runat="server" label="Image address" />
            <asp:LinkButton ID="lb_view_image" runat="server" CausesValidation="false" />
        </div>
        <div class="publishDate">
            <asp:Label ID="lbl_publish_date" runat="server" AssociatedControlID="txt_publish_date" />
            <asp:TextBox ID="txt_publish_date" runat="server" />
            <asp:LinkButton ID="lb_save_pd" runat="server" Text="Save" CausesValidation="false" />
            <asp:HyperLink ID="hyp_cancel" runat="server" Text="Cancel" />
        </div>
        <div id="div_meta" runat="server" class="meta">
            <alc:LabelHiddenTextbox ID="lht_page_title" runat="server" label="Page title" /><alc:HtmlRetriever ID="ret_page_title" runat="server" html_for="page_title" />
            <alc:LabelHiddenTextbox ID="lht_meta_keywords" runat="server" label="Keywords" /><alc:HtmlRetriever ID="ret_keywords" runat="server" html_for="keywords" />
            <alc:LabelHiddenTextbox ID="lht_meta_description" runat="server" label="Description" textbox_rows="3" /><alc:HtmlRetriever ID="ret_description" runat="server" html_for="description" />
            <alc:LabelHiddenTextbox ID="lht_meta_abstract" runat="server" label="Abstract" /><alc:HtmlRetriever ID="ret_abstract" runat="server" html_for="abstract" />
            <alc:LabelHiddenTextbox ID="lht_meta_author" runat="server" label="Author" /><alc:HtmlRetriever ID="ret_author" runat="server" html_for="author" />
            <alc:LabelHiddenTextbox ID="lht_meta_robots" runat="server" label="Robots" /><alc:HtmlRetriever ID="ret_robots" runat="server" html_for="robots" />
            <alc:LabelHiddenTextbox ID="lht_meta_copyright" runat="server" label="Copyright" /><alc:HtmlRetriever ID="ret_copyright" runat="server" html_for="copyright" />
        </div>
        <div class="sitemap">
            <alc:LabelHiddenDropDownBox ID="lhddl_sitemap_url_priority" runat="server" /><alc:HtmlRetriever ID="ret_priority" runat="server" html_for="priority" />
            <alc:LabelHiddenDropDownBox ID="lhddl_sitemap_change_frequency" runat="server" /><alc:HtmlRetriever ID="ret_frequency" runat="server" html_for="frequency" />
        </div>
        <div class="children">
            <alc:LabelHiddenDropDownBox ID="lhddl_child_layout" runat="server" /><alc:HtmlRetriever ID="ret_child_layout" runat="server" html_for="child_layout" />
            <alc:LabelHiddenDropDownBox ID="lhddl_child_sort" runat="server" /><alc:HtmlRetriever ID="ret_child_sort" runat="server" html_for="child_sort" />
            <alc:LabelHiddenDropDownBox ID="lhddl_child_component" runat="server" />
        </div>
        <div id="div_anchor" runat="server" class="anchor">
            <alc:LabelHiddenTextbox ID="lht_menu_item_css" runat="server" label="Menu item CSS class" /><alc:HtmlRetriever ID="ret_anchors_menuitemcss" runat="server" html_for="menuitemcss" />
            <alc:LabelHiddenTextbox ID="lht_page_link_css" runat="server" label="Page link CSS class" /><alc:HtmlRetriever ID="ret_anchors_pagelinkcss" runat="server" html_for="pagelinkcss" />
            <alc:LabelHiddenTextbox ID="lht_link_title" runat="server" label="Link title" /><alc:HtmlRetriever ID="ret_anchors_linktitle" runat="server" html_for="linktitle" />
            <alc:LabelHiddenTextbox ID="lht_link_rel" runat="server" label="Link rel" /><alc:HtmlRetriever ID="ret_anchors_linkrel" runat="server" html_for="linkrel" />
            <alc:LabelHiddenTextbox ID="lht_anchor_name" runat="server" label="Anchor name" /><alc:HtmlRetriever ID="ret_anchors_name" runat="server" html_for="anchorname" />
        </div>
        <div id="div_tagsgroups" runat="server" class="tagsgroups">
            <asp:HyperLink ID="hyp_tagsgroups" runat="server" Text="Tags and groups" />
            <ul class="groups">
            <asp:Repeater ID="rpt_groups" runat="server">
                <ItemTemplate>
                    <li><asp:Label ID="lbl_group" runat="server" /> <asp:LinkButton ID="lb_delete_group" runat="server" Text="Remove" CausesValidation="false" OnClick="lb_delete_group_Click" /></li>
                </ItemTemplate>
            </asp:Repeater>
            </ul>
            <alc:LabelHiddenDropDownBox ID="lhddl_groups" runat="server" label="Add to group" />
            <ul class="tags">
            <asp:Repeater ID="rpt_tags" runat="server">
                <ItemTemplate>
                    <li><asp:Label ID="lbl_tag" runat="server" /> <asp:LinkButton ID="lb_delete_tag" runat="server" Text="Remove" CausesValidation="false" OnClick="lb_delete_tag_Click" /></li>
                </ItemTemplate>
            </asp:Repeater>
            </ul>
            <alc:LabelHiddenTextbox ID="lht_add_tag" runat="server" label="Add tags (space separated)" />
        </div>
    </ContentTemplate>
</asp:UpdatePanel>

Namespace UserControls
Partial Public Class Site_PageSettings

    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lbl_display control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_display As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb_display_toggle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_display_toggle As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''img control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents img As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''lbl_imagetype control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_imagetype As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lht_change_image control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_change_image As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''lb_view_image control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_view_image As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lbl_publish_date control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_publish_date As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_publish_date control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_publish_date As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lb_save_pd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_save_pd As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hyp_cancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_cancel As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''div_meta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_meta As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lht_page_title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_page_title As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_page_title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_page_title As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_meta_keywords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_meta_keywords As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_keywords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_keywords As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_meta_description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_meta_description As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_description As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_meta_abstract control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_meta_abstract As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_abstract control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_abstract As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_meta_author control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_meta_author As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_author control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_author As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_meta_robots control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_meta_robots As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_robots control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_robots As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_meta_copyright control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_meta_copyright As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_copyright control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_copyright As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lhddl_sitemap_url_priority control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_sitemap_url_priority As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox

    '''<summary>
    '''ret_priority control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_priority As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lhddl_sitemap_change_frequency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_sitemap_change_frequency As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox

    '''<summary>
    '''ret_frequency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_frequency As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lhddl_child_layout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_child_layout As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox

    '''<summary>
    '''ret_child_layout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_child_layout As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lhddl_child_sort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_child_sort As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox

    '''<summary>
    '''ret_child_sort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_child_sort As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lhddl_child_component control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_child_component As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox

    '''<summary>
    '''chk_display control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_display As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chk_display_in_menus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_display_in_menus As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chk_display_in_lists control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_display_in_lists As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chk_managed_on_publish control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_managed_on_publish As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chk_archived control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_archived As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''div_anchor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_anchor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lht_menu_item_css control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_menu_item_css As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_anchors_menuitemcss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_anchors_menuitemcss As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_page_link_css control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_page_link_css As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_anchors_pagelinkcss control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_anchors_pagelinkcss As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_link_title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_link_title As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_anchors_linktitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_anchors_linktitle As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_link_rel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_link_rel As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_anchors_linkrel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_anchors_linkrel As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''lht_anchor_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_anchor_name As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''ret_anchors_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ret_anchors_name As Global.Alravia.Admin.UI.Controls.HtmlRetriever

    '''<summary>
    '''div_tagsgroups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_tagsgroups As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hyp_tagsgroups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_tagsgroups As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''rpt_groups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_groups As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''lhddl_groups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_groups As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox

    '''<summary>
    '''rpt_tags control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_tags As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''lht_add_tag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_add_tag As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox
End Class
End Namespace

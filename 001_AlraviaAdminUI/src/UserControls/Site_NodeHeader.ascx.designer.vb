Namespace UserControls
    Partial Public Class Site_NodeHeader

        '''<summary>
        '''smp control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents smp As Global.System.Web.UI.ScriptManagerProxy

        '''<summary>
        '''rpt_node_type control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents rpt_node_type As Global.System.Web.UI.WebControls.Repeater

        '''<summary>
        '''up control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents up As Global.System.Web.UI.UpdatePanel

        '''<summary>
        '''lit_node_id control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lit_node_id As Global.System.Web.UI.WebControls.Literal

        '''<summary>
        '''hyp_preview control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents hyp_preview As Global.System.Web.UI.WebControls.HyperLink

        '''<summary>
        '''lbl_menu_item_text control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lbl_menu_item_text As Global.System.Web.UI.WebControls.Label

        '''<summary>
        '''txt_menu_item_text control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents txt_menu_item_text As Global.System.Web.UI.WebControls.TextBox

        '''<summary>
        '''lbl_txt_slug control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lbl_txt_slug As Global.System.Web.UI.WebControls.Label

        '''<summary>
        '''txt_slug control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents txt_slug As Global.System.Web.UI.WebControls.TextBox

        '''<summary>
        '''lb_save control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lb_save As Global.System.Web.UI.WebControls.LinkButton

        '''<summary>
        '''hyp_cancel control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents hyp_cancel As Global.System.Web.UI.WebControls.HyperLink

        '''<summary>
        '''rfv_menu_item_txt control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents rfv_menu_item_txt As Global.System.Web.UI.WebControls.RequiredFieldValidator

        '''<summary>
        '''lht_page_link_text control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lht_page_link_text As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

        '''<summary>
        '''lht_short_description control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lht_short_description As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

        '''<summary>
        '''dwiz control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents dwiz As Global.Alravia.Admin.UI.Controls.CommitWizard

        '''<summary>
        '''hyp_children control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents hyp_children As Global.System.Web.UI.WebControls.HyperLink

        '''<summary>
        '''fld_external control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents fld_external As Global.System.Web.UI.HtmlControls.HtmlGenericControl

        '''<summary>
        '''upex control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents upex As Global.System.Web.UI.UpdatePanel

        '''<summary>
        '''lbl_txt_external_url control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lbl_txt_external_url As Global.System.Web.UI.WebControls.Label

        '''<summary>
        '''txt_external_url control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents txt_external_url As Global.System.Web.UI.WebControls.TextBox

        '''<summary>
        '''rfv_external_url control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents rfv_external_url As Global.System.Web.UI.WebControls.RequiredFieldValidator

        '''<summary>
        '''lbl_external_example control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lbl_external_example As Global.System.Web.UI.WebControls.Label

        '''<summary>
        '''lbl_ddl_link_target control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lbl_ddl_link_target As Global.System.Web.UI.WebControls.Label

        '''<summary>
        '''ddl_link_target control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents ddl_link_target As Global.System.Web.UI.WebControls.DropDownList

        '''<summary>
        '''lb_save_external_url control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lb_save_external_url As Global.System.Web.UI.WebControls.LinkButton

        '''<summary>
        '''lbl_message control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lbl_message As Global.System.Web.UI.WebControls.Label
    End Class
End Namespace

Option Strict On
Option Explicit On

Namespace UserControls
Partial Public Class Site_TreeScroller

    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''div_breadcrumb control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_breadcrumb As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''rpt_breadcrumb control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_breadcrumb As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''rpt_tree control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_tree As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''rpt_branchpages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_branchpages As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''div_add_node control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_add_node As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lb_addref_sibling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_addref_sibling As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lb_addref_subpage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_addref_subpage As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lbl_txt_menu_item_text control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_menu_item_text As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_menu_item_text control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_menu_item_text As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfv_menu_item_text control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_menu_item_text As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lb_add_node control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_add_node As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hyp_cancel_add_node control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_cancel_add_node As Global.System.Web.UI.WebControls.HyperLink
End Class
End Namespace

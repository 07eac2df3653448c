Option Strict On
Option Explicit On


Namespace Webpages
Partial Public Class TagsGroups
    
    '''<summary>
    '''ScriptManagerProxy1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManagerProxy1 As Global.System.Web.UI.ScriptManagerProxy
    
    '''<summary>
    '''up_tags control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_tags As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''lbl_txt_bundle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_bundle As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''rfv_txt_bundle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_bundle As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''txt_bundle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_bundle As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lb_save_bundle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_save_bundle As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''rpt_bundles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_bundles As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''pnl_movers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_movers As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''ddl_movebundle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_movebundle As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''lb_clearmovers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_clearmovers As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''rpt_movers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_movers As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''up_groups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_groups As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''lbl_txt_group_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_group_name As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txt_group_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_group_name As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''rfv_txt_group_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_group_name As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''lbl_txt_group_description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_group_description As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txt_group_description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_group_description As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lb_group_add control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_group_add As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''rpt_groups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_groups As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''lbl_nogroups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_nogroups As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Htmlretriever1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Htmlretriever1 As Global.Alravia.Admin.UI.Controls.HtmlRetriever
End Class
End Namespace

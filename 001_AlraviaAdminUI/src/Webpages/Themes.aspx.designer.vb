Option Strict On
Option Explicit On


Namespace Webpages
Partial Public Class Themes
    
    '''<summary>
    '''ScriptManagerProxy1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManagerProxy1 As Global.System.Web.UI.ScriptManagerProxy
    
    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''chkl_themes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkl_themes As Global.System.Web.UI.WebControls.CheckBoxList
    
    '''<summary>
    '''lit_success control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_success As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''pnl_delete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_delete As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''lit_remove_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_remove_name As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''lb_delete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_delete As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''hyp_cancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_cancel As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''lhddl_globaltheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_globaltheme As Global.Alravia.Admin.UI.Controls.LabelHiddenDropDownBox
    
    '''<summary>
    '''up_themeconfig control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_themeconfig As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''lbl_ddl_theme_config control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_theme_config As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ddl_theme_config control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_theme_config As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''hyp_stylesheeteditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_stylesheeteditor As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''chk_manifest_bundle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_manifest_bundle As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''chk_manifest_removewhitespace control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_manifest_removewhitespace As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''chk_manifest_compress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_manifest_compress As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''rpt_theme_conditions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_theme_conditions As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''htmlretriever control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents htmlretriever As Global.Alravia.Admin.UI.Controls.HtmlRetriever
End Class
End Namespace

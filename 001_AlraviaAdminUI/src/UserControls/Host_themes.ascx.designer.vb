Imports Alravia.Admin.UI.Controls

Namespace UserControls
Partial Public Class Host_themes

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
    Protected WithEvents lhddl_globaltheme As UI.Controls.LabelHiddenDropDownBox
End Class
End Namespace

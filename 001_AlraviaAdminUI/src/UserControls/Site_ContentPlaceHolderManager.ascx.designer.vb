Imports Alravia.Admin.UI.Controls

Namespace UserControls
Partial Class Site_ContentPlaceHolderManager

    '''<summary>
    '''litOpen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litOpen As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lbl_ddl_cph control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_cph As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_cph control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_cph As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_name As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfv_txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_name As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lbl_ddl_control control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_control As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_control control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_control As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rfv_ddl_control control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_ddl_control As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lb_add control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_add As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''rpt_cph control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_cph As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''upds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upds As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''div_designer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_designer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lhddl_masterpage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_masterpage As LabelHiddenDropDownBox

    '''<summary>
    '''lhddl_theme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lhddl_theme As LabelHiddenDropDownBox
End Class
End Namespace

Option Strict On
Option Explicit On

Namespace Webpages
Partial Public Class UserControlsRegistry

    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lbl_ddl_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_dir As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_dir As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_ddl_ascx control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_ascx As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_ascx control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_ascx As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lit_no_ascx control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_no_ascx As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''chk_has_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_has_editor As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''pnl_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_editor As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lbl_ddl_dir_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_dir_editor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_dir_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_dir_editor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_ddl_ascx_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_ascx_editor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_ascx_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_ascx_editor As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lit_no_ascx_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_no_ascx_editor As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lbl_txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_name As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lb_add control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_add As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''rfv_txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_name As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''upgvw control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upgvw As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''pnl_specifichost control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_specifichost As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''gvw_hostspecific control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gvw_hostspecific As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''gvw_shared control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gvw_shared As Global.System.Web.UI.WebControls.GridView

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

Option Strict On
Option Explicit On


Namespace Webpages
Partial Public Class LayoutEditor

    '''<summary>
    '''lbl_txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_name As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rfv_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_name As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''txt_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chk_root_layout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_root_layout As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lbl_ddl_mastertemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_mastertemplate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_mastertemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_mastertemplate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_ddl_theme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_theme As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_theme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_theme As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_ddl_component control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_component As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_component control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_component As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_child_sort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_child_sort As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_child_sort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_child_sort As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_ddl_child_layout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_child_layout As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_child_layout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_child_layout As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_ddl_child_component control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_child_component As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_child_component control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_child_component As Global.System.Web.UI.WebControls.DropDownList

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
    '''h3cph control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents h3cph As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ctl_cphmanager control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_cphmanager As Global.Alravia.Admin.UI.UserControls.Site_ContentPlaceHolderManager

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

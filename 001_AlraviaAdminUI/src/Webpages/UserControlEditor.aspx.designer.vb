Namespace Webpages
Partial Public Class UserControlEditor

    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel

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
    '''fld_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents fld_editor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_txt_ascx_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_ascx_name As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_ascx_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_ascx_name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rfv_txt_ascx_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_ascx_name As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lbl_fileexists control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_fileexists As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''designer_info control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents designer_info As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_register control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_register As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_callout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_callout As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ulCodeTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ulCodeTemplates As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lb_nodeinfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_nodeinfo As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lb_list control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_list As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lb_custom control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_custom As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lbl_txt_ascx control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_ascx As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_ascx control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_ascx As Global.System.Web.UI.WebControls.TextBox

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
    '''dwiz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dwiz As Global.Alravia.Admin.UI.Controls.CommitWizard
End Class
End Namespace

Option Strict On
Option Explicit On


Namespace Webpages
Partial Public Class MasterPageEditor

    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lbl_ddl_site_masters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_site_masters As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddl_site_masters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_site_masters As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbl_txt_source_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_source_editor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_source_editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_source_editor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cwiz_save control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cwiz_save As Global.Alravia.Admin.UI.Controls.CommitWizard
End Class
End Namespace

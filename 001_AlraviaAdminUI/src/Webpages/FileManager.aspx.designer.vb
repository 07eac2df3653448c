Namespace Webpages
Partial Public Class FileManager
    
    '''<summary>
    '''lit_current_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_current_dir As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''lbl_up_file control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_up_file As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''rfv_up_file control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_up_file As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''up_file control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_file As Global.System.Web.UI.WebControls.FileUpload
    
    '''<summary>
    '''lb_upload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_upload As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''rpt_files control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_files As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''lbl_ddl_directory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ddl_directory As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ddl_directory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddl_directory As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''up_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_dir As Global.System.Web.UI.UpdatePanel
    
    '''<summary>
    '''lbl_txt_dir_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_dir_name As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''rfv_txt_dir_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_dir_name As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''txt_dir_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_dir_name As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lb_add_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_add_dir As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''dwiz_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dwiz_dir As Global.Alravia.Admin.UI.Controls.CommitWizard
End Class
End Namespace

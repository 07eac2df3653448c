Option Strict On
Option Explicit On


Namespace Webpages
Partial Public Class WebsiteInformation

    '''<summary>
    '''up_generalinfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_generalinfo As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lht_name control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_name As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''lht_description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lht_description As Global.Alravia.Admin.UI.Controls.LabelHiddenTextbox

    '''<summary>
    '''saved_message control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents saved_message As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''up_delete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_delete As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''fs_delete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents fs_delete As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lgd_delete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lgd_delete As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dwiz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dwiz As Global.Alravia.Admin.UI.Controls.CommitWizard

    '''<summary>
    '''up_existdomains control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up_existdomains As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lbl_domainname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_domainname As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_domainname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_domainname As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lb_add control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_add As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''rfv_domainname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_domainname As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''rpt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''chk_enforce_primary_domain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chk_enforce_primary_domain As Global.System.Web.UI.WebControls.CheckBox
End Class
End Namespace

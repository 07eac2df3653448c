Option Strict On
Option Explicit On

Namespace Webpages
Partial Public Class DesignFiles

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
    '''lit_nofiles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_nofiles As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''rpt_mastertemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_mastertemplates As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''lit_nomasterpages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_nomasterpages As Global.System.Web.UI.WebControls.Literal
End Class
End Namespace

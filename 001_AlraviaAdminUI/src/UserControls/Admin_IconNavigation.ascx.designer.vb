Option Strict On
Option Explicit On


Namespace UserControls

Partial Public Class Admin_IconNavigation

    '''<summary>
    '''hyp_dashboard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_dashboard As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''li_sitemap control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_sitemap As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hyp_sitemap_opener control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_sitemap_opener As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''li_publish control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_publish As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hyp_publish control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_publish As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_membership control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_membership As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''li_extensions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_extensions As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''rpt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''li_help control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_help As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
End Namespace

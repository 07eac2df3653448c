Namespace UserControls
Partial Public Class Host_navigation

    '''<summary>
    '''hyp_dash control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_dash As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lit_rootname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lit_rootname As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''hyp_preview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_preview As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''opener control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents opener As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''lb_setdefault control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_setdefault As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hyp_websiteinfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_websiteinfo As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''switch_list control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents switch_list As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''rpt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''hyp_tagsgroups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_tagsgroups As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_pingservices control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_pingservices As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_masterpages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_masterpages As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''li_masterpageeditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_masterpageeditor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hyp_masterpageeditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_masterpageeditor As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_themes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_themes As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''li_stylesheeteditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents li_stylesheeteditor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hyp_stylesheeteditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_stylesheeteditor As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_layouts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_layouts As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_managecontrols control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_managecontrols As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_embeddedcontrols control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_embeddedcontrols As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hyp_usercontroleditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_usercontroleditor As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents up As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''addwiz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents addwiz As Global.Alravia.Admin.UI.Controls.CommitWizard
End Class
End Namespace

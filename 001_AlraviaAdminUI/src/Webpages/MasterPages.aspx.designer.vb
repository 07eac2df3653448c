Namespace Webpages
Partial Public Class MasterPages

    '''<summary>
    '''upio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upio As Global.System.Web.UI.UpdatePanel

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
    '''lb_showsubdir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_showsubdir As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lb_showaddmaster control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb_showaddmaster As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hyp_cancelshow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hyp_cancelshow As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''dwiz_dir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dwiz_dir As Global.Alravia.Admin.UI.Controls.CommitWizard

    '''<summary>
    '''lbl_nodeletedir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_nodeletedir As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnl_subdir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_subdir As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lbl_txt_subdir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_subdir As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_subdir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_subdir As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cwiz_createdirectory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cwiz_createdirectory As Global.Alravia.Admin.UI.Controls.CommitWizard

    '''<summary>
    '''rfv_txt_subdir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_subdir As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''pnl_addmaster control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_addmaster As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lbl_txt_newmasterpage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_txt_newmasterpage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txt_newmasterpage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_newmasterpage As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cwiz_newmasterpage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cwiz_newmasterpage As Global.Alravia.Admin.UI.Controls.CommitWizard

    '''<summary>
    '''rfv_txt_newmasterpage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfv_txt_newmasterpage As Global.System.Web.UI.WebControls.RequiredFieldValidator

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
    '''uplist control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uplist As Global.System.Web.UI.UpdatePanel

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

Namespace UserControls
Partial Public Class Site_NodeFilterBox

    '''<summary>
    '''txt_filter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_filter As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lb control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lb As Global.System.Web.UI.WebControls.LinkButton
End Class
End Namespace

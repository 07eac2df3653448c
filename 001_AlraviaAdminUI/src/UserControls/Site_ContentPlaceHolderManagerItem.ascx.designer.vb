Namespace UserControls
Partial Public Class Site_ContentPlaceHolderManagerItem

    '''<summary>
    '''rpt_controls control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt_controls As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''hid_node_control_id control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_node_control_id As Global.System.Web.UI.WebControls.HiddenField
End Class
End Namespace

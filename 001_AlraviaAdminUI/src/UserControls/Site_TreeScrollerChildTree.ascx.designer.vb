Option Strict On
Option Explicit On

Namespace UserControls
Partial Public Class Site_TreeScrollerChildTree

    '''<summary>
    '''rpt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rpt As Global.System.Web.UI.WebControls.Repeater
End Class
End Namespace

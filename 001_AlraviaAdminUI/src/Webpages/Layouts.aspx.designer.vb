Option Strict On
Option Explicit On


Namespace Webpages
Partial Public Class Layouts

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

' Page code with an empty Load handler, adding nothing to BaseAdminPage.
Imports Alravia.Core
Imports Alravia.Core.UI

Namespace Webpages

Partial Public Class EmbeddedControls
    Inherits BaseAdminPage


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub


End Class
End Namespace

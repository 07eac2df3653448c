' Declares the layouts page, whose Load handler does nothing.
Namespace Webpages
Public Class Layouts
    Inherits Core.UI.BaseAdminPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace

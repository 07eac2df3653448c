' Lets user controls find which control triggered the postback.
Imports System.Web.UI
Namespace UI
Public MustInherit Class BaseControl
    Inherits System.Web.UI.UserControl
    Protected Function GetEventTargetClicked() As String
        Dim result As String = String.Empty
        Try
            ' With no __EVENTTARGET, Replace throws and the result is empty; "a$b" becomes "a_b".
            result = Page.Request.Params.Get("__EVENTTARGET").Replace("$", "_")
        Catch ex As Exception
            result = String.Empty
        End Try
        Return result
    End Function
End Class
End Namespace

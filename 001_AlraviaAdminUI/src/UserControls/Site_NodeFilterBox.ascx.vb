' Hides itself when the admin root has no nodes; otherwise it calls an empty BindControl on every
' load except a postback raised by its own lb link.
Imports Alravia.Core
Imports Alravia.Core.BLL
Imports Alravia.Admin.UI.Controls
Imports Alravia.Core.UI
Imports System.Web.UI

Namespace UserControls
Partial Public Class Site_NodeFilterBox
    Inherits CoreControlBase

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Groove.admin_root.node_count > 0 Then
            If Me.GetEventTargetClicked <> lb.ClientID Then
                BindControl()
            End If
        Else
            Me.Visible = False
        End If
    End Sub

    Private Sub BindControl()
    End Sub
End Class
End Namespace

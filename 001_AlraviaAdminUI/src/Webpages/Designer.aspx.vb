Option Explicit On

Imports Alravia.Core.BLL
Imports Alravia.Core
Imports Alravia.Core.UI
Imports System.Web.UI

Namespace Webpages
    Public Class Designer
        Inherits Core.UI.BaseAdminPage

        Protected WithEvents nodeheader As UserControls.Site_NodeHeader
        Protected WithEvents cphmanager As UserControls.Site_ContentPlaceHolderManager
        Protected WithEvents pagesettings As UserControls.Site_PageSettings

        ''' <summary>
        ''' Runs on Load. It sends the editor to the admin home when there is no current node, or
        ''' when that node belongs to a different root than the admin root.
        ''' </summary>
        Protected Sub CheckCurrentNode(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If Groove.admin_current_node Is Nothing Then
                Response.Redirect(String.Format("{0}", Groove.path_admin))
            Else
                If Groove.admin_root.root_id <> Groove.admin_current_node.root_id Then
                    Response.Redirect(String.Format("{0}", Groove.path_admin))
                End If
            End If

        End Sub

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load


        End Sub


    End Class

End Namespace

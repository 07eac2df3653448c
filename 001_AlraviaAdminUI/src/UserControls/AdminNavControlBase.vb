' A base for admin navigation user controls that carries a breadcrumb list of nodes and builds
' links to the designer page. GetGoToNodeUrl formats the URL for a node id, and GoToNode redirects
' to it.
Option Explicit On
Imports Alravia.Core.BLL
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace UserControls
    Public Class AdminNavControlBase
        Inherits Core.UI.CoreControlBase

        ''' <summary>
        ''' Imitates a breadcrumb
        ''' </summary>
        Public Property breadcrumb() As List(Of Node)
            Get
                Return _breadcrumb
            End Get
            Set(ByVal value As List(Of Node))
                _breadcrumb = value
            End Set
        End Property
        Private _breadcrumb As List(Of Node)


        ''' <summary>
        ''' Method that takes you to a designated node
        ''' </summary>
        Protected Sub GoToNode(ByVal node_id As Integer)

            Response.Redirect(GetGoToNodeUrl(node_id))

        End Sub

        Protected Function GetGoToNodeUrl(ByVal node_id As Integer) As String
            ' Example: node 12 gives path_admin_site followed directly by Designer.aspx?node=12;
            ' no separator is inserted, so any slash must come from path_admin_site.
            Return String.Format("{0}Designer.aspx?node={1}", Core.UI.Groove.path_admin_site, node_id.ToString)

        End Function


    End Class

End Namespace

' A base for content-placeholder manager controls, holding the node, publish id and usage mode
' they work with. The master template comes from obj_node, and contentplaceholder_list asks
' MasterTemplate for the placeholder names of that template.
Option Explicit On

Imports Alravia.Core.BLL

Namespace UserControls
    Public Class ContentPlaceHolderManagerBase
        Inherits Core.UI.CoreControlBase

#Region " Properties "
        Public Property usage() As cphmanager_usage

        Public Enum cphmanager_usage
            embedded_controls = 0
            layout = 1
            page = 2
        End Enum

        Public Property publish_id() As Integer = 0
        Public Property obj_node() As Node = Nothing

        Public Property orphaned_control_title() As String = "Unused Controls (Orphaned)"


        ''' <summary>
        ''' obj_node must be set before this or contentplaceholder_list is read, since both go
        ''' through it; the default Nothing fails here.
        ''' </summary>
        Public ReadOnly Property publish_mastertemplate() As MasterTemplate
            Get
                Return obj_node.master_template
            End Get
        End Property

        Public ReadOnly Property contentplaceholder_list() As List(Of String)
            Get
                Return MasterTemplate.GetMasterTemplateContentPlaceholderList(publish_mastertemplate.master_template_id)
            End Get
        End Property

#End Region

    End Class
End Namespace

' Holds one component's values as a plain data object. The constructor copies each argument into
' the property of the same name. The three audit values land in members inherited from
' DetailsBase, because this class does not declare them. Nothing is checked or transformed, so
' callers read back exactly what they passed in.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class ComponentDetails
        Inherits DetailsBase

        ''' <summary>
        ''' This is the only constructor, so VB generates no parameterless one and every caller must
        ''' supply all ten values in this order.
        ''' </summary>
        Public Sub New(ByVal component_id As Integer, _
                       ByVal root_id As Integer, _
                       ByVal name As String, _
                       ByVal menu_text As String, _
                       ByVal panel_ascx As String, _
                       ByVal manages_node As Boolean, _
                       ByVal admin_virtual_path As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.component_id = component_id
            Me.root_id = root_id
            Me.name = name
            Me.menu_text = menu_text
            Me.panel_ascx = panel_ascx
            Me.manages_node = manages_node
            Me.admin_virtual_path = admin_virtual_path
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property component_id As Integer

        Public Property root_id As Integer

        Public Property name As String

        Public Property menu_text As String

        Public Property panel_ascx As String

        Public Property manages_node As Boolean

        Public Property admin_virtual_path As String

    End Class

End Namespace

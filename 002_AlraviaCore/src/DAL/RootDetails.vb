' Holds one root's settings and the audit values inherited from DetailsBase. These are a name, a
' description and a website_key Guid, plus an admin_initial_root flag, three node ids (default,
' child layout, embedded control) and an enforce_primary_domain flag. The constructor copies each
' argument unchanged.
Namespace DAL

    Public Class RootDetails
        Inherits Alravia.Base.DAL.DetailsBase

        ''' <summary>
        ''' The parameter Name is assigned to the property name. The different spelling is harmless
        ''' because VB identifiers are case-insensitive, and Me. is what selects the property.
        ''' </summary>
        Public Sub New(ByVal root_id As Integer, _
                       ByVal Name As String, _
                       ByVal description As String, _
                       ByVal website_key As Guid, _
                       ByVal admin_initial_root As Boolean, _
                       ByVal default_node_id As Integer, _
                       ByVal child_layout_node_id As Integer, _
                       ByVal embedded_control_node_id As Integer, _
                       ByVal enforce_primary_domain As Boolean, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.root_id = root_id
            Me.name = Name
            Me.description = description
            Me.website_key = website_key
            Me.admin_initial_root = admin_initial_root
            Me.default_node_id = default_node_id
            Me.child_layout_node_id = child_layout_node_id
            Me.embedded_control_node_id = embedded_control_node_id
            Me.enforce_primary_domain = enforce_primary_domain
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property root_id As Integer

        Public Property name As String

        Public Property description As String

        Public Property website_key As Guid

        Public Property admin_initial_root As Boolean

        ''' <summary>
        ''' default_node_id, child_layout_node_id and embedded_control_node_id are plain Integers;
        ''' nothing here checks that those nodes belong to this root_id.
        ''' </summary>
        Public Property default_node_id As Integer

        Public Property child_layout_node_id As Integer

        Public Property embedded_control_node_id As Integer

        Public Property enforce_primary_domain As Boolean

    End Class

End Namespace

' Holds a node type's id, name, description, hidden flag and sort order, with audit values from
' DetailsBase. The constructor copies each argument unchanged.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class NodeTypeDetails
        Inherits DetailsBase

        Public Sub New(ByVal node_type_id As Integer, _
                       ByVal name As String, _
                       ByVal description As String, _
                       ByVal hidden As Boolean, _
                       ByVal sort_order As Integer, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.node_type_id = node_type_id
            Me.name = name
            Me.description = description
            Me.hidden = hidden
            Me.sort_order = sort_order
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property node_type_id As Integer

        Public Property name As String

        Public Property description As String

        ''' <summary>
        ''' This is only a stored flag; this class does not filter anything by it.
        ''' </summary>
        Public Property hidden As Boolean

        ''' <summary>
        ''' Integer stored as given; nothing here resolves ties between types with equal sort_order.
        ''' </summary>
        Public Property sort_order As Integer

    End Class

End Namespace

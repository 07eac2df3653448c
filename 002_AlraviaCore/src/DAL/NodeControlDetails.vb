' Links a node_id to a control_id under a publish_id, with a name, a contentplaceholder string, a
' display flag, a sort_order and a Guid key, plus DetailsBase audit values. The constructor copies
' all twelve arguments unchanged.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class NodeControlDetails
        Inherits DetailsBase

        ''' <summary>
        ''' Arguments are positional, and display comes before sort_order here, which is the reverse
        ''' of the property list below. Callers passing by position must follow this parameter list,
        ''' not the property order.
        ''' </summary>
        Public Sub New(ByVal node_control_id As Integer, _
                       ByVal node_id As Integer, _
                       ByVal control_id As Integer, _
                       ByVal publish_id As Integer, _
                       ByVal Name As String, _
                       ByVal contentplaceholder As String, _
                       ByVal display As Boolean, _
                       ByVal sort_order As Integer, _
                       ByVal node_control_key As Guid, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.node_control_id = node_control_id
            Me.node_id = node_id
            Me.control_id = control_id
            Me.publish_id = publish_id
            Me.Name = Name
            Me.contentplaceholder = contentplaceholder
            Me.display = display
            Me.sort_order = sort_order
            Me.node_control_key = node_control_key
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property node_control_id As Integer

        Public Property node_id As Integer

        Public Property control_id As Integer

        Public Property publish_id As Integer

        Public Property Name As String

        Public Property contentplaceholder As String

        Public Property sort_order As Integer

        Public Property display As Boolean

        ''' <summary>
        ''' Guid is a value type, so passing Nothing here stores the type's default rather than a
        ''' null reference.
        ''' </summary>
        Public Property node_control_key As System.Guid

    End Class

End Namespace

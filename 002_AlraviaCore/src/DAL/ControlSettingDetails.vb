' Holds one named setting value for a node_control_id, with audit fields inherited from
' DetailsBase that the constructor also sets. The value is always kept as a String, so any
' conversion falls to the code that reads it.
Imports Alravia.Base
Imports Alravia.Base.DAL

Namespace DAL

    Public Class ControlSettingDetails
        Inherits DetailsBase

        ''' <summary>
        ''' All eight values are positional and required, and they are stored without checks; the
        ''' last three go into inherited members.
        ''' </summary>
        Public Sub New(ByVal node_control_setting_id As Integer, _
                       ByVal node_control_id As Integer, _
                       ByVal property_name As String, _
                       ByVal Value As String, _
                       ByVal always_replicate_on_publish As Boolean, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.node_control_setting_id = node_control_setting_id
            Me.node_control_id = node_control_id
            Me.property_name = property_name
            Me.Value = Value
            Me.always_replicate_on_publish = always_replicate_on_publish
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property node_control_setting_id As Integer

        Public Property node_control_id As Integer

        ''' <summary>
        ''' Nothing here stops two settings for the same node_control_id from sharing a
        ''' property_name.
        ''' </summary>
        Public Property property_name As String

        Public Property Value As String

        Public Property always_replicate_on_publish As Boolean

    End Class

End Namespace

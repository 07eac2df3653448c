Namespace BLL

    ''' <summary>
    ''' Represents a Node_control_setting row in the Node_control_setting database table.
    ''' </summary>
    Partial Public Class ControlSetting

#Region "Properties"

        Private _node_control_setting_id As Integer
        Private _node_control_id As Integer
        Private _property_name As String
        Private _value As String
        Private _always_replicate_on_publish As Boolean

        ''' <summary>
        ''' Node_control_setting_id.
        ''' </summary>
        Public Property node_control_setting_id() As Integer
            Get
                Return _node_control_setting_id
            End Get
            Set(value As Integer)
                _node_control_setting_id = value
            End Set
        End Property

        ''' <summary>
        ''' Node_control_id.
        ''' </summary>
        Public Property node_control_id() As Integer
            Get
                Return _node_control_id
            End Get
            Set(value As Integer)
                _node_control_id = value
            End Set
        End Property

        ''' <summary>
        ''' Setting property name.
        ''' </summary>
        Public Property property_name() As String
            Get
                Return _property_name
            End Get
            Set(value As String)
                _property_name = value
            End Set
        End Property

        ''' <summary>
        ''' Setting value.
        ''' </summary>
        Public Property value() As String
            Get
                Return _value
            End Get
            Set(value As String)
                ' Inside this setter, value names the parameter, which hides the property of the
                ' same name, so this line stores the incoming string.
                _value = value
            End Set
        End Property

        ''' <summary>
        ''' Dictate if the setting should be always replicated (Inherit in children Nodes)
        ''' </summary>
        Public Property always_replicate_on_publish() As Boolean
            Get
                ' Changing this flag on an instance is not written by Update, which sends the
                ' default True instead.
                Return _always_replicate_on_publish
            End Get
            Set(value As Boolean)
                _always_replicate_on_publish = value
            End Set
        End Property
#End Region

    End Class
End Namespace

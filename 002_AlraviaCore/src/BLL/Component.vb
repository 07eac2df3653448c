' Stores a component's row values behind plain properties, except admin_virtual_path. Its getter
' treats the stored text as a String.Format template and fills in UI.Groove.path_admin on every
' read. As a result, the value read back differs from the value set.
Namespace BLL
    Partial Public Class Component

#Region "Properties"

        Private _component_id As Integer
        Private _root_id As Integer
        ''' <summary>
        ''' GetComponentByName matches this value without regard to case.
        ''' </summary>
        Private _name As String
        Private _menu_text As String
        Private _panel_ascx As String
        Private _manages_node As Boolean
        Private _admin_virtual_path As String

        ''' <summary>
        ''' component_id.
        ''' </summary>
        Public Property component_id() As Integer
            Get
                Return _component_id
            End Get
            Set(value As Integer)
                _component_id = value
            End Set
        End Property

        ''' <summary>
        ''' root_id.
        ''' </summary>
        Public Property root_id() As Integer
            Get
                Return _root_id
            End Get
            Set(value As Integer)
                _root_id = value
            End Set
        End Property

        ''' <summary>
        ''' name.
        ''' </summary>
        Public Property name() As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' menu_text.
        ''' </summary>
        Public Property menu_text() As String
            Get
                Return _menu_text
            End Get
            Set(value As String)
                _menu_text = value
            End Set
        End Property

        ''' <summary>
        ''' panel_ascx.
        ''' </summary>
        Public Property panel_ascx() As String
            Get
                Return _panel_ascx
            End Get
            Set(value As String)
                _panel_ascx = value
            End Set
        End Property

        ''' <summary>
        ''' manages_node.
        ''' </summary>
        Public Property manages_node() As Boolean
            Get
                Return _manages_node
            End Get
            Set(value As Boolean)
                _manages_node = value
            End Set
        End Property

        ''' <summary>
        ''' admin_virtual_path.
        ''' </summary>
        Public Property admin_virtual_path() As String
            Get
                ' The stored template gets UI.Groove.path_admin as argument {0}. For example,
                ' "{0}/news/" with path_admin "/admin" gives "/admin/news/". A Nothing template
                ' throws ArgumentNullException, and a stray brace throws FormatException.
                Return String.Format(_admin_virtual_path, UI.Groove.path_admin)
            End Get
            Set(value As String)
                ' Stores the raw template, so setting a value that was read from the getter saves
                ' the already-expanded path.
                _admin_virtual_path = value
            End Set
        End Property
#End Region
    End Class
End Namespace

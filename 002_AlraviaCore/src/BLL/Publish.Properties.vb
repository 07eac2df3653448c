' Exposes a publish record's fields as read/write properties over backing fields held in the other
' part of Publish, plus a list of nodes that is looked up on demand rather than stored.
Imports Alravia.Core.DAL

Namespace BLL
Partial Public Class Publish
#Region " Public Properties "
    Public Property publish_id() As Integer
        Get
            Return _publish_id
        End Get
        Set(ByVal value As Integer)
            _publish_id = value
        End Set
    End Property

    Public Property root_id() As Integer
        Get
            Return _root_id
        End Get
        Set(ByVal value As Integer)
            _root_id = value
        End Set
    End Property

    Public Property publish_date() As DateTime
        Get
            Return _publish_date
        End Get
        Set(ByVal value As DateTime)
            _publish_date = value
        End Set
    End Property

    Public Property publish_type() As String
        Get
            Return _publish_type
        End Get
        Set(ByVal value As String)
            _publish_type = value
        End Set
    End Property

    Public Property header_includes() As String
        Get
            Return _header_includes
        End Get
        Set(ByVal value As String)
            _header_includes = value
        End Set
    End Property
#End Region

#Region " Additional Properties "

    ''' <summary>
    ''' Every read calls Node.GetNodesByPendingPublish with the publish_id current at that moment.
    ''' Repeated reads therefore repeat the lookup, and changing publish_id changes the result.
    ''' </summary>
    Public ReadOnly Property nodes() As List(Of Node)
        Get
            Return Node.GetNodesByPendingPublish(Me.publish_id)
        End Get
    End Property

#End Region

End Class

End Namespace

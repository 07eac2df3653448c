' Exposes the ping service's id and target uri as plain read/write properties over the backing
' fields declared in the other part of PingService, with no validation or conversion.
Namespace BLL
    Partial Public Class PingService
#Region " Public Properties "
        Public Property ping_service_id() As Integer
            Get
                Return _ping_service_id
            End Get
            Set(ByVal value As Integer)
                _ping_service_id = value
            End Set
        End Property

        Public Property uri() As String
            Get
                Return _uri
            End Get
            Set(ByVal value As String)
                _uri = value
            End Set
        End Property
#End Region

    End Class

End Namespace

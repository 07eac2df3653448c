' Pairs a ping_service_id with a uri string and the audit values inherited from DetailsBase.
Namespace DAL

    Public Class PingServiceDetails
        Inherits Alravia.Base.DAL.DetailsBase

        Public Sub New(ByVal ping_service_id As Integer, _
                       ByVal uri As String, _
                       ByVal created_date As DateTime, _
                       ByVal last_modified_date As DateTime, _
                       ByVal last_modified_by As String)

            Me.ping_service_id = ping_service_id
            Me.uri = uri
            Me.created_date = created_date
            Me.last_modified_date = last_modified_date
            Me.last_modified_by = last_modified_by

        End Sub

        Public Property ping_service_id As Integer

        ''' <summary>
        ''' Kept as a String rather than parsed into a System.Uri, so a malformed address is not
        ''' detected here.
        ''' </summary>
        Public Property uri As String

    End Class

End Namespace
